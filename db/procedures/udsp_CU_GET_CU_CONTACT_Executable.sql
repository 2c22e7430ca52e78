-- udsp_CU_GET_CU_CONTACT_Executable(@contact_id): whether the user may set a stopped workflow executable again.
SELECT COALESCE(setExecutable, 0) FROM CU_CONTACT WHERE contact_id = @contact_id;
