-- udsp_BLOG_GetBlogOverview(@ObjBlogId, @LanguageId, @SortColumn, @IsAscending, @pageIndex, @pageSize, @Total OUTPUT,
-- @IsPublished, @BlogDateTimeFrom, @BlogDateTimeTo, @Title, @Author, @Theme, @Tag, @Language): 013 BlogOverview's list:
-- the blog's entries in the language that pass the filters (NULL: any; texts as parts), sorted by column @SortColumn
-- (0 date, 1 guest, 2 title, 3 author, 4 theme, 5 tag, 6 language), page @pageIndex (from 1) of @pageSize rows
-- ("display more" adds the next page); TotalRow the number that pass, @Total all entries of the blog.
WITH e AS (
    SELECT b.BlogEntryId, b.fk_object_id_BlogPage AS ObjectBlogPageId, b.BlogDateTime, b.IsGuestAuthor, b.BlogTitle,
           CASE WHEN b.IsGuestAuthor = 1 THEN TRIM(COALESCE(b.GuestAuthorFirstname, '') || ' ' || COALESCE(b.GuestAuthorSurname, ''))
                ELSE COALESCE((SELECT TRIM(COALESCE(a.Firstname, '') || ' ' || COALESCE(a.Surname, '')) FROM BLOG_Base_Author a
                               WHERE a.BLOG_Base_Author_Id = b.AuthorId), '') END AS Author,
           COALESCE(b.ThemeIds, '') AS Theme, COALESCE(b.TagIds, '') AS Tag, COALESCE(l.name, '') AS [Language],
           b.LanguageId, b.IsPublished
    FROM BLOG_Data_BlogEntry b LEFT JOIN [LANGUAGE] l ON l.language_id = b.LanguageId
    WHERE b.fk_object_id_Blog = @ObjBlogId AND b.LanguageId = @LanguageId AND b.Hide = 0),
f AS (
    SELECT * FROM e
    WHERE (@IsPublished IS NULL OR IsPublished = @IsPublished)
      AND (@BlogDateTimeFrom IS NULL OR BlogDateTime >= @BlogDateTimeFrom) AND (@BlogDateTimeTo IS NULL OR BlogDateTime < DATEADD(day, 1, @BlogDateTimeTo))
      AND (@Title IS NULL OR BlogTitle LIKE '%' || @Title || '%') AND (@Author IS NULL OR Author LIKE '%' || @Author || '%')
      AND (@Theme IS NULL OR Theme LIKE '%' || @Theme || '%') AND (@Tag IS NULL OR Tag LIKE '%' || @Tag || '%')
      AND (@Language IS NULL OR [Language] LIKE '%' || @Language || '%'))
SELECT f.*, (SELECT COUNT(*) FROM f) AS TotalRow FROM f
ORDER BY CASE WHEN @IsAscending = 1 THEN CASE @SortColumn WHEN 1 THEN IsGuestAuthor WHEN 2 THEN BlogTitle WHEN 3 THEN Author
                  WHEN 4 THEN Theme WHEN 5 THEN Tag WHEN 6 THEN [Language] ELSE BlogDateTime END END,
         CASE WHEN @IsAscending = 1 THEN NULL ELSE CASE @SortColumn WHEN 1 THEN IsGuestAuthor WHEN 2 THEN BlogTitle WHEN 3 THEN Author
                  WHEN 4 THEN Theme WHEN 5 THEN Tag WHEN 6 THEN [Language] ELSE BlogDateTime END END DESC
LIMIT COALESCE(NULLIF(@pageSize, 0), 20) OFFSET (MAX(COALESCE(@pageIndex, 1), 1) - 1) * COALESCE(NULLIF(@pageSize, 0), 20);
SELECT (SELECT COUNT(*) FROM BLOG_Data_BlogEntry WHERE fk_object_id_Blog = @ObjBlogId AND Hide = 0) AS [@Total];
