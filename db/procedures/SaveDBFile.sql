-- SaveDBFile(@id, @counter, @path, @filename, @filetype, @deleted, @size, @fileobj, @contenttype): 005 DBFile.Save,
-- the file's content into the database store: a new row, or the row @id, or the row of that path and name.
IF EXISTS (SELECT 1 FROM documentstore WHERE id = @id OR ([path] = @path AND filename = @filename))
BEGIN
    UPDATE documentstore SET accesscounter = COALESCE(@counter, 0), [path] = @path, filename = @filename,
        filetype = @filetype, deleted = COALESCE(@deleted, 0), size = @size, fileobj = @fileobj,
        contenttype = @contenttype, creationdate = datetime('now', 'localtime')
    WHERE id = @id OR ([path] = @path AND filename = @filename);
END
ELSE
BEGIN
    INSERT INTO documentstore (accesscounter, [path], filename, filetype, deleted, size, fileobj, contenttype)
    VALUES (COALESCE(@counter, 0), @path, @filename, @filetype, COALESCE(@deleted, 0), @size, @fileobj, @contenttype);
END
