-- udsp_BLOG_GetAuthors(): 005 Author.MaskBox (the author element of a blog entry's settings part): the blog's authors that
-- are not hidden, their id and name, by name.
SELECT BLOG_Base_Author_Id AS AuthorId, TRIM(COALESCE(Firstname, '') || ' ' || COALESCE(Surname, '')) AS Author
FROM BLOG_Base_Author WHERE hide = 0
ORDER BY Surname, Firstname, BLOG_Base_Author_Id;
