-- udsp_PROD_Update_Poision_Data_WebProductOverview(@ObjWebId, @ObjPartId, @ProdPos, @UserId): 013 WebProductOverview.ashx,
-- the positions of the products of the part @ObjPartId on the web @ObjWebId, @ProdPos = "productId#position," for each
-- product that has one; they replace the part's former positions.
DELETE FROM PROD_Data_WebProductOverview WHERE ObjWebId = @ObjWebId AND ObjPartId = @ObjPartId;
INSERT INTO PROD_Data_WebProductOverview (ObjWebId, ObjPartId, ProductId, Position, modified_by, modified)
WITH RECURSIVE split(item, rest) AS (
    SELECT '', @ProdPos || ','
    UNION ALL
    SELECT SUBSTR(rest, 1, INSTR(rest, ',') - 1), SUBSTR(rest, INSTR(rest, ',') + 1) FROM split WHERE rest <> ''
)
SELECT @ObjWebId, @ObjPartId, CAST(SUBSTR(item, 1, INSTR(item, '#') - 1) AS INT), CAST(SUBSTR(item, INSTR(item, '#') + 1) AS INT),
    @UserId, CURRENT_TIMESTAMP
FROM split WHERE INSTR(item, '#') > 1;
