-- udsp_CU_Update_Image_Status(@folder, @filename, @status): 005 Obj.UpdateImageStatus (the image dialog's disable list,
-- properties.aspx's Disabled), disables (1) or enables (0) the image @filename of the folder @folder (the template path
-- or its last folder, or the public path; slashes at either end do not count).
UPDATE _CUB_IMAGES SET disabled = CASE WHEN @status = '1' THEN 1 ELSE 0 END
WHERE filename = @filename AND (TRIM(templatepath, '/') = TRIM(@folder, '/') OR TRIM(templatepath, '/') LIKE '%/' || TRIM(@folder, '/')
  OR TRIM(path, '/') = TRIM(@folder, '/'));
