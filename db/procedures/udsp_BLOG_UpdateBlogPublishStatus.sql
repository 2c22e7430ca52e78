-- udsp_BLOG_UpdateBlogPublishStatus(@BlogPageObjId): 005 BlogUtil.UpdateBlogStatusAfterPublish (task Publish of a page below a
-- blog page): the blog page's entries count as published (BlogOverview's filter).
UPDATE BLOG_Data_BlogEntry SET IsPublished = 1, modified = GETDATE() WHERE fk_object_id_BlogPage = @BlogPageObjId;
