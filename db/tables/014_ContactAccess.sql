-- 014 Renmenex.WebServices.ContactAccess (through 005's UtilContactAccess): which contact opened which content
-- object, and the list of customer databases (DBList, read from the statistics DSN LabellingDSN; the web
-- service's apiKey is a DBID, whose DBName replaces the statistics database's name). Names as the code spells them.
CREATE TABLE IF NOT EXISTS DBList (
    DBID INTEGER PRIMARY KEY, DBName NVARCHAR(100) COLLATE NOCASE, Customer NVARCHAR(100), CUURL NVARCHAR(200)
);
CREATE TABLE IF NOT EXISTS OBJ_CONTACT_ACCESS (
    obj_contact_access_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_obj_id INT NOT NULL, fk_contact_id INT NOT NULL,
    access_date DATETIME
);
