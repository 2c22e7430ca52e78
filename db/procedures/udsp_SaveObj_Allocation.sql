-- udsp_SaveObj_Allocation(@OBJ_Allocation_id, @fk_obj_id, @fk_contact_id, @fk_CUB_sys_ConditionField_id, @fk_CUB_sys_ConditionFunction_id, @ConditionValue, @position, @groupNumber, @fk_contact_id_LastUser):
-- 013 DoSelectionIndividualContent: a contact or a condition the part is meant for, the row @OBJ_Allocation_id changed
-- or (0, unknown) a new one.
IF EXISTS (SELECT 1 FROM OBJ_Allocation WHERE OBJ_Allocation_id = @OBJ_Allocation_id AND fk_obj_id = @fk_obj_id)
    UPDATE OBJ_Allocation SET fk_contact_id = @fk_contact_id, fk_CUB_sys_ConditionField_id = @fk_CUB_sys_ConditionField_id,
        fk_CUB_sys_ConditionFunction_id = @fk_CUB_sys_ConditionFunction_id, ConditionValue = @ConditionValue, position = @position,
        groupNumber = @groupNumber, fk_contact_id_LastUser = @fk_contact_id_LastUser, modified = GETDATE()
    WHERE OBJ_Allocation_id = @OBJ_Allocation_id;
ELSE
    INSERT INTO OBJ_Allocation (fk_obj_id, fk_contact_id, fk_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFunction_id, ConditionValue,
        position, groupNumber, fk_contact_id_LastUser)
    VALUES (@fk_obj_id, @fk_contact_id, @fk_CUB_sys_ConditionField_id, @fk_CUB_sys_ConditionFunction_id, @ConditionValue, @position,
        @groupNumber, @fk_contact_id_LastUser);
