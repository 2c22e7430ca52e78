-- udsp_BLOG_GetBlogEntry(@objectIdBlog, @objectIdBlogPage, @LanguageId): 005 BlogUtil.GetBlogEntry: the entry of the
-- blog page in the language.
SELECT BlogEntryId, fk_object_id_Blog AS ObjectIdBlog, fk_object_id_BlogPage AS ObjectIdBlogPage, BlogDateTime, AuthorId,
       IsGuestAuthor, GuestAuthorSurname, GuestAuthorFirstname, GuestAuthorImageSmall, GuestAuthorImageBig, LanguageId,
       BlogTitle, BlogIntroduction, OverviewImage, GuestAuthorFunction, GuestAuthorDescription, TagIds, ThemeIds
FROM BLOG_Data_BlogEntry
WHERE fk_object_id_Blog = @objectIdBlog AND fk_object_id_BlogPage = @objectIdBlogPage AND LanguageId = @LanguageId AND Hide = 0;
