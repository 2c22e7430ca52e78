-- udsp_STAT_copy_def_selection(@aDefStatID, @oStatID OUTPUT, @aCreatorID): 017 StartStats makes a new statistic from a definition: its procedure, output path, a file name of its own, and a copy of the definition's selection criteria (a date criterion starts at today); @oStatID 0 for an unknown definition.
INSERT INTO STAT_Data_Statistic (fk_STAT_Data_DefinitionStatistic_Id, StatisticName, StatisicGroup, SQL_Script, Output_Path,
    StatisticTitle, fk_CONT_Contact_id_Creator, Date_Created)
SELECT STAT_Data_DefinitionStatistic_Id, StatisticName, StatisicGroup, SQL_Script, COALESCE(Output_Path, ''),
    StatisticName, @aCreatorID, datetime('now', 'localtime')
FROM STAT_Data_DefinitionStatistic WHERE STAT_Data_DefinitionStatistic_Id = @aDefStatID;
DECLARE @id INT;
SET @id = CASE WHEN changes() > 0 THEN last_insert_rowid() ELSE 0 END;
UPDATE STAT_Data_Statistic SET Output_FileName = 'Statistic_' || @id || '_' || strftime('%Y%m%d%H%M%S', 'now', 'localtime')
WHERE STAT_Data_Statistic_Id = @id;
INSERT INTO STAT_Data_Statistic_Selection (fk_STAT_Statistic_id, SelectionName, FunctionName, SQLParameter,
    fk_CUB_sys_ConditionField_id, SelectionValue, SelectionValue_Date, fk_categories_topics_id, Hide)
SELECT @id, SelectionName, FunctionName, SQLParameter, fk_CUB_sys_ConditionField_id, SelectionValue,
    CASE WHEN fk_CUB_sys_ConditionField_id = 90 THEN date('now', 'localtime') END, fk_categories_topics_id, Hide
FROM STAT_Data_DefinitionStatistic_Selection WHERE fk_STAT_Data_DefinitionStatistic_Id = @aDefStatID AND @id <> 0
ORDER BY STAT_Data_DefinitionStatistic_Selection_id;
SELECT @id AS [@oStatID];
