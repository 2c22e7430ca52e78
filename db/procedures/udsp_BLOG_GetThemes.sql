-- udsp_BLOG_GetThemes(@LanguageId, @ParentThemeId): 005 Theme.MaskBox (the theme element of a blog entry's settings part):
-- the themes below @ParentThemeId (0: all) that are not hidden, as a tree: ThemeId, ParentId, their name in the language
-- (Theme) and Level (1 below @ParentThemeId), each parent before its children.
WITH RECURSIVE t(ThemeId, ParentId, Level, sortpath) AS (
    SELECT BLOG_Base_Theme_Id, ParentThemeId, 1, printf('%06d.%09d', Position, BLOG_Base_Theme_Id)
    FROM BLOG_Base_Theme WHERE ParentThemeId = COALESCE(@ParentThemeId, 0) AND Hide = 0
    UNION ALL
    SELECT c.BLOG_Base_Theme_Id, c.ParentThemeId, t.Level + 1, t.sortpath || '/' || printf('%06d.%09d', c.Position, c.BLOG_Base_Theme_Id)
    FROM BLOG_Base_Theme c INNER JOIN t ON c.ParentThemeId = t.ThemeId WHERE c.Hide = 0 AND t.Level < 100)
SELECT t.ThemeId, t.ParentId, l.Theme, t.Level
FROM t INNER JOIN BLOG_Base_Theme_Lang l ON l.fk_BLOG_Base_Theme_Id = t.ThemeId AND l.LanguageId = @LanguageId
ORDER BY t.sortpath;
