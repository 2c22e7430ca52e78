-- udsp_CU_Insert_CUB_IMAGES(@path, @templatepath, @filename, @referFilename, @description, @sizeHistory, @filesize, @FileType, @disabled, @inused, @Hide, @last_user, @created, @modified):
-- 005 CubImage.Insert; returns the new id.
INSERT INTO _CUB_IMAGES (path, templatepath, filename, referFilename, description, sizeHistory, filesize, FileType,
    disabled, inused, Hide, last_user, created, modified)
VALUES (@path, @templatepath, @filename, @referFilename, @description, @sizeHistory, COALESCE(@filesize, 0), @FileType,
    COALESCE(@disabled, 0), COALESCE(@inused, 0), COALESCE(@Hide, 0), @last_user, COALESCE(@created, CURRENT_TIMESTAMP), COALESCE(@modified, CURRENT_TIMESTAMP));
SELECT last_insert_rowid();
