-- udsp__Cub_Files_Log (021 CULog.__FileDeliverToDB): one row per delivered file, with its status
-- (009 GetFile.aspx: 1 delivered, 0 not found, -1 no access).
INSERT INTO _CUB_Files_Log (fk_obj_id, fk_file_id, fk_contact_id, FileSecure, [File], DirectoryServer,
    Directory, FileName, FileType, Status, date_Created)
VALUES (@_aObjectId, @_aFileId, @_aContactId, @_aFileSecure, @_aFile, @_aDirectoryServer,
    @_aDirectory, @_aFileName, @_aFileType, @_aStatus, datetime('now', 'localtime'));
