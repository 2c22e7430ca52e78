-- RunAccounting(@kunden_id, @projekt_id, @bisdatum, @endstatus, @uid, @AccountOperationId OUTPUT): 037
-- Accounting.RunAccounting (033's AccountForm "Verbuchen"): the customer's time entries (of the project, or of all
-- its projects with 0) that end by @bisdatum and have not reached @endstatus are set to it, and the run is recorded;
-- @AccountOperationId is the run's id, or -1 when no entry was due.
IF NOT EXISTS (SELECT 1 FROM REPORT WHERE fk_company_id = @kunden_id AND (@projekt_id = 0 OR fk_main_project_id = @projekt_id)
               AND enddate <= @bisdatum AND fk_report_state_type_id < @endstatus)
    SELECT -1 AS [@AccountOperationId]
ELSE
BEGIN
    INSERT INTO AccountingOperation (customer_id, project_id, todate, tostate, created_uid)
        VALUES (@kunden_id, @projekt_id, @bisdatum, @endstatus, @uid);
    DECLARE @id INT;
    SET @id = last_insert_rowid();
    UPDATE REPORT SET fk_report_state_type_id = @endstatus, modified = CURRENT_TIMESTAMP, modified_uid = @uid
        WHERE fk_company_id = @kunden_id AND (@projekt_id = 0 OR fk_main_project_id = @projekt_id)
          AND enddate <= @bisdatum AND fk_report_state_type_id < @endstatus;
    SELECT @id AS [@AccountOperationId]
END
