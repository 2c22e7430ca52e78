-- udsp_STAT_Get_OutputFileType(@aActive, @aLanguageID): 017 the output file types offered (only active ones for 1), in the language asked for.
SELECT STAT_Code_OutputFileType_Id, [Text] FROM STAT_Code_OutputFileType
WHERE fk_language_id = @aLanguageID AND (@aActive <> 1 OR Active = 1) ORDER BY STAT_Code_OutputFileType_Id;
