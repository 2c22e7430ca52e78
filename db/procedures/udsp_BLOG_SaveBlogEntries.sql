-- udsp_BLOG_SaveBlogEntries(@objectIdBlog, @objectIdBlogPage, @blogDateTime, @blogAuthorId, @isGuestAuthor,
-- @GuestAuthorSurname, @GuestAuthorFirstname, @GuestAuthorImageSmall, @GuestAuthorImageBig, @LanguageId, @BlogTitle,
-- @BlogIntroduction, @OverviewImage, @GuestAuthorFunction, @GuestAuthorDescription, @TagLangIds, @ThemeIds, @UserId):
-- 005 BlogUtil.SaveBlogEntry: the entry of the blog page in the language, made or written over (saved once it has a title).
INSERT INTO BLOG_Data_BlogEntry (fk_object_id_Blog, fk_object_id_BlogPage, LanguageId)
    SELECT @objectIdBlog, @objectIdBlogPage, COALESCE(@LanguageId, 0)
    WHERE NOT EXISTS (SELECT 1 FROM BLOG_Data_BlogEntry WHERE fk_object_id_BlogPage = @objectIdBlogPage AND LanguageId = COALESCE(@LanguageId, 0));
UPDATE BLOG_Data_BlogEntry SET fk_object_id_Blog = @objectIdBlog, BlogDateTime = COALESCE(@blogDateTime, BlogDateTime, GETDATE()),
    AuthorId = @blogAuthorId, IsGuestAuthor = COALESCE(@isGuestAuthor, 0), GuestAuthorSurname = @GuestAuthorSurname,
    GuestAuthorFirstname = @GuestAuthorFirstname, GuestAuthorImageSmall = @GuestAuthorImageSmall, GuestAuthorImageBig = @GuestAuthorImageBig,
    BlogTitle = @BlogTitle, BlogIntroduction = @BlogIntroduction, OverviewImage = @OverviewImage, GuestAuthorFunction = @GuestAuthorFunction,
    GuestAuthorDescription = @GuestAuthorDescription, TagIds = @TagLangIds, ThemeIds = @ThemeIds, fk_contact_id = @UserId,
    IsSaved = CASE WHEN COALESCE(@BlogTitle, '') <> '' THEN 1 ELSE IsSaved END, modified = GETDATE()
WHERE fk_object_id_BlogPage = @objectIdBlogPage AND LanguageId = COALESCE(@LanguageId, 0);
