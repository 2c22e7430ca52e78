-- udsp_STAT_StatisticDefinition_SearchList(@iStatisticName, @iStatisticGroup, @iStatisticCreator, @iStatisticCreateDate, @iContactIdUser, @iLanguageId): 017 StartStats' search of the statistic definitions (StatsDefSearchList pages on RowNum); a date given is matched by day.
SELECT ROW_NUMBER() OVER (ORDER BY d.StatisticName, d.STAT_Data_DefinitionStatistic_Id) AS RowNum,
       d.STAT_Data_DefinitionStatistic_Id AS StatID, d.StatisticName, d.StatisicGroup,
       COALESCE(c.username, '') AS Creator, d.Date_Created
FROM STAT_Data_DefinitionStatistic d LEFT JOIN CU_CONTACT c ON c.contact_id = d.fk_CONT_Contact_id_Creator
WHERE d.Hide = 0
  AND COALESCE(d.StatisticName, '') LIKE '%' || COALESCE(@iStatisticName, '') || '%'
  AND COALESCE(d.StatisicGroup, '') LIKE '%' || COALESCE(@iStatisticGroup, '') || '%'
  AND COALESCE(c.username, '') LIKE '%' || COALESCE(@iStatisticCreator, '') || '%'
  AND (COALESCE(@iStatisticCreateDate, '') = '' OR date(d.Date_Created) = date(@iStatisticCreateDate))
ORDER BY RowNum;
