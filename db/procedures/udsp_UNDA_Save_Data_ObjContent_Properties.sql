-- udsp_UNDA_Save_Data_ObjContent_Properties(@ClientId, @ObjId, @FilesId, @ImagesId, @IsSelectionDefinition, @LanguageId, @ContentName, @ContentTitle, @ContentIntroduction, @ImageIdIntroduction, @ContentStatusId, @EditorContentStatusId, @ContentClassificationId, @ContentPriorityId, @DatePropCreate, @DatePropLastModify, @DatePropLastModifyDisplay, @DateContent, @DateValidFrom, @DateValidTo, @DateArchive, @DateAppointmentFrom, @DateAppointmentTo, @AppointmentTypeId, @AppointmentInvitationTypeId, @DateToDoBegin, @DateToDoEnd, @SwitchToDoClosed, @DateToDoClosed, @UserIdClosed, @SwitchDelete, @DateDelete, @SwitchArchive, @DeleteExpired, @Version, @ContactLoginIdAuthor, @FreeMeetingPlace, @HistoryLogId, @UserId, @ObjContentPropertiesId OUTPUT)
-- The property record of a page (or of its selection definition) and its texts in the language: made on the first
-- save, updated on the next ones (002 SaveObjContentProperties). Title, introduction and image kept when not given.
DECLARE @id INT;
SET @id = (SELECT UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_Properties
           WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_id = @ObjId AND isSelectionDefinition = COALESCE(@IsSelectionDefinition, 0) AND Hide = 0);
IF @id IS NULL
BEGIN
    INSERT INTO UNDA_Data_ObjContent_Properties (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id, isSelectionDefinition, Date_PropCreate, Date_Created, UserID_Created)
        VALUES (@ClientId, @ObjId, COALESCE(@IsSelectionDefinition, 0), COALESCE(@DatePropCreate, GETDATE()), GETDATE(), @UserId);
    SET @id = last_insert_rowid();
END
UPDATE UNDA_Data_ObjContent_Properties SET
    fk_MEDIA_Data_Files_id = @FilesId, fk_MEDIA_Data_Images_id = @ImagesId,
    fk_UNDA_Code_ContentStatus_id = @ContentStatusId, fk_UNDA_Code_EditorContentStatus_id = @EditorContentStatusId,
    fk_UNDA_Code_ContentClassification_id = @ContentClassificationId, fk_UNDA_Code_ContentPriority_id = @ContentPriorityId,
    Date_PropLastModify = COALESCE(@DatePropLastModify, GETDATE()), Date_PropLastModify_Display = @DatePropLastModifyDisplay,
    Date_Content = @DateContent, Date_ValidFrom = @DateValidFrom, Date_ValidTo = @DateValidTo, Date_Archive = @DateArchive,
    Date_AppointmentFrom = @DateAppointmentFrom, Date_AppointmentTo = @DateAppointmentTo,
    fk_UNDA_Code_ContentAppointmentType_Id = @AppointmentTypeId, fk_UNDA_Code_ContentAppointmentInvitationType_Id = @AppointmentInvitationTypeId,
    FreeMeetingPlace = @FreeMeetingPlace, Date_ToDo_Begin = @DateToDoBegin, Date_ToDo_End = @DateToDoEnd,
    Switch_ToDoClosed = @SwitchToDoClosed, Date_ToDo_Closed = @DateToDoClosed, UserId_Closed = @UserIdClosed,
    SwitchDelete = @SwitchDelete, Date_Delete = @DateDelete, SwitchArchive = @SwitchArchive, DeleteExpired = @DeleteExpired,
    Version = @Version, fk_CONT_Data_ContactLogin_id_Author = @ContactLoginIdAuthor,
    Date_Modified = GETDATE(), UserID_Modified = @UserId, fk_UNDA_Data_HistoryLog_id = @HistoryLogId
WHERE UNDA_Data_ObjContent_Properties_id = @id;
IF EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties_Lang WHERE fk_UNDA_Data_ObjContent_Properties_id = @id AND fk_CORE_Code_Language_id = @LanguageId)
    UPDATE UNDA_Data_ObjContent_Properties_Lang SET ContentName = @ContentName,
        ContentTitle = COALESCE(@ContentTitle, ContentTitle), ContentIntroduction = COALESCE(@ContentIntroduction, ContentIntroduction),
        fk_UNDA_Data_Image_id_Introduction = COALESCE(@ImageIdIntroduction, fk_UNDA_Data_Image_id_Introduction),
        Date_Modified = GETDATE(), UserID_Modified = @UserId
    WHERE fk_UNDA_Data_ObjContent_Properties_id = @id AND fk_CORE_Code_Language_id = @LanguageId;
ELSE
    INSERT INTO UNDA_Data_ObjContent_Properties_Lang (fk_UNDA_Data_ObjContent_Properties_id, fk_CORE_Code_Language_id, ContentName, ContentTitle,
        ContentIntroduction, fk_UNDA_Data_Image_id_Introduction, Date_Created, UserID_Created)
        VALUES (@id, @LanguageId, @ContentName, @ContentTitle, @ContentIntroduction, @ImageIdIntroduction, GETDATE(), @UserId);
SELECT @id AS [@ObjContentPropertiesId];
