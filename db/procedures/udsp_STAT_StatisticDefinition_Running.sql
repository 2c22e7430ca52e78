-- udsp_STAT_StatisticDefinition_Running(@iContactIdUser, @iLanguageId): 017 ListStatsRunning, the statistics being made (status 1), a user's own or all for 0.
SELECT s.STAT_Data_Statistic_Id, s.StatisticName, s.StatisicGroup, s.StatisticTitle, s.StatisticDescription,
       COALESCE(c.username, '') AS Creator, s.Date_Start, s.Date_End
FROM STAT_Data_Statistic s LEFT JOIN CU_CONTACT c ON c.contact_id = s.fk_CONT_Contact_id_Creator
WHERE s.Hide = 0 AND s.fk_STAT_Code_StatisticStatus_id = 1
  AND (COALESCE(@iContactIdUser, 0) = 0 OR s.fk_CONT_Contact_id_Creator = @iContactIdUser)
ORDER BY s.Date_Start DESC;
