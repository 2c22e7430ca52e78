-- udsp_PROD_Select_ProductPrices(@prodId, @lang_Id)
-- (004 ProductDataPool.GetPrices, for each variant of a product's detail): the product's prices per price list,
-- with the price including VAT, the currency, and the period and price text in @lang_Id.
SELECT d.PROD_base_Product_PriceDefinition_id AS PriceDefinitionId, CAST(d.Price AS REAL) AS Price,
    CAST(ROUND(d.Price * (100 + d.VAT) / 100, 2) AS REAL) AS PriceWithVAT, d.fk_PROD_base_Pricelist_id AS PriceListId,
    d.fk_PROD_code_PriceType_id AS PriceTypeId, d.fk_PROD_code_Currency_id AS CurrencyId, c.Currency,
    d.fk_PROD_code_PricePeriod_id AS PeriodId, pp.PricePeriod, d.fk_PROD_code_PriceText_id AS PriceTextId, pt.PriceText
FROM PROD_base_Product_PriceDefinition d
LEFT JOIN PROD_code_Currency c ON c.PROD_code_Currency_id = d.fk_PROD_code_Currency_id
LEFT JOIN PROD_code_PricePeriod_Name pp ON pp.fk_PROD_code_PricePeriod_id = d.fk_PROD_code_PricePeriod_id AND pp.fk_language_id = @lang_Id
LEFT JOIN PROD_code_PriceText_Name pt ON pt.fk_PROD_code_PriceText_id = d.fk_PROD_code_PriceText_id AND pt.fk_language_id = @lang_Id
WHERE d.fk_PROD_base_Product_id = @prodId AND d.hide = 0
ORDER BY d.fk_PROD_base_Pricelist_id, d.fk_PROD_code_PriceType_id;
