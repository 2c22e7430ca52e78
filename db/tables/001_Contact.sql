-- 001 Contact (the CU back end's address screens): the postcodes that the address editor's postcode lookup
-- (PLZLookup.aspx, called as the postcode or city is typed) offers, by country (NL_COUNTRY's country_id).
CREATE TABLE IF NOT EXISTS NL_POSTALCODE (
    postalcode_id INTEGER PRIMARY KEY AUTOINCREMENT,
    postal_code NVARCHAR(20) NOT NULL, city NVARCHAR(100) NOT NULL, fk_Country_Id INT DEFAULT 0
);
-- A contact's topic subscriptions and unsubscriptions as the back end's ContactCategories logs them (form type 40),
-- with the subscription status and validity a category may show (NL_SUBSCRIBESTATUS, per language).
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_SUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_form_type_id INT, fk_subscribeStatus_id INT, valid_from DATETIME, valid_to DATETIME,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_UNSUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_form_type_id INT, fk_subscribeStatus_id INT, valid_from DATETIME, valid_to DATETIME,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_SUBSCRIBESTATUS (
    subscribestatus_id INT NOT NULL, fk_language_id INT NOT NULL, subscribestatus NVARCHAR(100), status INT DEFAULT 1,
    PRIMARY KEY (subscribestatus_id, fk_language_id)
);
