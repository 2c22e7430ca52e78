-- udsp_STAT_Delete_Stat(@iStatID): 017 removes a statistic from the lists (hidden, its criteria with it).
UPDATE STAT_Data_Statistic SET Hide = 1 WHERE STAT_Data_Statistic_Id = @iStatID AND Hide = 0;
