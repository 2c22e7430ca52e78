-- 044 Renmenex.ContentUpdate (public-site controls): the newsletter clicks that CULandingPage logs through
-- NL_SaveDeliveryClickAction (delivery, contact, clicked object and its type, the landing address).
CREATE TABLE IF NOT EXISTS NL_DELIVERY_CLICKACTION (
    clickaction_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_newsletterdelivery_id INT NOT NULL,
    fk_contact_id INT NOT NULL,
    fk_obj_id INT,
    obj_type INT,
    target NVARCHAR(1024),
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
