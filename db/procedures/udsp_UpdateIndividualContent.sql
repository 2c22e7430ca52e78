-- udsp_UpdateIndividualContent(@delivery_id, @obj_id, @language_id, @placeholder, @position, @plaintext, @htmltext, @IndividualContentStatus, @contactCondition):
-- 005 UtilCommon.UpdateIndividualContent (044 CUObjectSet as the delivery's mail is rendered): the part's text in the
-- delivery under its placeholder (@IndividualContentStatus 0 the plain text, 1 the HTML, 2 both), and the recipients it
-- is meant for: its contacts (OBJ_Allocation), and where it has conditions those who meet them (@contactCondition, SQL
-- over NL_CONTACT "contact").
IF NOT EXISTS (SELECT 1 FROM NL_DELIVERY_IndividualContent WHERE fk_delivery_id = @delivery_id AND fk_obj_id = @obj_id AND fk_language_id = @language_id)
    INSERT INTO NL_DELIVERY_IndividualContent (fk_delivery_id, fk_obj_id, fk_language_id) VALUES (@delivery_id, @obj_id, @language_id);
UPDATE NL_DELIVERY_IndividualContent SET PlaceHolder = @placeholder, position = @position,
    PlainText = CASE WHEN @IndividualContentStatus IN (0, 2) THEN @plaintext ELSE PlainText END,
    HTMLText = CASE WHEN @IndividualContentStatus IN (1, 2) THEN @htmltext ELSE HTMLText END
WHERE fk_delivery_id = @delivery_id AND fk_obj_id = @obj_id AND fk_language_id = @language_id;
DECLARE @id INT;
SELECT @id = NL_DELIVERY_IndividualContent_id FROM NL_DELIVERY_IndividualContent
WHERE fk_delivery_id = @delivery_id AND fk_obj_id = @obj_id AND fk_language_id = @language_id;
INSERT INTO NL_DELIVERY_IndividualContent_Contact (fk_NL_DELIVERY_IndividualContent_id, fk_contact_id)
SELECT @id, dc.fk_contact_id FROM NL_DELIVERY_CONTACT dc
WHERE dc.fk_delivery_id = @delivery_id AND dc.fk_contact_id IN (SELECT fk_contact_id FROM OBJ_Allocation WHERE fk_obj_id = @obj_id)
    AND dc.fk_contact_id NOT IN (SELECT fk_contact_id FROM NL_DELIVERY_IndividualContent_Contact WHERE fk_NL_DELIVERY_IndividualContent_id = @id);
IF EXISTS (SELECT 1 FROM OBJ_Allocation WHERE fk_obj_id = @obj_id AND fk_contact_id IS NULL)
BEGIN
    DECLARE @sql NVARCHAR(MAX);
    SET @sql = 'INSERT INTO NL_DELIVERY_IndividualContent_Contact (fk_NL_DELIVERY_IndividualContent_id, fk_contact_id) SELECT ' || @id
        || ', contact.contact_id FROM NL_CONTACT contact INNER JOIN NL_DELIVERY_CONTACT dc ON dc.fk_contact_id = contact.contact_id AND dc.fk_delivery_id = '
        || @delivery_id || ' WHERE (' || @contactCondition || ') AND contact.contact_id NOT IN (SELECT fk_contact_id FROM NL_DELIVERY_IndividualContent_Contact'
        || ' WHERE fk_NL_DELIVERY_IndividualContent_id = ' || @id || ')';
    EXEC sp_executesql @sql;
END
