-- udsp_NL_InsertContactHistory_Mutation (036 Contact.CreateContactMutationRequest: Contact.fillHistoryParams,
-- @fk_contact_id and @modification_type): a change of a contact asked for from a form, kept as a change request that
-- waits for approval; returns the id of that history entry.
INSERT INTO _CUB_log_NL_CONTACT (fk_contact_id, version, modification_type, IsChangeRequest, change_type, 
change_contact_id, fk_title_id, firstname, surname, fk_salutation_id, address_1, address_2, postbox, postalcode, 
city, region, countrycode, email, date_of_birth, fk_sex_id, fk_maritalstatus_id, fk_language_id, password, phone, 
phone_company, fax, mobile, web, company, company_formation, fk_position_id, fk_job_id, fk_branch_id, 
fk_departement_id, fk_employee_id, fk_contactstatus_id, fk_mailformat_id, fk_last_user_id, bounce_counter, comment, 
source, fk_contacttype_id, test_recipient, code, middlename, job_position, job, branch, departement, employee, 
phone3, phone4, phone5, email2, web2, supplement1, supplement2, supplement3, supplement4, supplement5, 
fk_supplement1_id, fk_supplement2_id, fk_supplement3_id, fk_supplement4_id, fk_region_id, district, fk_district_id, 
username, partner, status_change_date, IP, fk_salutationLong_id, fk_InvestorType_Id, InvestorType)
VALUES (@fk_contact_id, (SELECT COALESCE(MAX(version), 0) + 1 FROM _CUB_log_NL_CONTACT WHERE fk_contact_id = @fk_contact_id),
    @modification_type, 1, 0, @fk_contact_id, @fk_title_id, 
@firstname, @surname, @fk_salutation_id, @address_1, @address_2, @postbox, @postalcode, @city, @region, 
@countrycode, @email, NULLIF(@date_of_birth, ''), @fk_sex_id, @fk_maritalstatus_id, @fk_language_id, @password, @phone, 
@phone_company, @fax, @mobile, @web, @company, @company_formation, @fk_position_id, @fk_job_id, @fk_branch_id, 
@fk_departement_id, @fk_employee_id, @fk_contactstatus_id, @fk_mailformat_id, @fk_last_user_id, @bounce_counter, 
@comment, @source, @fk_contacttype_id, COALESCE(@test_recipient, 0), @code, @middlename, @job_position, @job, @branch, 
@departement, @employee, @phone3, @phone4, @phone5, @email2, @web2, @supplement1, @supplement2, @supplement3, 
@supplement4, @supplement5, @fk_supplement1_id, @fk_supplement2_id, @fk_supplement3_id, @fk_supplement4_id, 
@fk_region_id, @district, @fk_district_id, @username, COALESCE(@partner, 0), @status_change_date, @IP, @fk_salutationLong_id, 
@fk_InvestorType_Id, @InvestorType);
SELECT last_insert_rowid();
