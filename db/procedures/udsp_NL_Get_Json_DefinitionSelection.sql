-- udsp_NL_Get_Json_DefinitionSelection(@newsletter_id) (001 NL_SelectionDefinition.loadJson): the newsletter's
-- criteria, one JSON object a row, with the names saveFromJson reads back (~ for the double quote:
-- the stand-in reads "..." as a name; replace in parentheses, as a statement's first word it starts one).
SELECT (replace('{~nl_OBJ_SelectionDefinition_id~:~' || nl_OBJ_SelectionDefinition_id || '~,~fk_obj_id_Newsletter~:~' || COALESCE(fk_obj_id_Newsletter, 'null')
    || '~,~fk_NL_SELECTION_DEFINITION_id~:~' || COALESCE(fk_NL_SELECTION_DEFINITION_id, 'null') || '~,~Position_Id~:~' || COALESCE(Position_Id, 'null')
    || '~,~Hide~:~0~,~ConditionInPanel~:~' || COALESCE(ConditionInPanel, 'null') || '~,~ConditionOutPanel~:~' || COALESCE(ConditionOutPanel, 'null')
    || '~,~fk_categories_id~:~' || COALESCE(fk_categories_id, 'null') || '~,~fk_categories_topics_id~:~' || COALESCE(fk_categories_topics_id, 'null')
    || '~,~fk_CUB_sys_ConditionField_id~:~' || COALESCE(fk_CUB_sys_ConditionField_id, 'null') || '~,~fk_CUB_sys_ConditionFunction_id~:~' || COALESCE(fk_CUB_sys_ConditionFunction_id, 'null')
    || '~,~fk_obj_id_NewsletterOutbox~:~' || COALESCE(fk_obj_id_NewsletterOutbox, 'null') || '~,~fk_obj_id_NewsletterTemplate~:~' || COALESCE(fk_obj_id_NewsletterTemplate, 'null')
    || '~,~Panel_Id~:~' || COALESCE(Panel_Id, 'null') || '~,~Panel_Id_Parent~:~' || COALESCE(Panel_Id_Parent, 'null')
    || '~,~searchValue_number~:~' || COALESCE(searchValue_number, 'null') || '~,~searchValue_Text~:~' || replace(COALESCE(searchValue_Text, ''), char(34), '''')
    || '~,~searchValue_Date~:~' || COALESCE(strftime('%d.%m.%Y', searchValue_Date), 'null') || '~,~Selectionfield_type~:~' || COALESCE(Selectionfield_type, 'null')
    || '~,~fk_newsletter_id~:~' || COALESCE(fk_newsletter_id, 'null') || '~,~fk_obj_link_id~:~' || COALESCE(fk_obj_link_id, 'null') || '~,~status~:~saved~}', '~', char(34)))
FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @newsletter_id AND Hide = 0 ORDER BY Panel_Id, Position_Id;
