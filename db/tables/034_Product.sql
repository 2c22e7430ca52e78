-- 034 Renmenex.Product (the product admin of 023 edits it through 034's models): products, categories and their
-- relations, specification types and values, certificates, download types, images, accessories, articles and
-- downloads. A *_Name table holds the language-dependent texts of its row (one row per fk_language_id).
-- Every base/code row carries the audit columns the models read (date_/fk_Contact_Id_ Created/Modified) and hide
-- (1: deleted).
CREATE TABLE IF NOT EXISTS PROD_base_Product (
    PROD_base_Product_id INTEGER PRIMARY KEY AUTOINCREMENT, product_nr NVARCHAR(50) COLLATE NOCASE, weight INT DEFAULT 0,
    product_switch BIT DEFAULT 0, accessories_switch BIT DEFAULT 0, active BIT DEFAULT 0, position INT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0,
    -- 004's catalogue (027's product controls): the product's type, unit and variant (the main product of a variant)
    fk_PROD_code_product_type_id INT DEFAULT 0, product_unit NVARCHAR(50), fk_PROD_Base_ProductVariant_Type_id INT DEFAULT 0,
    fk_PROD_Base_Product_id_MainProduct_byVariant INT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Name (
    PROD_base_Product_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL, fk_language_id INT NOT NULL,
    product_name NVARCHAR(200) COLLATE NOCASE, usage NTEXT, advantages NTEXT, description NTEXT, technicalDescription NTEXT,
    -- 004's catalogue: short description, packaging, design type and availability per language
    ShortDescription NTEXT, product_packaging NVARCHAR(200), product_design_type NVARCHAR(200), AvailabilityName NVARCHAR(100)
);
CREATE TABLE IF NOT EXISTS PROD_base_Category (
    PROD_base_Category_id INTEGER PRIMARY KEY AUTOINCREMENT, category_product BIT DEFAULT 0, category_accessories BIT DEFAULT 0,
    category_nr INT DEFAULT 0, image NVARCHAR(200), active BIT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Category_Name (
    PROD_base_Category_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Category_id INT NOT NULL, fk_language_id INT NOT NULL,
    categoryName NVARCHAR(200) COLLATE NOCASE, description NTEXT
);
-- the category tree: parent 0 is the top level
CREATE TABLE IF NOT EXISTS PROD_base_Category_Relation (
    PROD_base_Category_Relation_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Category_id_parent INT NOT NULL,
    fk_PROD_base_Category_id_child INT NOT NULL, position INT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP, hide BIT DEFAULT 0
);
-- product_accessories_switch: 1 the product's product categories, 2 its accessory categories
CREATE TABLE IF NOT EXISTS PROD_base_Product_Category (
    PROD_base_Product_Category_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_base_Category_id INT NOT NULL, product_accessories_switch INT DEFAULT 1, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Download_Type (
    PROD_code_Download_Type_id INTEGER PRIMARY KEY AUTOINCREMENT, active BIT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Download_Type_Name (
    PROD_code_Download_Type_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Download_Type_id INT NOT NULL,
    fk_language_id INT NOT NULL, downloadTypeName NVARCHAR(50) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS PROD_code_Specification_Type (
    PROD_code_Specification_Type_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Specification_Main_Type_id INT, position INT DEFAULT 0, active BIT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Specification_Type_Name (
    PROD_code_Specification_Type_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Specification_Type_id INT NOT NULL, fk_language_id INT NOT NULL,
    specificationTypeName NVARCHAR(100) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS PROD_code_Specification (
    PROD_code_Specification_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Specification_Type_id INT DEFAULT 0, active BIT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Specification_Name (
    PROD_code_Specification_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Specification_id INT NOT NULL, fk_language_id INT NOT NULL,
    specificationName NVARCHAR(100) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS PROD_code_Certificate (
    PROD_code_Certificate_id INTEGER PRIMARY KEY AUTOINCREMENT, active BIT DEFAULT 0, position INT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Certificate_Name (
    PROD_code_Certificate_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Certificate_id INT NOT NULL, fk_language_id INT NOT NULL,
    imageName NVARCHAR(200) COLLATE NOCASE, certificateName NVARCHAR(200) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Specification (
    PROD_base_Product_Specification_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_code_Specification_id INT NOT NULL, position INT DEFAULT 0, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
-- an accessory (a product with accessories_switch) of a product, chosen from an accessory category
CREATE TABLE IF NOT EXISTS PROD_base_Product_Accessories (
    PROD_base_Product_Accessories_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_base_Product_id_Accessories INT NOT NULL, fk_PROD_base_Category_id INT DEFAULT 0, position INT DEFAULT 0, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Certificate (
    PROD_base_Product_Certificate_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_code_Certificate_id INT NOT NULL, position INT DEFAULT 0, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
-- for which languages a product image is shown (the image form's choice)
CREATE TABLE IF NOT EXISTS PROD_code_ImageLangSetting (
    PROD_code_ImageLangSetting_id INTEGER PRIMARY KEY AUTOINCREMENT, position INT DEFAULT 0, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_ImageLangSetting_Name (
    PROD_code_ImageLangSetting_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_ImageLangSetting_id INT NOT NULL,
    fk_language_id INT NOT NULL, ImageLangSetting_Name NVARCHAR(100) COLLATE NOCASE
);
-- a product's image: one row per language (fk_language_id) it was entered in
CREATE TABLE IF NOT EXISTS PROD_base_Product_Image (
    PROD_base_Product_Image_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_code_ImageLangSetting_id INT DEFAULT 0, fk_language_id INT NOT NULL, ImageName NVARCHAR(200) COLLATE NOCASE,
    Description NVARCHAR(1000), position INT DEFAULT 0, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
-- the articles (order numbers) of a product, with their names and descriptions per language
CREATE TABLE IF NOT EXISTS PROD_base_Article (
    PROD_base_Article_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL, article_nr NVARCHAR(50) COLLATE NOCASE,
    active BIT DEFAULT 1, position INT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Article_Name (
    PROD_base_Article_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Article_id INT NOT NULL, fk_language_id INT NOT NULL,
    article_name NVARCHAR(200) COLLATE NOCASE, description NTEXT
);
-- a download (a file of a download type, its name per language) and the products it belongs to; link_obj_id is the
-- CU link object (023's ActsDownload) that stands for it
CREATE TABLE IF NOT EXISTS PROD_base_Download (
    PROD_base_Download_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Download_Type_id INT DEFAULT 0,
    fk_PROD_code_DownloadLangSetting_id INT DEFAULT 0, file NVARCHAR(100), icon NVARCHAR(4), position INT DEFAULT 0,
    size INT DEFAULT 0, link_obj_id INT DEFAULT 0,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Download_Name (
    PROD_base_Download_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Download_id INT NOT NULL,
    fk_language_id INT NOT NULL, Name NVARCHAR(100) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Download (
    PROD_base_Product_Download_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_base_download_id INT NOT NULL, position INT DEFAULT 0, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
-- what 004's catalogue (the public site's product controls of 027) reads beside: a product's package products and its
-- configurations (options with their values)
CREATE TABLE IF NOT EXISTS PROD_base_Product_Package (
    PROD_base_Product_Package_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_base_Product_id_Package INT NOT NULL, position INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Configuration (
    PROD_base_Product_Configuration_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    position INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Configuration_Name (
    fk_PROD_base_Product_Configuration_id INT NOT NULL, fk_language_id INT NOT NULL, Name NVARCHAR(200) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Configuration_Detail (
    PROD_base_Product_Configuration_Detail_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_Configuration_id INT NOT NULL,
    FreeDefinition BIT DEFAULT 0, OnStock BIT DEFAULT 1, ImageName NVARCHAR(200), position INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_Configuration_Detail_Name (
    fk_PROD_base_Product_Configuration_Detail_id INT NOT NULL, fk_language_id INT NOT NULL,
    ConfigurationDetailValue NVARCHAR(200) COLLATE NOCASE, ImageDescription NVARCHAR(500)
);
-- the main types that group specification types
CREATE TABLE IF NOT EXISTS PROD_code_Specification_Main_Type (
    PROD_code_Specification_Main_Type_id INTEGER PRIMARY KEY AUTOINCREMENT, active BIT DEFAULT 1,
    date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, date_Modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_Contact_Id_Created INT DEFAULT 0, fk_Contact_Id_Modified INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Specification_Main_Type_Name (
    PROD_code_Specification_Main_Type_Name_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_code_Specification_Main_Type_id INT NOT NULL,
    fk_language_id INT NOT NULL, specificationMainTypeName NVARCHAR(50) COLLATE NOCASE
);
-- what 004's product detail reads beside: a product's order information (texts per language), the specification
-- values a product variant type offers (004's Product.Durations: specification type 28, Participators: 27; a
-- variant names its own values in PROD_base_Product_Specification), and a product's prices per price list (1 the
-- basic one) with currency, period ("per person") and price text (1 on request, 2 "from")
CREATE TABLE IF NOT EXISTS PROD_base_Product_OrderInformation (
    PROD_base_Product_OrderInformation_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    active BIT DEFAULT 1, position INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_OrderInformation_Name (
    fk_PROD_base_Product_OrderInformation_id INT NOT NULL, fk_language_id INT NOT NULL, Name NVARCHAR(200), Description NTEXT
);
CREATE TABLE IF NOT EXISTS PROD_Base_ProductVariant_Specification (
    PROD_Base_ProductVariant_Specification_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_Base_ProductVariant_Type_id INT NOT NULL,
    fk_PROD_code_Specification_id INT NOT NULL, position INT DEFAULT 0, hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_base_Product_PriceDefinition (
    PROD_base_Product_PriceDefinition_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_PROD_base_Product_id INT NOT NULL,
    fk_PROD_base_Pricelist_id INT DEFAULT 1, fk_PROD_code_PriceType_id INT DEFAULT 1, fk_PROD_code_Currency_id INT DEFAULT 1,
    fk_PROD_code_PricePeriod_id INT DEFAULT 0, fk_PROD_code_PriceText_id INT DEFAULT 0, Price FLOAT DEFAULT 0, VAT FLOAT DEFAULT 0,
    hide BIT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS PROD_code_Currency (PROD_code_Currency_id INTEGER PRIMARY KEY AUTOINCREMENT, Currency NVARCHAR(3));
CREATE TABLE IF NOT EXISTS PROD_code_PricePeriod_Name (fk_PROD_code_PricePeriod_id INT NOT NULL, fk_language_id INT NOT NULL, PricePeriod NVARCHAR(50));
CREATE TABLE IF NOT EXISTS PROD_code_PriceText_Name (fk_PROD_code_PriceText_id INT NOT NULL, fk_language_id INT NOT NULL, PriceText NVARCHAR(100));
