-- 001 Contact (the CU back end's address screens): the postcodes that the address editor's postcode lookup
-- (PLZLookup.aspx, called as the postcode or city is typed) offers, by country (NL_COUNTRY's country_id).
CREATE TABLE IF NOT EXISTS NL_POSTALCODE (
    postalcode_id INTEGER PRIMARY KEY AUTOINCREMENT,
    postal_code NVARCHAR(20) NOT NULL, city NVARCHAR(100) NOT NULL, fk_Country_Id INT DEFAULT 0
);
