-- udfn_BLOG_Get_AvailableTags(@LanguageId): 005 BlogTag's suggestions (the tag box's autocomplete): the tags of the language,
-- not hidden, as the items of a script array ("a","b"), by name.
WITH f_args AS (SELECT @LanguageId AS lang)
SELECT group_concat(json_quote(Tag), ',') FROM (SELECT t.Tag FROM BLOG_Base_Tag t, f_args WHERE t.LanguageId = f_args.lang AND t.Hide = 0 ORDER BY t.Tag)
