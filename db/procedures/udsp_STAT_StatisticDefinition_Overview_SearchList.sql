-- udsp_STAT_StatisticDefinition_Overview_SearchList(@iStatisticName, @iStatisticTitle, @iStatisticGroup, @iStatisticCreator, @iStatisticCreateDateFrom, @iStatisticCreateDateTo, @iContactIdUser, @iLanguageId, @iPageIndex, @iPageSize): 017 ListStatsOverview, the finished statistics (status 2) found, one page of them, each row with the TotalRow found.
WITH found AS (
    SELECT s.STAT_Data_Statistic_Id, s.StatisticName, s.StatisicGroup, s.StatisticTitle, s.StatisticDescription,
           s.Output_Path, s.Output_FileName, COALESCE(c.username, '') AS Creator, s.Date_Created, s.Date_Start, s.Date_End
    FROM STAT_Data_Statistic s LEFT JOIN CU_CONTACT c ON c.contact_id = s.fk_CONT_Contact_id_Creator
    WHERE s.Hide = 0 AND s.fk_STAT_Code_StatisticStatus_id = 2
      AND COALESCE(s.StatisticName, '') LIKE '%' || COALESCE(@iStatisticName, '') || '%'
      AND COALESCE(s.StatisticTitle, '') LIKE '%' || COALESCE(@iStatisticTitle, '') || '%'
      AND COALESCE(s.StatisicGroup, '') LIKE '%' || COALESCE(@iStatisticGroup, '') || '%'
      AND COALESCE(c.username, '') LIKE '%' || COALESCE(@iStatisticCreator, '') || '%'
      AND (COALESCE(@iStatisticCreateDateFrom, '') = '' OR date(s.Date_Created) >= date(@iStatisticCreateDateFrom))
      AND (COALESCE(@iStatisticCreateDateTo, '') = '' OR date(s.Date_Created) <= date(@iStatisticCreateDateTo)))
SELECT (SELECT COUNT(*) FROM found) AS TotalRow, found.* FROM found
ORDER BY Date_End DESC, STAT_Data_Statistic_Id DESC
LIMIT @iPageSize OFFSET @iPageIndex * @iPageSize;
