-- udsp_CU_Insert_CUB_FILES(@path, @templatepath, @Hide, @filename, @referFilename, @disabled, @inused, @filesize, @last_user, @created, @modified, @FileType, @fk_DocumentStore_id, @contactIdLastModified, @contactIdCheckedout, @dateCheckedout):
-- 005 CubFile.Insert; returns the new id.
INSERT INTO _CUB_FILES (path, templatepath, Hide, filename, referFilename, disabled, inused, filesize, last_user,
    created, modified, FileType, fk_DocumentStore_id, fk_contact_id_lastmodified, fk_contact_id_checkedout, date_checkedout)
VALUES (@path, @templatepath, COALESCE(@Hide, 0), @filename, @referFilename, COALESCE(@disabled, 0), COALESCE(@inused, 0),
    COALESCE(@filesize, 0), @last_user, @created, @modified, @FileType, COALESCE(@fk_DocumentStore_id, 0),
    COALESCE(@contactIdLastModified, 0), COALESCE(@contactIdCheckedout, 0), @dateCheckedout);
SELECT last_insert_rowid();
