-- udsp_CU_Save_Topic(@categories_id, @topics_id, @name, @status, @fk_language_id, @parent_topics_id, @text, @individualLanguage, @ShowText, @position):
-- 001's TopicAdminMultiLang: a topic's name, text, state and whether it is offered in individual languages, in a
-- language, and its place in the category (under a parent topic).
IF EXISTS (SELECT 1 FROM NL_TOPICS WHERE topics_id = @topics_id AND fk_language_id = @fk_language_id)
BEGIN
    UPDATE NL_TOPICS SET topics = @name, text = @text, parent_topics_id = @parent_topics_id,
        individualLanguage = IFNULL(@individualLanguage, 0), showtext = IFNULL(@ShowText, 0), position = IFNULL(@position, 0)
    WHERE topics_id = @topics_id AND fk_language_id = @fk_language_id;
END
ELSE
BEGIN
    INSERT INTO NL_TOPICS (topics_id, fk_language_id, topics, text, parent_topics_id, individualLanguage, showtext, position)
    VALUES (@topics_id, @fk_language_id, @name, @text, @parent_topics_id, IFNULL(@individualLanguage, 0), IFNULL(@ShowText, 0), IFNULL(@position, 0));
END
IF EXISTS (SELECT 1 FROM NL_CATEGORIES_TOPICS WHERE fk_categories_id = @categories_id AND fk_topics_id = @topics_id)
BEGIN
    UPDATE NL_CATEGORIES_TOPICS SET fk_parent_topics_id = @parent_topics_id, status = @status, position = IFNULL(@position, 0)
    WHERE fk_categories_id = @categories_id AND fk_topics_id = @topics_id;
END
ELSE
BEGIN
    INSERT INTO NL_CATEGORIES_TOPICS (fk_categories_id, fk_topics_id, fk_parent_topics_id, status, position)
    VALUES (@categories_id, @topics_id, @parent_topics_id, @status, IFNULL(@position, 0));
END
