-- udsp_UNDA_Data_Publish_ListPage_Query(@contactId, @listId, @pageIndex, @pageSize, @langId, @Date_AppointmentFrom, @Date_AppointmentTo, @CheckFlashNews, @totals OUTPUT, @AppointmentTypeIds, @InvitationTypeIds, @InvitedPersonIds, @OptionalPersonIds, @MeetingPlaceIds, @ProjectIds, @DossierIds, @ThemeIds, @TagIds, @isAscending, @sortBy): one page of a content list's published entries in the language (038 GetList: 011's CUPageContentList in preview, the event and flash news lists). Entries valid today, meeting the appointment range and the id lists (comma-separated base or contact ids of the page's properties); ToView/ToConfirm: the contact's access row not yet viewed/confirmed (@CheckFlashNews: only those). Sorted by @sortBy (date, title, appointment); @totals counts all matches.
DECLARE @m TABLE (id INT, cp INT, toView INT, toConfirm INT);
INSERT INTO @m (id, cp, toView, toConfirm)
SELECT p.UNDA_Data_Publish_ListPage_id, cp.UNDA_Data_ObjContent_Properties_id,
       CASE WHEN u.UNDA_Data_Obj_UserAccess_id IS NULL OR COALESCE(u.[View], 0) = 1 THEN 0 ELSE 1 END,
       CASE WHEN u.UNDA_Data_Obj_UserAccess_id IS NULL OR COALESCE(u.Confirmed, 0) = 1 THEN 0 ELSE 1 END
FROM UNDA_Data_Publish_ListPage p
LEFT JOIN UNDA_Data_ObjContent_Properties cp ON cp.fk_UNDA_Data_Obj_id = p.fk_UNDA_Data_Obj_id_Page AND cp.isSelectionDefinition = 0 AND cp.Hide = 0
LEFT JOIN UNDA_Data_Obj_UserAccess u ON u.fk_UNDA_Data_Obj_id = p.fk_UNDA_Data_Obj_id_Page AND u.fk_CONT_Data_Contact_id = @contactId AND COALESCE(u.Hide, 0) = 0
WHERE p.fk_UNDA_Data_Obj_id_List = @listId AND p.fk_CORE_Code_Language_id = @langId AND p.Hide = 0
  AND (p.Date_ValidFrom IS NULL OR p.Date_ValidFrom <= GETDATE()) AND (p.Date_ValidTo IS NULL OR p.Date_ValidTo >= GETDATE())
  AND (@Date_AppointmentFrom IS NULL OR COALESCE(p.Date_AppointmentTo, p.Date_AppointmentFrom) >= @Date_AppointmentFrom)
  AND (@Date_AppointmentTo IS NULL OR p.Date_AppointmentFrom <= @Date_AppointmentTo)
  AND (COALESCE(@AppointmentTypeIds, '') = '' OR ',' || @AppointmentTypeIds || ',' LIKE '%,' || cp.fk_UNDA_Code_ContentAppointmentType_Id || ',%')
  AND (COALESCE(@InvitationTypeIds, '') = '' OR ',' || @InvitationTypeIds || ',' LIKE '%,' || cp.fk_UNDA_Code_ContentAppointmentInvitationType_Id || ',%')
  AND (COALESCE(@InvitedPersonIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_AppointmentInvited WHERE ',' || @InvitedPersonIds || ',' LIKE '%,' || fk_CONT_Data_Contact_id || ',%'))
  AND (COALESCE(@OptionalPersonIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_AppointmentOptional WHERE ',' || @OptionalPersonIds || ',' LIKE '%,' || fk_CONT_Data_Contact_id || ',%'))
  AND (COALESCE(@MeetingPlaceIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_MeetingPlace WHERE ',' || @MeetingPlaceIds || ',' LIKE '%,' || fk_UNDA_Base_ContentMeetingPlace_id || ',%'))
  AND (COALESCE(@ProjectIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_Projects WHERE ',' || @ProjectIds || ',' LIKE '%,' || fk_UNDA_Base_ContentProjects_id || ',%'))
  AND (COALESCE(@DossierIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_Dossiers WHERE ',' || @DossierIds || ',' LIKE '%,' || fk_UNDA_Base_ContentDossiers_id || ',%'))
  AND (COALESCE(@ThemeIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_Themes WHERE ',' || @ThemeIds || ',' LIKE '%,' || fk_UNDA_Base_ContentThemes_id || ',%'))
  AND (COALESCE(@TagIds, '') = '' OR cp.UNDA_Data_ObjContent_Properties_id IN (SELECT fk_UNDA_Data_ObjContent_Properties_id FROM UNDA_Data_ObjContent_Tags WHERE ',' || @TagIds || ',' LIKE '%,' || fk_UNDA_Base_ContentTags_id || ',%'));
DELETE FROM @m WHERE COALESCE(@CheckFlashNews, 0) <> 0 AND toView = 0 AND toConfirm = 0;
SELECT @totals = COUNT(*) FROM @m;
SELECT p.UNDA_Data_Publish_ListPage_id, p.fk_CORE_Base_Client_id, p.fk_UNDA_Data_Obj_id_List, p.fk_UNDA_Data_Obj_id_Page, p.fk_CORE_Code_Language_id,
       p.OverviewFilePath, p.DetailFilePath, p.Date_Content, p.Date_ValidFrom, p.Date_ValidTo, p.Date_AppointmentFrom, p.Date_AppointmentTo,
       p.Content, p.IsNew, p.Hide, p.Date_Created, p.UserID_Created, p.Date_Modified, p.UserID_Modified, p.Title, m.toView AS ToView, m.toConfirm AS ToConfirm
FROM UNDA_Data_Publish_ListPage p JOIN @m m ON m.id = p.UNDA_Data_Publish_ListPage_id
ORDER BY CASE WHEN COALESCE(@isAscending, 1) <> 0 THEN CASE LOWER(@sortBy) WHEN 'title' THEN p.Title WHEN 'appointment' THEN p.Date_AppointmentFrom ELSE p.Date_Content END END ASC,
         CASE WHEN COALESCE(@isAscending, 1) = 0 THEN CASE LOWER(@sortBy) WHEN 'title' THEN p.Title WHEN 'appointment' THEN p.Date_AppointmentFrom ELSE p.Date_Content END END DESC,
         p.UNDA_Data_Publish_ListPage_id
LIMIT @pageSize OFFSET @pageIndex * @pageSize;
