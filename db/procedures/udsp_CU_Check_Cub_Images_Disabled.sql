-- udsp_CU_Check_Cub_Images_Disabled(@folder, @fileName): 013 CheckExistingFile, how many disabled images of that name
-- the folder (a template path without its outer slashes) holds.
SELECT COUNT(*) FROM _CUB_IMAGES
WHERE TRIM(templatepath, '/') = TRIM(@folder, '/') AND filename = @fileName AND disabled = 1;
