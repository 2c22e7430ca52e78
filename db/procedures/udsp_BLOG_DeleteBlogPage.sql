-- udsp_BLOG_DeleteBlogPage(@objectIdBlog, @objectIdBlogPage, @UserId): 005 BlogUtil.DeleteBlogPage (013 BlogDeleteAccess.ashx,
-- a blog page left unsaved): the entries of the blog page in the blog are hidden, by the user, before the page is deleted.
UPDATE BLOG_Data_BlogEntry SET Hide = 1, fk_contact_id = @UserId, modified = GETDATE()
WHERE fk_object_id_Blog = @objectIdBlog AND fk_object_id_BlogPage = @objectIdBlogPage;
