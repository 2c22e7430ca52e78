-- udsp_CU_GetDeletedObjIdsInList(@sourceObjIds): 005 UtilCommon.GetDeletedObjIdsInList: of the comma-separated object
-- ids, those that no longer stand in OBJ (deleted for good), so that their published files may go.
WITH RECURSIVE ids(rest, id) AS (
    SELECT COALESCE(@sourceObjIds, '') || ',', NULL
    UNION ALL
    SELECT SUBSTR(rest, INSTR(rest, ',') + 1), CAST(TRIM(SUBSTR(rest, 1, INSTR(rest, ',') - 1)) AS INTEGER) FROM ids WHERE rest <> '')
SELECT DISTINCT id FROM ids WHERE id IS NOT NULL AND id NOT IN (SELECT obj_id FROM OBJ);
