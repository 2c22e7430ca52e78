-- SHOP_SaveManufacturer(@id, @status, @Manufacturer) (025 Manufacturer.Save): inserts (id -1) or updates a manufacturer.
IF COALESCE(@id, 0) > 0
    UPDATE SHOP_MANUFACTURER SET manufacturer = @Manufacturer, status = @status WHERE manufacturer_id = @id;
ELSE
    INSERT INTO SHOP_MANUFACTURER (manufacturer, status) VALUES (@Manufacturer, @status);
