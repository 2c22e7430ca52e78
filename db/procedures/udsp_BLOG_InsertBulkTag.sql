-- udsp_BLOG_InsertBulkTag(@LanguageId, @Tags, @UserId, @TagIds OUTPUT): 005 BlogUtil.SaveBulkTags (the tags element of a blog
-- entry's settings part): each tag of the comma list @Tags that the language does not have yet becomes one; @TagIds is the
-- comma list of their ids in the order given.
INSERT INTO BLOG_Base_Tag (LanguageId, Tag, UserId)
    SELECT DISTINCT @LanguageId, s.Value, @UserId FROM udfn_SplitStringList(@Tags, ',') s
    WHERE NOT EXISTS (SELECT 1 FROM BLOG_Base_Tag t WHERE t.LanguageId = @LanguageId AND t.Tag = s.Value AND t.Hide = 0);
SELECT COALESCE((SELECT group_concat(id, ',') FROM (SELECT (SELECT MIN(t.BLOG_Base_Tag_Id) FROM BLOG_Base_Tag t
                                                 WHERE t.LanguageId = @LanguageId AND t.Tag = s.Value AND t.Hide = 0) AS id
                                         FROM udfn_SplitStringList(@Tags, ',') s)), '') AS [@TagIds];
