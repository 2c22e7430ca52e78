-- SHOP_SaveOrderNLContactAndCategories(@fk_contacttype_id, @company, @departement, @firstname, @surname, @address_1, @postalcode, @postbox, @city, @countrycode, @email, @phone, @supplement1, @subscribeToNewsletter, @fk_salutation_id, @fk_language_id, @SHOP_NewsletterCategory, @SHOP_OriginCategory, @password, @customerNr, @ContactID OUTPUT)
-- (025 OrderAddress.SaveOrderNLContact): the orderer as a contact: an e-mail that a contact has (not deleted) is that
-- contact, its id goes back; another one becomes a new contact (newsletter contact, opted in). The contact is
-- subscribed to the category topic @SHOP_OriginCategory (where shop contacts come from) and, when
-- @subscribeToNewsletter, to @SHOP_NewsletterCategory, where it has neither yet; the id goes back in @ContactID.
DECLARE @known INT;
SELECT @known = MIN(contact_id) FROM NL_CONTACT WHERE email = @email AND COALESCE(@email, '') <> '' AND fk_contactstatus_id < 99;
INSERT INTO NL_CONTACT (fk_contacttype_id, company, departement, firstname, surname, address_1, postalcode, postbox, city,
    countrycode, email, phone, supplement1, fk_salutation_id, fk_language_id, password, fk_contactstatus_id, source)
SELECT COALESCE(@fk_contacttype_id, 1), @company, @departement, @firstname, @surname, @address_1, @postalcode, @postbox,
    @city, @countrycode, @email, @phone, @supplement1, COALESCE(@fk_salutation_id, 0), COALESCE(@fk_language_id, 0),
    @password, 3, 'Shop'
WHERE @known IS NULL;
SET @ContactID = COALESCE(@known, SCOPE_IDENTITY());
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
    SELECT @ContactID, @SHOP_OriginCategory, 1 WHERE COALESCE(@SHOP_OriginCategory, 0) > 0
      AND NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactID AND fk_categories_topics_id = @SHOP_OriginCategory);
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked)
    SELECT @ContactID, @SHOP_NewsletterCategory, 1
    WHERE COALESCE(@subscribeToNewsletter, 0) = 1 AND COALESCE(@SHOP_NewsletterCategory, 0) > 0
      AND COALESCE(@SHOP_NewsletterCategory, 0) <> COALESCE(@SHOP_OriginCategory, 0)
      AND NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @ContactID AND fk_categories_topics_id = @SHOP_NewsletterCategory);
SELECT @ContactID AS [@ContactID];
