-- SHOP_SaveTaxCode(@id, @status, @TaxRate) (025 TaxCode.Save): inserts (id -1) or updates a tax code.
IF COALESCE(@id, 0) > 0
    UPDATE SHOP_TAXCODE SET taxRate = @TaxRate, status = @status WHERE taxcode_id = @id;
ELSE
    INSERT INTO SHOP_TAXCODE (taxRate, status) VALUES (@TaxRate, @status);
