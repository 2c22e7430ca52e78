-- udsp_UNDA_Delete_Data_ObjContent_By_ObjIds(@ClientId, @objIds, @UserId): 005 UtilCommon.DeleteObjContentByObjIds and 002
-- ContentPropertyService.DeleteObjContentByObjIds, for objects deleted for good (properties.aspx, the part editor,
-- AddPart, the page editor, 029's import): the content-property records of the comma-separated objects go, with their
-- texts, field settings and the choices saved with them (@UserId: nothing is left to note it on).
DECLARE @p TABLE (id INT);
INSERT INTO @p (id) SELECT UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_Properties
WHERE fk_CORE_Base_Client_id = COALESCE(@ClientId, 0) AND ',' || REPLACE(@objIds, ' ', '') || ',' LIKE '%,' || fk_UNDA_Data_Obj_id || ',%';
DELETE FROM UNDA_Data_ObjContent_Properties_Lang WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Settings WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Origin WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Type WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Themes WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Tags WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Projects WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Dossiers WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_MeetingPlace WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Author WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_AppointmentInvited WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_AppointmentOptional WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Publisher WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Responsible WHERE fk_UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
DELETE FROM UNDA_Data_ObjContent_Properties WHERE UNDA_Data_ObjContent_Properties_id IN (SELECT id FROM @p);
