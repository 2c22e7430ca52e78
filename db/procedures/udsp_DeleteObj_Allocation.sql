-- udsp_DeleteObj_Allocation(@action, @fk_obj_id, @Obj_Allocation_ids): 013 DoSelectionIndividualContent, before it saves
-- the posted rows: the part's contacts (@action 1) or conditions (0) that are not among the ids kept ('1', '2', ...;
-- NULL keeps none).
DELETE FROM OBJ_Allocation WHERE fk_obj_id = @fk_obj_id
    AND (CASE WHEN fk_contact_id IS NULL THEN 0 ELSE 1 END) = @action
    AND instr(',' || replace(replace(COALESCE(@Obj_Allocation_ids, ''), '''', ''), ' ', '') || ',', ',' || OBJ_Allocation_id || ',') = 0;
