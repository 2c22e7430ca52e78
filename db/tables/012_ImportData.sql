-- 012 ImportData (DatabaseManager.DBExists): the catalog view sysobjects that asks whether the import's table exists,
-- over SQLite's own catalog (xtype 'U' a table, 'V' a view).
CREATE VIEW IF NOT EXISTS sysobjects AS
    SELECT rowid AS id, name, CASE type WHEN 'table' THEN 'U' WHEN 'view' THEN 'V' ELSE 'K' END AS xtype FROM sqlite_master;
