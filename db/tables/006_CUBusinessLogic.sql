-- 006 Renmenex.ContentUpdate.CUBusinessLogic (document management: rights on files, fields to display, file
-- upload) reads and writes these through 005's CubFile, CubFileObject, DBFile and Obj; names as the code spells them.
-- The category topics of a document's container (Obj.GetCategoriesTopicsList) are 036's NL_OBJ_CATEGORIES_TOPICS.

-- The uploaded files of a template path (CubFile: ReadRecord's columns); a file kept in the database store
-- points at its documentstore row (fk_DocumentStore_id > 0). Checked out: fk_contact_id_checkedout > 0.
CREATE TABLE IF NOT EXISTS _CUB_FILES (
    _CUB_FILES_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    path NVARCHAR(500),
    templatepath NVARCHAR(500) COLLATE NOCASE,
    filename NVARCHAR(255) COLLATE NOCASE,
    referFilename NVARCHAR(255) COLLATE NOCASE,
    filesize DECIMAL(18, 2) DEFAULT 0,
    FileType NVARCHAR(50),
    disabled BIT NOT NULL DEFAULT 0,
    inused BIT NOT NULL DEFAULT 0,
    Hide BIT NOT NULL DEFAULT 0,
    last_user INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP,
    modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_DocumentStore_id INT DEFAULT 0,
    last_check DATETIME,
    usage_count INT DEFAULT 0,
    fk_contact_id_checkedout INT DEFAULT 0,
    fk_contact_id_lastmodified INT DEFAULT 0,
    date_checkedout DATETIME
);

-- Which CU file objects (class 9) use a _CUB_FILES row, per language and web (CubFileObject).
CREATE TABLE IF NOT EXISTS _CUB_FILES_Object (
    _CUB_FILES_Object_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CUB_FILES_Id INT NOT NULL,
    fk_obj_id INT NOT NULL,
    obj_lang INT NOT NULL DEFAULT 0,
    projectType INT DEFAULT 0,
    fk_obj_id_Project INT DEFAULT 0,
    Hide BIT NOT NULL DEFAULT 0,
    last_user INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP,
    modified DATETIME DEFAULT CURRENT_TIMESTAMP
);

-- The database file store (DBFile: SaveDBFile, Search, LoadFile).
CREATE TABLE IF NOT EXISTS documentstore (
    id INTEGER PRIMARY KEY AUTOINCREMENT,
    accesscounter INT NOT NULL DEFAULT 0,
    [path] NVARCHAR(500) COLLATE NOCASE,
    filename NVARCHAR(255) COLLATE NOCASE,
    deleted BIT NOT NULL DEFAULT 0,
    size INT DEFAULT 0,
    filetype NVARCHAR(50),
    contenttype NVARCHAR(100),
    fileobj IMAGE,
    creationdate DATETIME DEFAULT CURRENT_TIMESTAMP
);
