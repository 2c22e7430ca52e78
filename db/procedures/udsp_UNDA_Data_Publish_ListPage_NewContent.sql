-- udsp_UNDA_Data_Publish_ListPage_NewContent(@contactId, @listId, @pageIndex, @pageSize, @langId, @IsTopView, @FromLastDay, @HideViewed, @DateFrom, @DateTo, @totals OUTPUT, @AppointmentTypeIds, @InvitationTypeIds, @InvitedPersonIds, @OptionalPersonIds, @MeetingPlaceIds, @ProjectIds, @DossierIds, @ThemeIds, @TagIds, @isAscending, @sortBy): one page of the new entries (IsNew) of a content list (of all lists, @listId 0) in the language (038 GetNewContentList: 011's CUPageNewContentList), valid today, changed in the last @FromLastDay days and between @DateFrom and @DateTo (their modification, else content date); @HideViewed leaves out those the contact has viewed. Sorted by @sortBy (date, title); @totals counts all matches. The id lists, which no caller sets, and @IsTopView are not applied.
DECLARE @m TABLE (id INT, changed DATETIME);
INSERT INTO @m (id, changed)
SELECT p.UNDA_Data_Publish_ListPage_id, COALESCE(p.Date_Modified, p.Date_Content) FROM UNDA_Data_Publish_ListPage p
WHERE (COALESCE(@listId, 0) = 0 OR p.fk_UNDA_Data_Obj_id_List = @listId) AND p.fk_CORE_Code_Language_id = @langId AND p.Hide = 0 AND p.IsNew = 1
  AND (p.Date_ValidFrom IS NULL OR p.Date_ValidFrom <= GETDATE()) AND (p.Date_ValidTo IS NULL OR p.Date_ValidTo >= GETDATE())
  AND (COALESCE(@HideViewed, 0) = 0 OR NOT EXISTS (SELECT 1 FROM UNDA_Data_Obj_UserAccess u WHERE u.fk_UNDA_Data_Obj_id = p.fk_UNDA_Data_Obj_id_Page AND u.fk_CONT_Data_Contact_id = @contactId AND u.[View] = 1));
DELETE FROM @m WHERE (COALESCE(@FromLastDay, 0) > 0 AND changed < DATEADD(day, -@FromLastDay, GETDATE()))
    OR (@DateFrom IS NOT NULL AND changed < @DateFrom) OR (@DateTo IS NOT NULL AND changed > @DateTo);
SELECT @totals = COUNT(*) FROM @m;
SELECT p.UNDA_Data_Publish_ListPage_id, p.fk_CORE_Base_Client_id, p.fk_UNDA_Data_Obj_id_List, p.fk_UNDA_Data_Obj_id_Page, p.fk_CORE_Code_Language_id,
       p.OverviewFilePath, p.DetailFilePath, p.Date_Content, p.Date_ValidFrom, p.Date_ValidTo, p.Date_AppointmentFrom, p.Date_AppointmentTo,
       p.Content, p.IsNew, p.Hide, p.Date_Created, p.UserID_Created, p.Date_Modified, p.UserID_Modified, p.Title, p.ToView, p.ToConfirm
FROM UNDA_Data_Publish_ListPage p JOIN @m m ON m.id = p.UNDA_Data_Publish_ListPage_id
ORDER BY CASE WHEN COALESCE(@isAscending, 1) <> 0 THEN CASE LOWER(@sortBy) WHEN 'title' THEN p.Title ELSE m.changed END END ASC,
         CASE WHEN COALESCE(@isAscending, 1) = 0 THEN CASE LOWER(@sortBy) WHEN 'title' THEN p.Title ELSE m.changed END END DESC,
         p.UNDA_Data_Publish_ListPage_id
LIMIT @pageSize OFFSET @pageIndex * @pageSize;
