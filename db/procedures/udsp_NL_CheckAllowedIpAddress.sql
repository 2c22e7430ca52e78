-- udsp_NL_CheckAllowedIpAddress(@FormId, @IpAddress) (019 UtilityCheck.CheckAllowedIpAddress, nlregInternal.aspx): a
-- row when the address may open the form's internal registration.
SELECT fk_form_id FROM NL_FORM_ALLOWED_IPADDRESS WHERE fk_form_id = @FormId AND ip_address = @IpAddress;
