-- udsp_BLOG_InsertEntryUrl(@BlogEntryId, @PageObjId, @WebPublishId, @LanguageId, @Name, @LivePath, @BlogUrlCompany, @BlogUrlName, @UserId):
-- 005 BlogUtil.SaveEntryUrl (task Publish of a page below a blog page): the address the page is published under (its file name
-- and live path) for the web and language, written over the one it had.
DELETE FROM BLOG_Data_EntryURL WHERE PageObjId = @PageObjId AND LanguageId = @LanguageId AND COALESCE(WebPublishId, 0) = COALESCE(@WebPublishId, 0);
INSERT INTO BLOG_Data_EntryURL (fk_BlogEntryId, PageObjId, WebPublishId, LanguageId, Name, LivePath, BlogUrlCompany, BlogUrlName, UserId, modified)
    VALUES (@BlogEntryId, @PageObjId, @WebPublishId, @LanguageId, @Name, @LivePath, @BlogUrlCompany, @BlogUrlName, @UserId, GETDATE());
