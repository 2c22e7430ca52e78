-- udsp_BLOG_InsertBulkBlogEntryLang(@BlogEntryId, @LanguageIds, @BlogTitle, @BlogIntroduction, @OverviewImage, @GuestAuthorFunction,
-- @GuestAuthorDescription, @UserId, @isGuestAuthor): 005 BlogUtil.UpdateBlogEntry (saving a blog entry's text): the entry
-- @BlogEntryId's title, introduction, overview image and guest author's function and description, in each language of the
-- comma list @LanguageIds (the part's other languages): that language's entry of the same blog page, made where it has none.
INSERT INTO BLOG_Data_BlogEntry (fk_object_id_Blog, fk_object_id_BlogPage, LanguageId, BlogDateTime, AuthorId, IsGuestAuthor,
        GuestAuthorSurname, GuestAuthorFirstname, GuestAuthorImageSmall, GuestAuthorImageBig, TagIds, ThemeIds, fk_contact_id, modified)
    SELECT e.fk_object_id_Blog, e.fk_object_id_BlogPage, CAST(l.Value AS INT), e.BlogDateTime, e.AuthorId, e.IsGuestAuthor,
        e.GuestAuthorSurname, e.GuestAuthorFirstname, e.GuestAuthorImageSmall, e.GuestAuthorImageBig, e.TagIds, e.ThemeIds, @UserId, GETDATE()
    FROM BLOG_Data_BlogEntry e, udfn_SplitStringList(@LanguageIds, ',') l
    WHERE e.BlogEntryId = @BlogEntryId
      AND NOT EXISTS (SELECT 1 FROM BLOG_Data_BlogEntry o WHERE o.fk_object_id_BlogPage = e.fk_object_id_BlogPage AND o.LanguageId = CAST(l.Value AS INT));
UPDATE BLOG_Data_BlogEntry SET BlogTitle = @BlogTitle, BlogIntroduction = @BlogIntroduction, OverviewImage = @OverviewImage,
    GuestAuthorFunction = @GuestAuthorFunction, GuestAuthorDescription = @GuestAuthorDescription,
    IsGuestAuthor = COALESCE(@isGuestAuthor, IsGuestAuthor), IsSaved = CASE WHEN COALESCE(@BlogTitle, '') <> '' THEN 1 ELSE IsSaved END,
    fk_contact_id = @UserId, modified = GETDATE()
WHERE fk_object_id_BlogPage = (SELECT fk_object_id_BlogPage FROM BLOG_Data_BlogEntry WHERE BlogEntryId = @BlogEntryId)
  AND LanguageId IN (SELECT CAST(Value AS INT) FROM udfn_SplitStringList(@LanguageIds, ','));
