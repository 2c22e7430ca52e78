-- udsp_STAT_update_stat_info(@aStatID, @aStatName, @aStatDescription, @aNotificationSwitch, @aNotificationAddress, @aOutputFileType): 017 StartStats/StatSelection save the title, note, notification and output type of a statistic.
UPDATE STAT_Data_Statistic SET StatisticTitle = @aStatName, StatisticDescription = @aStatDescription,
    StatisticNotificationSwitch = @aNotificationSwitch, StatisticNoficationAdresses = @aNotificationAddress,
    fk_STAT_Code_OutputFileType_Id = @aOutputFileType
WHERE STAT_Data_Statistic_Id = @aStatID;
