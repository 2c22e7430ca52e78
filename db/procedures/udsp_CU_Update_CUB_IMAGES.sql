-- udsp_CU_Update_CUB_IMAGES(@cub_image_id, @path, @templatepath, @filename, @referFilename, @description, @sizeHistory, @filesize, @FileType, @disabled, @inused, @Hide, @last_user, @modified):
-- 005 CubImage.Update, the whole row.
UPDATE _CUB_IMAGES SET path = @path, templatepath = @templatepath, filename = @filename, referFilename = @referFilename,
    description = @description, sizeHistory = @sizeHistory, filesize = COALESCE(@filesize, 0), FileType = @FileType,
    disabled = COALESCE(@disabled, 0), inused = COALESCE(@inused, 0), Hide = COALESCE(@Hide, 0), last_user = @last_user,
    modified = COALESCE(@modified, CURRENT_TIMESTAMP)
WHERE _CUB_IMAGES_Id = @cub_image_id;
