-- udsp_CU_Update_CUB_FILES(@cub_file_id, @path, @templatepath, @Hide, @filename, @referFilename, @disabled, @inused, @filesize, @last_user, @modified, @FileType, @contactIdLastModified, @contactIdCheckedout, @dateCheckedout):
-- 005 CubFile.Update: writes the row back (check-out state included).
UPDATE _CUB_FILES SET path = @path, templatepath = @templatepath, Hide = COALESCE(@Hide, 0), filename = @filename,
    referFilename = @referFilename, disabled = COALESCE(@disabled, 0), inused = COALESCE(@inused, 0),
    filesize = COALESCE(@filesize, 0), last_user = @last_user, modified = @modified, FileType = @FileType,
    fk_contact_id_lastmodified = COALESCE(@contactIdLastModified, 0),
    fk_contact_id_checkedout = COALESCE(@contactIdCheckedout, 0), date_checkedout = @dateCheckedout
WHERE _CUB_FILES_Id = @cub_file_id;
