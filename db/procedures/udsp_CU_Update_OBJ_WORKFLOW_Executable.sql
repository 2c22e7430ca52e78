-- udsp_CU_Update_OBJ_WORKFLOW_Executable(@obj_workflow_id): the object's workflow may run again.
UPDATE OBJ_WORKFLOW SET Executable = 1 WHERE obj_workflow_id = @obj_workflow_id;
