Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 005: the files that Publish logs (_CUB_log_PublishedPages) of a renamed, replaced or deleted page, file or image,
''' taken off an FTP web (Debian's pyftpdlib, started here) by Publish's clean-up, by a delete in properties.aspx or by
''' task PageDelete; the tasks run through Scheduler.aspx?hourly=1, the edits over HTTP with the administrator's login.
''' </summary>
Public Class Part_005_PublishedFiles_Tests

    Private Shared ReadOnly Run As String = Environment.GetEnvironmentVariable("CU_RUN")

    Private Shared Function NewObj(name As String, classId As Integer, parentId As Integer, Optional status As Integer = 1) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, 1, @s)",
               New SqlParameter("@p", parentId), New SqlParameter("@o", id), New SqlParameter("@s", status))
        Return id
    End Function

    ''' <summary>A page under the web, shown by the template start.aspx and published as fileName.</summary>
    Private Shared Function WebPage(web As Integer, fileName As String) As Integer
        Dim id = T.NewPage(web)
        T.SetProp(id, "Template", "/templates/start.aspx")
        T.SetProp(id, "Filename", fileName)
        Return id
    End Function

    ''' <summary>A file object showing the file of the back end's folder "files" (Path /files/).</summary>
    Private Shared Function FileObj(classId As Integer, parentId As Integer, fileName As String) As Integer
        Dim id = NewObj("file", classId, parentId)
        T.SetProp(id, "Filename", fileName)
        T.SetProp(id, "Path", "/files/")
        T.SetProp(id, "TemplatePath", "/ContentUpdate/files/")
        Return id
    End Function

    ''' <summary>What Publish logs of an object's file put on the web (FilePath "" for a page, /files/ for a file).</summary>
    Private Shared Sub Logged(classId As Integer, objId As Integer, web As Integer, fileName As String, Optional toDelete As Integer = 0)
        Dim path = If(classId = 3, "", "/files/")
        Scalar("INSERT INTO _CUB_log_PublishedPages (ClassId, fk_Object_Id, fk_Object_Id_Web, FileName, FilePath, TemplatePath, TargetPath, ToDelete) " &
               "VALUES (@c, @o, @w, @n, @p, @t, @p, @d)", New SqlParameter("@c", classId), New SqlParameter("@o", objId), New SqlParameter("@w", web),
               New SqlParameter("@n", fileName), New SqlParameter("@p", path), New SqlParameter("@t", If(classId = 3, "", "/ContentUpdate/files/")), New SqlParameter("@d", toDelete))
    End Sub

    ''' <summary>A web under the root that publishes by FTP to a server started here over the new folder root.</summary>
    Private Shared Function FtpWeb(ByRef root As String, ByRef ftp As Process) As Integer
        root = IO.Path.Combine(Run, "data", "ftp005" & Now.Ticks)
        IO.Directory.CreateDirectory(IO.Path.Combine(root, "files"))
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -w -u cu -P cu -p " & port & " -d " & root) With {.UseShellExecute = False})
        Threading.Thread.Sleep(2000)
        Dim web = NewObj("ftpweb", 1, 1)
        Dim props = {"TransferProtocol", "FTP", "FTPServer", "127.0.0.1:" & port, "FTPUser", "cu", "FTPPassword", "cu", "Path", "/",
                     "TemplatePath", "/templates/", "TemplateServer", Site.BaseUrl}
        For i = 0 To props.Length - 1 Step 2
            T.SetProp(web, props(i), props(i + 1))
        Next
        Return web
    End Function

    ''' <summary>Stops the FTP server; the web leaves the root again, so the back end's tree shows the seeded web.</summary>
    Private Shared Sub Done(web As Integer, ftp As Process)
        ftp.Kill()
        Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
    End Sub

    Private Shared Function Files(folder As String) As String
        Return String.Join(" ", IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f))
    End Function

    Private Shared Function PropertiesUrl(objId As Integer, parentId As Integer) As String
        Return "properties.aspx?parent_id=" & parentId & "&obj_id=" & objId & "&Lang=0"
    End Function

    ''' <summary>Gives the object another file name through its properties.aspx.</summary>
    Private Shared Sub Rename(objId As Integer, parentId As Integer, fileName As String)
        Dim client = Admin()
        Dim page = Html(Send(client, PropertiesUrl(objId, parentId)))
        Dim box = Regex.Match(page, "for=""Filename"">[^<]*</label>\s*<input type=""text""[^>]*name=""([^""]+)""")
        Assert.True(box.Success)
        Html(Send(client, PropertiesUrl(objId, parentId), Form(page, box.Groups(1).Value, fileName, "SaveButton", "x")))
    End Sub

    ''' <summary>Deletes the object through properties.aspx ("Objekt löschen", then the confirmation).</summary>
    Private Shared Sub Delete(objId As Integer, parentId As Integer)
        Dim client = Admin()
        Dim ask = Html(Send(client, PropertiesUrl(objId, parentId), Form(Html(Send(client, PropertiesUrl(objId, parentId))), "RemoveObjectButton", "x")))
        Send(client, PropertiesUrl(objId, parentId), Form(ask, "DeleteOkButton", "x"))
    End Sub

    ''' <summary>A CU setting inserted through CUSettings.aspx, which renews the back end's cached settings.</summary>
    Private Shared Sub InsertSetting(key As String, value As String)
        Dim client = Admin()
        Dim settings = Html(Send(client, "CUSettings.aspx", Form(Html(Send(client, "CUSettings.aspx")), "btnInsertEntry", "x")))
        Send(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", key,
                                             "txtInsValue", value, "btnSave", "x"))
    End Sub

    ''' <summary>
    ''' A published page renamed on properties.aspx has its old log row marked for deletion, and the next Publish's
    ''' clean-up takes the old file off the FTP web; the new file and an unchanged page's file stay.
    ''' </summary>
    <Fact>
    Public Sub Publish_takes_a_renamed_pages_old_file_off_the_web()
        Dim root As String = Nothing, ftp As Process = Nothing
        Dim web = FtpWeb(root, ftp)
        Try
            Dim renamed = WebPage(web, "old.html")
            T.RunTask(renamed, 22, viaScheduler:=True)
            T.RunTask(WebPage(web, "kept.html"), 22, viaScheduler:=True)
            Assert.Equal("kept.html old.html", Files(root))

            Rename(renamed, web, "new.html")
            T.RunTask(renamed, 22, viaScheduler:=True)

            Assert.Equal("kept.html new.html", Files(root))
        Finally
            Done(web, ftp)
        End Try
    End Sub

    ''' <summary>
    ''' With CU setting DeleteAbsolutelyFilesWhenDeleteObject on, deleting a published page or file object on
    ''' properties.aspx takes its file off the FTP web at once; a file that an image object still shows stays.
    ''' </summary>
    <Fact>
    Public Sub Deleting_takes_the_objects_file_off_the_web_with_DeleteAbsolutelyFilesWhenDeleteObject()
        Dim root As String = Nothing, ftp As Process = Nothing
        Dim web = FtpWeb(root, ftp)
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim setting = "DELETE FROM CU_SETTINGS WHERE cu_key = 'DeleteAbsolutelyFilesWhenDeleteObject'"
        Scalar(setting)
        InsertSetting("DeleteAbsolutelyFilesWhenDeleteObject", "1")
        Try
            Dim page = WebPage(web, "page.html"), folder = T.NewPage(web)
            Dim file = FileObj(9, folder, "free" & tag & ".pdf"), shown = FileObj(9, folder, "shown" & tag & ".pdf")
            FileObj(6, folder, "shown" & tag & ".pdf")
            IO.File.WriteAllText(IO.Path.Combine(root, "page.html"), "page")
            Logged(3, page, web, "page.html")
            For Each f In {file, shown}
                Dim name = CStr(T.Prop(f, "Filename"))
                IO.File.WriteAllText(IO.Path.Combine(root, "files", name), name)
                Logged(9, f, web, name)
            Next

            For Each o In {page, file, shown}
                Delete(o, If(o = page, web, folder))
            Next

            Assert.Equal("", Files(root))
            Assert.Equal("shown" & tag & ".pdf", Files(IO.Path.Combine(root, "files")))
            Assert.Equal("1 3", Scalar("SELECT Deleted || ' ' || Status FROM _CUB_log_PublishedPages WHERE fk_Object_Id = @p", New SqlParameter("@p", page)))
        Finally
            Scalar(setting)
            InsertSetting("PublishedFilesTest" & tag, "1")
            Done(web, ftp)
        End Try
    End Sub

    ''' <summary>
    ''' Another file chosen for a published file object on properties.aspx marks its old file for deletion, unless
    ''' another file object still shows that file.
    ''' </summary>
    <Fact>
    Public Sub A_replaced_file_is_marked_for_deletion_unless_another_object_shows_it()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim page = T.NewPage()
        Dim shared1 = FileObj(9, page, "shared" & tag & ".pdf"), own = FileObj(9, page, "own" & tag & ".pdf")
        FileObj(9, page, "shared" & tag & ".pdf")
        Logged(9, shared1, 2, "shared" & tag & ".pdf")
        Logged(9, own, 2, "own" & tag & ".pdf")

        Rename(shared1, page, "a" & tag & ".pdf")
        Rename(own, page, "b" & tag & ".pdf")

        Assert.Equal("0 1", Scalar("SELECT group_concat(ToDelete, ' ') FROM (SELECT ToDelete FROM _CUB_log_PublishedPages WHERE fk_Object_Id IN (@s, @o) ORDER BY fk_Object_Id)",
                                   New SqlParameter("@s", shared1), New SqlParameter("@o", own)))
    End Sub

    ''' <summary>
    ''' Publish deletes the list entry of the page whose shadow-copy relation (mode 8) is deleted (status 9); an entry
    ''' whose shadow-copy relation is live stays.
    ''' </summary>
    <Fact>
    Public Sub Publish_deletes_the_entry_whose_shadow_relation_is_deleted()
        Dim page = WebPage(2, "shadow" & Now.Ticks & ".html")
        Dim list = NewObj("list", 7, page), central = NewObj("central", 7, T.NewPage())
        Dim gone = NewObj("entry", 4, list), kept = NewObj("entry", 4, list)
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, mode, status) VALUES (@g, @c1, 3, 8, 9), (@k, @c2, 3, 8, 3)",
               New SqlParameter("@g", gone), New SqlParameter("@c1", NewObj("copy", 4, central)),
               New SqlParameter("@k", kept), New SqlParameter("@c2", NewObj("copy", 4, central)))

        T.RunTask(page, 22, viaScheduler:=True)

        Assert.Equal(CStr(kept), Scalar("SELECT group_concat(obj_id) FROM OBJ WHERE obj_id IN (@g, @k)", New SqlParameter("@g", gone), New SqlParameter("@k", kept)))
    End Sub

    ''' <summary>
    ''' PageDelete takes a deleted image's file off the FTP web where no file object of the file store uses it
    ''' (udsp_CU_Check_File_Status answers NULL), and leaves it where one does.
    ''' </summary>
    <Fact>
    Public Sub PageDelete_takes_an_images_file_off_the_web_unless_the_file_store_uses_it()
        Dim root As String = Nothing, ftp As Process = Nothing
        Dim web = FtpWeb(root, ftp)
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            Dim folder = T.NewPage(web)
            For Each name In {"free" & tag & ".png", "used" & tag & ".png"}
                IO.File.WriteAllText(IO.Path.Combine(root, "files", name), name)
                Logged(6, FileObj(6, folder, name), web, name, toDelete:=1)
            Next
            Dim stored = NewId("INSERT INTO _CUB_FILES (path, templatepath, filename) VALUES ('/files/', '/ContentUpdate/files/', @n)", New SqlParameter("@n", "used" & tag & ".png"))
            Scalar("INSERT INTO _CUB_FILES_Object (fk_CUB_FILES_Id, fk_obj_id) VALUES (@f, @o)", New SqlParameter("@f", stored), New SqlParameter("@o", FileObj(9, folder, "used" & tag & ".png")))

            T.RunTask(NewObj("wf", 3, web), 25, viaScheduler:=True)

            Assert.Equal("used" & tag & ".png", Files(IO.Path.Combine(root, "files")))
        Finally
            Done(web, ftp)
        End Try
    End Sub

    ''' <summary>
    ''' PageDelete takes a deleted page's file off a web published by SMB (its Path a folder of this machine) and
    ''' marks its log row deleted (3).
    ''' </summary>
    <Fact>
    Public Sub PageDelete_takes_a_pages_file_off_an_SMB_web()
        Dim root = IO.Path.Combine(Run, "data", "smb005" & Now.Ticks) & "/"
        Dim name = "gone" & Now.Ticks & ".html"
        IO.Directory.CreateDirectory(root)
        IO.File.WriteAllText(root & name, "gone")
        Dim web = NewObj("smbweb", 1, 1)
        Try
            T.SetProp(web, "TransferProtocol", "SMB")
            T.SetProp(web, "Path", root)
            Dim gone = NewObj("gone", 3, web, 9)
            Logged(3, gone, web, name, toDelete:=1)

            T.RunTask(NewObj("wf", 3, web), 25, viaScheduler:=True)

            Assert.False(IO.File.Exists(root & name))
            Assert.Equal("1 3", Scalar("SELECT Deleted || ' ' || Status FROM _CUB_log_PublishedPages WHERE fk_Object_Id = @g", New SqlParameter("@g", gone)))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub

End Class
