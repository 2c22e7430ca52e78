-- 025 Renmenex.Shop: shop settings, categories, products with descriptions, prices, pools and links, master data
-- (tax codes, quantity units, retail codes, manufacturers, payments, card companies), orders with their lines,
-- addresses and statuses, exchange rates; names as the code spells them.
CREATE TABLE IF NOT EXISTS SHOP_SETTINGS (
    shop_setting_key NVARCHAR(100) NOT NULL PRIMARY KEY COLLATE NOCASE, shop_setting_value NVARCHAR(1000)
);
-- SHOP_CATEGORY: one row per language under the same id; SHOP_CATEGORYRELATION links a category (0 the top level)
-- to its child; status 99 is a deleted category.
CREATE TABLE IF NOT EXISTS SHOP_CATEGORY (
    category_id INT NOT NULL, language_id INT NOT NULL, name NVARCHAR(100) COLLATE NOCASE, text NTEXT,
    PRIMARY KEY (category_id, language_id)
);
CREATE TABLE IF NOT EXISTS SHOP_CATEGORYRELATION (
    category_id INT NOT NULL, childcategory_id INT NOT NULL, level INT DEFAULT 1, status INT DEFAULT 1,
    position INT DEFAULT 0, PRIMARY KEY (category_id, childcategory_id)
);
-- SHOP_PRODUCT: status 1-5 shown, 3 active in the public lists, 99 deleted; price2 and EANCode optional.
CREATE TABLE IF NOT EXISTS SHOP_PRODUCT (
    product_id INTEGER PRIMARY KEY AUTOINCREMENT, productNr NVARCHAR(50) COLLATE NOCASE, price DECIMAL(18,2) DEFAULT 0,
    price2 DECIMAL(18,2) DEFAULT 0, promotion BIT DEFAULT 0, promotionPrice DECIMAL(18,2) DEFAULT 0, poolNr INT DEFAULT 0,
    poolPosition INT DEFAULT 0, retailDiscount BIT DEFAULT 0, retailCode INT DEFAULT 0, new BIT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, modified DATETIME DEFAULT CURRENT_TIMESTAMP, status INT DEFAULT 1,
    position INT DEFAULT 0, CustomAttribute BIT DEFAULT 0, manufacturer INT DEFAULT 0, quantityUnit INT DEFAULT 0,
    taxcode_id INT DEFAULT 0, activeDate DATETIME, expireDate DATETIME, productType_Id INT DEFAULT 0, EANCode BIGINT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS SHOP_PRODUCTDESCRIPTION (
    product_id INT NOT NULL, language_id INT NOT NULL, description1 NVARCHAR(1000) COLLATE NOCASE,
    description2 NVARCHAR(500) COLLATE NOCASE, description3 NVARCHAR(500) COLLATE NOCASE, text1 NVARCHAR(2000) COLLATE NOCASE,
    text2 NVARCHAR(2000) COLLATE NOCASE, quantityUnit NVARCHAR(50), PRIMARY KEY (product_id, language_id)
);
CREATE TABLE IF NOT EXISTS SHOP_PRODUCT_CATEGORY (
    product_id INT NOT NULL, category_id INT NOT NULL, PRIMARY KEY (product_id, category_id)
);
-- images and files of a product: CU objects (obj_id) of the lists named by the settings ShopImageList/ShopFileList
CREATE TABLE IF NOT EXISTS SHOP_PRODUCT_IMAGE (product_id INT NOT NULL, obj_id INT NOT NULL);
CREATE TABLE IF NOT EXISTS SHOP_PRODUCT_FILE (product_id INT NOT NULL, obj_id INT NOT NULL);
CREATE TABLE IF NOT EXISTS SHOP_PRODUCTPOOL (
    productpool_id INTEGER PRIMARY KEY AUTOINCREMENT, description NVARCHAR(255) COLLATE NOCASE
);
CREATE TABLE IF NOT EXISTS SHOP_QUANTITYPRICING (
    quantityPricing_id INTEGER PRIMARY KEY AUTOINCREMENT, product_id INT NOT NULL, quantity INT NOT NULL,
    price DECIMAL(18,2), type INT DEFAULT 1
);
-- master data; quantity units have one row per language under the same id
CREATE TABLE IF NOT EXISTS SHOP_QUANTITYUNIT (
    quantityunit_id INT NOT NULL, fk_language_id INT NOT NULL, quantityunit NVARCHAR(50), status INT DEFAULT 1,
    PRIMARY KEY (quantityunit_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS SHOP_RETAILCODE (
    retailcode_id INTEGER PRIMARY KEY AUTOINCREMENT, retailcode DECIMAL(18,2), status INT DEFAULT 1
);
CREATE TABLE IF NOT EXISTS SHOP_TAXCODE (
    taxcode_id INTEGER PRIMARY KEY AUTOINCREMENT, taxRate DECIMAL(18,2), status INT DEFAULT 1, taxType INT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS SHOP_MANUFACTURER (
    manufacturer_id INTEGER PRIMARY KEY AUTOINCREMENT, manufacturer NVARCHAR(100) COLLATE NOCASE, status INT DEFAULT 1
);
-- payment types per language (payment_id 1 in advance, 2 on invoice, 3 credit card as Payment.PaymentType names them)
CREATE TABLE IF NOT EXISTS SHOP_PAYMENT (
    payment_id INT NOT NULL, fk_language_id INT NOT NULL, paymentMethod NVARCHAR(100), status INT DEFAULT 1,
    show_ccard BIT DEFAULT 0, PRIMARY KEY (payment_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS SHOP_CCARD_COMPANY (
    ccard_company_id INTEGER PRIMARY KEY AUTOINCREMENT, ccard_company NVARCHAR(50), status INT DEFAULT 1
);
CREATE TABLE IF NOT EXISTS SHOP_EXCHANGERATE (
    sourceCurrency_id INT NOT NULL, targetCurrency_id INT NOT NULL, rate FLOAT NOT NULL, date DATETIME NOT NULL
);
-- SHOP_ORDER: status as SHOP_ORDERSTATUS names it (0 new, 2 payment pending, 99 deleted); orderNr is given on the
-- first save (from the setting orderNr_startingNumber).
CREATE TABLE IF NOT EXISTS SHOP_ORDER (
    order_id INTEGER PRIMARY KEY AUTOINCREMENT, orderNr INT, contact_id INT DEFAULT 0, status INT DEFAULT 0,
    payment_id INT DEFAULT 0, GUID NVARCHAR(50) COLLATE NOCASE, created DATETIME, orderDate DATETIME,
    registered BIT DEFAULT 0, differentAddress BIT DEFAULT 0, deliveryDate NVARCHAR(50),
    ccardCompany NVARCHAR(50), ccardNr NVARCHAR(50), ccardExpires NVARCHAR(50), ccardOwner NVARCHAR(100),
    specialField1 NVARCHAR(1000), comment NVARCHAR(4000), PDF_generatedOrderDocument NVARCHAR(1000), PDF_Path NVARCHAR(1000),
    ShippingCosts FLOAT DEFAULT 0, LowQuantitySurcharge FLOAT DEFAULT 0, ProductsCount INT DEFAULT 0,
    TotalCosts FLOAT DEFAULT 0, TotalCostsExclVat FLOAT, DiscountId INT, DiscountName NVARCHAR(255),
    DiscountPercent FLOAT, DiscountAmount FLOAT, DiscountCategoryIds NVARCHAR(1000)
);
-- order lines: status 1 in the basket, 3 ordered, 99 removed; attribute/attribute2/attribute3 hold the product
-- name, tax percentage and price text of the public order flow (SimpleOrderProduct).
CREATE TABLE IF NOT EXISTS SHOP_ORDER_PRODUCT (
    order_product_id INTEGER PRIMARY KEY AUTOINCREMENT, order_id INT NOT NULL, product_id INT, quantity INT DEFAULT 0,
    price FLOAT DEFAULT 0, total FLOAT DEFAULT 0, taxtotal FLOAT DEFAULT 0, TotalBeforeDiscount FLOAT,
    DiscountQuantityPercentage FLOAT, DiscountQuantityTotal FLOAT, DiscountPeriodPercentage FLOAT,
    DiscountPeriodTotal FLOAT, serial NVARCHAR(100), licence NVARCHAR(100), comment NVARCHAR(1000),
    attribute NVARCHAR(255), attribute2 NVARCHAR(255), attribute3 NVARCHAR(255), status INT DEFAULT 1,
    AppliedCategoryDiscount BIT DEFAULT 0
);
-- addresses of an order: addresstype_id 0 billing, 1 shipping (OrderAddress.OrderAddress_Type)
CREATE TABLE IF NOT EXISTS SHOP_ORDERADDRESS (
    orderaddress_id INTEGER PRIMARY KEY AUTOINCREMENT, order_id INT NOT NULL, addresstype_id INT NOT NULL,
    salutation NVARCHAR(50), firstname NVARCHAR(50) COLLATE NOCASE, lastname NVARCHAR(50) COLLATE NOCASE,
    company NVARCHAR(50), address_1 NVARCHAR(100), address_2 NVARCHAR(100), postalcode NVARCHAR(50),
    city NVARCHAR(50) COLLATE NOCASE, country NVARCHAR(50), email NVARCHAR(128), phone NVARCHAR(25), fax NVARCHAR(25),
    customerNr NVARCHAR(25), mobile NVARCHAR(50), association NVARCHAR(50), department NVARCHAR(50), postbox NVARCHAR(50)
);
-- order statuses per language (udsp_CU_*OrderStatus*): id is the SHOP_ORDER.status value
CREATE TABLE IF NOT EXISTS SHOP_ORDERSTATUS (
    id INT NOT NULL, language_id INT NOT NULL, name NVARCHAR(50), active BIT DEFAULT 1, PRIMARY KEY (id, language_id)
);
