-- ChangeFilename(@id, @path, @filename OUTPUT): 005 DBFile.ChangeFilename, renames the database store's file @id and
-- answers its new name.
UPDATE documentstore SET filename = @filename WHERE id = @id;
SELECT @filename AS [@filename];
