-- udsp_STAT_Check_SelectionDetail(@aStatID, @aConditionField_id): 017 UtilStat.CheckSelectionDetail, how many selection criteria of that condition field a statistic has.
SELECT COUNT(*) FROM STAT_Data_Statistic_Selection
WHERE fk_STAT_Statistic_id = @aStatID AND fk_CUB_sys_ConditionField_id = @aConditionField_id AND Hide = 0;
