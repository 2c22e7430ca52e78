-- udsp_STAT_Update_Selection(@stat_selection_id, @new_value, @category_topic_id): 017 saves a criterion's value (a date criterion keeps it as a date too); a category topic row takes '1'/'0' for ticked.
UPDATE STAT_Data_Statistic_Selection SET SelectionValue = @new_value,
    SelectionValue_Date = CASE WHEN fk_CUB_sys_ConditionField_id = 90 THEN date(@new_value) ELSE SelectionValue_Date END
WHERE STAT_Data_Statistic_Selection_id = @stat_selection_id;
