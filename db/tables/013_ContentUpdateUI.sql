-- 013 Renmenex.ContentUpdate.UI (the CU back end's file and image dialogs) reads these through 005's
-- CubFileCategory; names as the code spells them.

-- The file categories (CubFileCategory.ReadRecord's columns): Mandatory 1 a mandatory (major) category, 0 a tag (minor); status 1 active.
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
-- The text of each object's property Value per language, a long text from LONGTEXT (CorrectAllInternalLinks.aspx).
CREATE VIEW IF NOT EXISTS udvw_OBJ_PROP_VALUE_GetTextValue AS
    SELECT v.obj_prop_value_id, v.obj_id, v.language_id, COALESCE(lt.[value], v.[value]) AS Value
    FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'Value'
    LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id;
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
-- The rights of a CU user that EditCUContact shows and saves: each permission_name is a column of CU_CONTACT;
-- internal ones only for an internal login.
CREATE TABLE IF NOT EXISTS CU_PERMISSION (
    permission_id INTEGER PRIMARY KEY AUTOINCREMENT,
    permission_name NVARCHAR(100) NOT NULL,
    position INT NOT NULL DEFAULT 0,
    internal BIT NOT NULL DEFAULT 0
);
-- Where the return mails of a newsletter delivery go (NewsletterForwarding, on LabellingDSN; 043 CUManager writes the
-- rows): one row per installation (DBID = CU setting serialnr) and forwarding id.
CREATE TABLE IF NOT EXISTS ForwardingReturnMails (
    forward_id INT NOT NULL,
    DBID NVARCHAR(50) NOT NULL,
    forwardingmailimmediatly BIT, forwardingAsAttachment BIT, forwardMails BIT,
    forwardFolders NVARCHAR(500), senderDomain NVARCHAR(200), forwardingMail NVARCHAR(500), mailservice NVARCHAR(200),
    forwardingMailLanguage SMALLINT, EnableNoReply BIT, NoReplySenderAlias NVARCHAR(200), NoReplySubject NVARCHAR(500),
    NoReplyMessage NVARCHAR(4000),
    PRIMARY KEY (forward_id, DBID)
);
-- The positions that an editor gives the products of a product overview part (WebProductOverview.ashx; 005
-- WebProductOverviewDto reads them): one row per web, part and product.
CREATE TABLE IF NOT EXISTS PROD_Data_WebProductOverview (
    WebProductOverviewId INTEGER PRIMARY KEY AUTOINCREMENT,
    ObjWebId INT NOT NULL, ObjPartId INT NOT NULL, ProductId INT NOT NULL, Position INT,
    modified_by INT, modified DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- 005 User writes its yes/no rights as the text 'True'/'False' (EditCUContact, CUContact), which SQL Server turns into
-- the bit 1/0 that Security.Validate (Active = 1) and the lists compare; SQLite keeps the text, so this does it.
CREATE TRIGGER IF NOT EXISTS CU_CONTACT_bits AFTER UPDATE ON CU_CONTACT
WHEN typeof(NEW.Active) = 'text' OR typeof(NEW.internal) = 'text' OR typeof(NEW.partadmin) = 'text' OR typeof(NEW.imageadmin) = 'text' OR typeof(NEW.pictureDisable) = 'text' OR typeof(NEW.fileadmin) = 'text' OR typeof(NEW.fileDisable) = 'text' OR typeof(NEW.setExecutable) = 'text' OR typeof(NEW.CopyNewsletter) = 'text' OR typeof(NEW.NewsletterStatistic) = 'text' OR typeof(NEW.NewsletterTestPersonSetting) = 'text' OR typeof(NEW.DragNDropNavigation) = 'text' OR typeof(NEW.ExtranetUserAdmin) = 'text'
BEGIN
    UPDATE CU_CONTACT SET Active = CASE LOWER(NEW.Active) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.Active END,
        internal = CASE LOWER(NEW.internal) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.internal END,
        partadmin = CASE LOWER(NEW.partadmin) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.partadmin END,
        imageadmin = CASE LOWER(NEW.imageadmin) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.imageadmin END,
        pictureDisable = CASE LOWER(NEW.pictureDisable) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.pictureDisable END,
        fileadmin = CASE LOWER(NEW.fileadmin) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.fileadmin END,
        fileDisable = CASE LOWER(NEW.fileDisable) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.fileDisable END,
        setExecutable = CASE LOWER(NEW.setExecutable) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.setExecutable END,
        CopyNewsletter = CASE LOWER(NEW.CopyNewsletter) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.CopyNewsletter END,
        NewsletterStatistic = CASE LOWER(NEW.NewsletterStatistic) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.NewsletterStatistic END,
        NewsletterTestPersonSetting = CASE LOWER(NEW.NewsletterTestPersonSetting) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.NewsletterTestPersonSetting END,
        DragNDropNavigation = CASE LOWER(NEW.DragNDropNavigation) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.DragNDropNavigation END,
        ExtranetUserAdmin = CASE LOWER(NEW.ExtranetUserAdmin) WHEN 'true' THEN 1 WHEN 'false' THEN 0 ELSE NEW.ExtranetUserAdmin END
    WHERE contact_id = NEW.contact_id;
END;
