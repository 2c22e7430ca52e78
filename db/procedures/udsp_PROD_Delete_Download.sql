-- udsp_PROD_Delete_Download(@PROD_base_Download_id)
-- (034 Model_PROD_base_Download._Delete): marks the download deleted (hide 1).
UPDATE PROD_base_Download SET hide = 1, date_Modified = GETDATE() WHERE PROD_base_Download_id = @PROD_base_Download_id;
