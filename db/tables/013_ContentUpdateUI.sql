-- 013 Renmenex.ContentUpdate.UI (the CU back end's file and image dialogs) reads these through 005's
-- CubFileCategory; names as the code spells them.

-- The file categories (CubFileCategory.ReadRecord's columns): type 1 major, 2 minor; status 1 active.
CREATE TABLE IF NOT EXISTS _CUB_FILES_CATEGORIES (
    _CUB_FILES_CATEGORIES_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    category_name NVARCHAR(255) COLLATE NOCASE,
    status BIT NOT NULL DEFAULT 1,
    type INT NOT NULL DEFAULT 1,
    Mandatory INT NOT NULL DEFAULT 0
);

-- Which categories a file of _CUB_FILES has (CubFileCategory.SetCategory/RemoveCategory; the category filter of the lists).
CREATE TABLE IF NOT EXISTS _CUB_FILES_FILES_CATEGORIES (
    _CUB_FILES_FILES_CATEGORIES_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CUB_FILES_Id INT NOT NULL,
    fk_CUB_FILES_CATEGORIES_Id INT NOT NULL
);

-- The images of a template path (005 CubImage: ReadRecord's columns), as _CUB_FILES for files.
CREATE TABLE IF NOT EXISTS _CUB_IMAGES (
    _CUB_IMAGES_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    path NVARCHAR(500),
    templatepath NVARCHAR(500) COLLATE NOCASE,
    filename NVARCHAR(255) COLLATE NOCASE,
    referFilename NVARCHAR(255) COLLATE NOCASE,
    description NVARCHAR(1000),
    sizeHistory NVARCHAR(1000),
    filesize DECIMAL(18, 2) DEFAULT 0,
    FileType NVARCHAR(50),
    disabled BIT NOT NULL DEFAULT 0,
    inused BIT NOT NULL DEFAULT 0,
    Hide BIT NOT NULL DEFAULT 0,
    last_user INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP,
    modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    last_check DATETIME,
    usage_count INT DEFAULT 0
);

-- The image categories (CubImageCategory.ReadRecord's columns) and which images have them.
CREATE TABLE IF NOT EXISTS _CUB_IMAGES_CATEGORIES (
    _CUB_IMAGES_CATEGORIES_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    category_name NVARCHAR(255) COLLATE NOCASE,
    status BIT NOT NULL DEFAULT 1,
    type INT NOT NULL DEFAULT 1,
    Mandatory INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS _CUB_IMAGES_IMAGES_CATEGORIES (
    _CUB_IMAGES_IMAGES_CATEGORIES_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CUB_IMAGES_Id INT NOT NULL,
    fk_CUB_IMAGES_CATEGORIES_Id INT NOT NULL
);

-- The parent of an object with the parent's class and property values (page.aspx, 005's Obj.IsList: is the
-- object an object set).
CREATE VIEW IF NOT EXISTS udvw_GetParentObjectIdByChildObjectIdObjectClassId AS
    SELECT r.parent_obj_id AS Parent_Obj_Id, r.child_obj_id AS Child_Obj_Id, o.obj_class_id AS Obj_Class_Id,
        v.obj_prop_field_id AS Obj_Prop_Field_Id, v.value AS Value
    FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.parent_obj_id LEFT JOIN OBJ_PROP_VALUE v ON v.obj_id = r.parent_obj_id;
-- Which classes an object of a class may hold (005's Obj.Classes through ListClasses).
CREATE TABLE IF NOT EXISTS CLASS_RELATION (parent_class_id INT NOT NULL, child_class_id INT NOT NULL, PRIMARY KEY (parent_class_id, child_class_id));
-- The secure download service of SecureFileAccess.ashx: a service definition names where its files are served
-- (FileRoot); each request by mail gets a hash, which the download later answers with the file's address.
CREATE TABLE IF NOT EXISTS SERV_ServiceDefinition (
    ServiceDefinitionId INTEGER PRIMARY KEY AUTOINCREMENT,
    Name NVARCHAR(255),
    FileRoot NVARCHAR(500),
    Active BIT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS SERV_DownloadRequest (
    DownloadRequestId INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_ServiceDefinitionId INT NOT NULL,
    BaseClientId NVARCHAR(50),
    Hash NVARCHAR(64),
    FileName NVARCHAR(500),
    Email NVARCHAR(255),
    URL NVARCHAR(500),
    IpAddress NVARCHAR(50),
    UserId INT DEFAULT 0,
    Created DATETIME DEFAULT CURRENT_TIMESTAMP,
    Downloads INT NOT NULL DEFAULT 0
);
-- 005's FileCategory/FileCategories: the categories of files and images (the category admin FileCategoriesForm, the
-- image category manager, the FTP import) and which file path (template path and file name) has which.
CREATE TABLE IF NOT EXISTS FILECATEGORIES (
    category_id INTEGER PRIMARY KEY AUTOINCREMENT,
    category_name NVARCHAR(50) COLLATE NOCASE,
    status INT NOT NULL DEFAULT 1,
    type INT DEFAULT 1,
    mandatory INT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS FILECATEGORIES_CATEGORIES (
    fk_category_id INT NOT NULL,
    path NVARCHAR(500) COLLATE NOCASE
);
-- The product categories (034's PROD_base_Category) that a CU object has under a button (product_categories.aspx).
CREATE TABLE IF NOT EXISTS PROD_Base_Object_Category (
    PROD_Base_Object_Category_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_obj_id INT NOT NULL,
    button_reference INT NOT NULL DEFAULT 1,
    fk_PROD_base_Category_id INT NOT NULL,
    date_created DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_contact_id_created INT DEFAULT 0
);
