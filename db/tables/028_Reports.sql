-- 028 Renmenex.Reports.UI (the statistics screens of /ContentUpdate/tool/Reports): the ticket that showreport.aspx hands
-- to the report server with each report (UtilityReport.GetSession), names as the code spells them.
CREATE TABLE IF NOT EXISTS RS_REPORT_SESSION (
    rs_session_id INTEGER PRIMARY KEY AUTOINCREMENT,
    rs_session NVARCHAR(50) NOT NULL, rs_time DATETIME, status INT DEFAULT 1
);
