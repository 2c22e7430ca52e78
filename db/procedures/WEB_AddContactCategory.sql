-- WEB_AddContactCategory(@contactid, @categoryid) (036 Contact.AddShopCategory, after an order): remembers the shop
-- category of a bought product for the contact, once.
INSERT OR IGNORE INTO web_contact_Productcategory (fk_contact_id, fk_shopcategory_id) VALUES (@contactid, @categoryid);
