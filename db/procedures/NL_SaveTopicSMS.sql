-- NL_SaveTopicSMS(@categories_id, @topics_id, @name, @status, @fk_language_id, @parent_topics_id, @smssender, @smsrecipient, @smscode):
-- 001's TopicAdmin with CU setting SMS 1: NL_SaveTopic's work, with the topic's SMS sender, recipient and code in place of its text.
IF EXISTS (SELECT 1 FROM NL_TOPICS WHERE topics_id = @topics_id AND fk_language_id = @fk_language_id)
BEGIN
    UPDATE NL_TOPICS SET topics = @name, smssender = IFNULL(@smssender, 0), smsrecipient = IFNULL(@smsrecipient, 0), smscode = @smscode
    WHERE topics_id = @topics_id AND fk_language_id = @fk_language_id;
END
ELSE
BEGIN
    INSERT INTO NL_TOPICS (topics_id, fk_language_id, topics, smssender, smsrecipient, smscode)
    VALUES (@topics_id, @fk_language_id, @name, IFNULL(@smssender, 0), IFNULL(@smsrecipient, 0), @smscode);
END
IF EXISTS (SELECT 1 FROM NL_CATEGORIES_TOPICS WHERE fk_categories_id = @categories_id AND fk_topics_id = @topics_id)
BEGIN
    UPDATE NL_CATEGORIES_TOPICS SET fk_parent_topics_id = @parent_topics_id, status = @status
    WHERE fk_categories_id = @categories_id AND fk_topics_id = @topics_id;
END
ELSE
BEGIN
    INSERT INTO NL_CATEGORIES_TOPICS (fk_categories_id, fk_topics_id, fk_parent_topics_id, status, position)
    VALUES (@categories_id, @topics_id, @parent_topics_id, @status, 0);
END
