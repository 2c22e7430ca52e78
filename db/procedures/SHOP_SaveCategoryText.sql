-- SHOP_SaveCategoryText(@category_id OUTPUT, @bezeichnung, @language, @parentID, @status, @level, @text) (025 Category.Save):
-- a category's name and text in one language (id 0: a new id) and its relation under @parentID (0 the top level).
IF COALESCE(@category_id, 0) <= 0 SET @category_id = (SELECT COALESCE(MAX(category_id), 1) + 1 FROM SHOP_CATEGORY);
INSERT OR REPLACE INTO SHOP_CATEGORY (category_id, language_id, name, text) VALUES (@category_id, @language, @bezeichnung, @text);
DELETE FROM SHOP_CATEGORYRELATION WHERE childcategory_id = @category_id AND category_id <> COALESCE(@parentID, 0);
UPDATE SHOP_CATEGORYRELATION SET level = @level, status = @status WHERE childcategory_id = @category_id;
INSERT INTO SHOP_CATEGORYRELATION (category_id, childcategory_id, level, status, position)
    SELECT COALESCE(@parentID, 0), @category_id, @level, @status,
        (SELECT COALESCE(MAX(position), 0) + 1 FROM SHOP_CATEGORYRELATION WHERE category_id = COALESCE(@parentID, 0))
    WHERE NOT EXISTS (SELECT 1 FROM SHOP_CATEGORYRELATION WHERE childcategory_id = @category_id);
SELECT @category_id AS [@category_id];
