-- CR_SaveOffert(@offer_id, @fk_company_id, @fk_contact_id, @fk_offertype_id, @fk_activitystatus_id, @fk_projecttype_id,
-- @fk_responsible_id, @offerdate, @notice, @status, @priority, @licencefee, @service, @subscription, @rating, @startdate,
-- @enddate, @partner, @fk_partner_id, @path, @fk_owner_id) (036 Offer.Save): a new offer for @offer_id 0 (its number
-- is its id), else that one written back.
UPDATE CR_OFFER SET fk_company_id = @fk_company_id, fk_contact_id = @fk_contact_id, fk_offertype_id = @fk_offertype_id,
    fk_activitystatus_id = @fk_activitystatus_id, fk_projecttype_id = @fk_projecttype_id, fk_responsible_id = @fk_responsible_id,
    offerdate = @offerdate, notice = @notice, status = @status, priority = @priority, licencefee = NULLIF(@licencefee, ''),
    service = NULLIF(@service, ''), subscription = NULLIF(@subscription, ''), rating = @rating, startdate = @startdate,
    enddate = @enddate, partner = @partner, fk_partner_id = @fk_partner_id, path = @path, fk_owner_id = @fk_owner_id,
    modified = CURRENT_TIMESTAMP
WHERE offer_id = @offer_id;
INSERT INTO CR_OFFER (fk_company_id, fk_contact_id, fk_offertype_id, fk_activitystatus_id, fk_projecttype_id, fk_responsible_id,
    offerdate, notice, status, priority, licencefee, service, subscription, rating, startdate, enddate, partner, fk_partner_id,
    path, fk_owner_id)
SELECT @fk_company_id, @fk_contact_id, @fk_offertype_id, @fk_activitystatus_id, @fk_projecttype_id, @fk_responsible_id,
    @offerdate, @notice, @status, @priority, NULLIF(@licencefee, ''), NULLIF(@service, ''), NULLIF(@subscription, ''), @rating,
    @startdate, @enddate, @partner, @fk_partner_id, @path, @fk_owner_id
WHERE NOT EXISTS (SELECT 1 FROM CR_OFFER WHERE offer_id = @offer_id);
UPDATE CR_OFFER SET offer_nr = CAST(offer_id AS TEXT) WHERE offer_nr IS NULL;
