-- udsp_CU_CategoryLanguageSave(@topic_id, @cub_language_id, @status): 001's TopicAdminMultiLang (TA_MultiLangActs):
-- whether a topic is offered in one of the individual languages.
DELETE FROM _CUB_TOPICS_LANGUAGES WHERE fk_NL_topics_id = @topic_id AND fk_CUB_LANGUAGES_ID = @cub_language_id;
INSERT INTO _CUB_TOPICS_LANGUAGES (fk_NL_topics_id, fk_CUB_LANGUAGES_ID, status)
    VALUES (@topic_id, @cub_language_id, CASE WHEN lower(@status) IN ('1', 'true') THEN 1 ELSE 0 END);
