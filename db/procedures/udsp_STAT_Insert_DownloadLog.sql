-- udsp_STAT_Insert_DownloadLog(@statid, @contactid, @date): 017 ListStatsOverview logs who downloaded a statistic when.
INSERT INTO STAT_Data_DownloadLog (fk_STAT_Data_Statistic_Id, fk_CONT_Contact_id, Date_Download) VALUES (@statid, @contactid, @date);
