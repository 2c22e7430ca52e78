-- 033 Renmenex.Reporting.UI (the reporting screens of /ContentUpdate): the files uploaded to a support case
-- (fileupload.aspx through 037's Utility.GetValidFilename/SaveSupportFile and SupportFiles), names as the code spells them.
CREATE TABLE IF NOT EXISTS SUPPORT_FILES (
    file_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_support_id INT NOT NULL, filename NVARCHAR(255), file_index INT DEFAULT 0, fullname NVARCHAR(4000),
    dateuploaded DATETIME DEFAULT CURRENT_TIMESTAMP
);
