Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 005: the workflow tasks that delete, hide, switch off, archive by date and shadow-copy objects, each run through the
''' engine as the one step of a page's hourly workflow (Part_005_Tasks_Tests.RunTask), read back in the database.
''' </summary>
Public Class Part_005_ObjectFileNewsletterTasks_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    Private Shared Function Count(sql As String, objId As Integer) As Long
        Return CLng(Scalar(sql, New SqlParameter("@o", objId)))
    End Function

    Private Shared Function NewObj(name As String, classId As Integer, parentId As Integer, Optional type As Integer = 1) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, @t, 1)",
               New SqlParameter("@p", parentId), New SqlParameter("@o", id), New SqlParameter("@t", type))
        Return id
    End Function

    ''' <summary>
    ''' DeleteObject removes the page with its child and their relations for good; an unknown object id in Value1
    ''' deletes nothing. DeleteObjFiles hides the page's files and leaves another object's.
    ''' </summary>
    <Fact>
    Public Sub DeleteObject_removes_the_page_and_DeleteObjFiles_hides_its_files()
        Dim page = T.NewPage()
        Dim field = NewObj("text", 5, page)

        T.RunTask(page, 12)

        Assert.Equal(0L, Count("SELECT COUNT(*) FROM OBJ WHERE obj_id IN (@o, " & field & ")", page))
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE child_obj_id IN (@o, " & field & ")", page))

        Dim kept = T.NewPage()
        T.RunTask(kept, 12, value1:="999999")
        Assert.Equal(1L, Count("SELECT COUNT(*) FROM OBJ WHERE obj_id = @o", kept))

        Dim other = T.NewPage()
        Scalar("INSERT INTO OBJ_Files (fk_Obj_Id, Title) VALUES (@o, 'a.pdf'), (@o, 'b.pdf'), (@x, 'c.pdf')", New SqlParameter("@o", kept), New SqlParameter("@x", other))
        T.RunTask(kept, 13)
        Assert.Equal(2L, Count("SELECT COUNT(*) FROM OBJ_Files WHERE fk_Obj_Id = @o AND Hide = 1", kept))
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM OBJ_Files WHERE fk_Obj_Id = @o AND Hide = 1", other))
    End Sub

    ''' <summary>ObjectStatusSet switches the page off (Status_Obj 0 from Value1); without a status it stays on.</summary>
    <Fact>
    Public Sub ObjectStatusSet_sets_the_status_of_Value1()
        Dim page = T.NewPage()
        T.RunTask(page, 16, value1:="0")
        Assert.Equal(0L, Count("SELECT Status_Obj FROM OBJ WHERE obj_id = @o", page))

        Dim other = T.NewPage()
        T.RunTask(other, 16, value1:="")
        Assert.Equal(1L, Count("SELECT Status_Obj FROM OBJ WHERE obj_id = @o", other))
    End Sub

    ''' <summary>
    ''' ArchiveByDate moves an entry whose date field (named by Value1) is past into the archive list its Archive
    ''' names; an entry whose date lies ahead, or one without that date field, stays.
    ''' </summary>
    <Fact>
    Public Sub ArchiveByDate_archives_the_entries_whose_date_is_past()
        Dim list = NewObj("list", 7, 3)
        Dim archive = NewObj("archive", 7, 3)
        Dim entries = New Integer() {NewObj("past", 4, list), NewObj("ahead", 4, list), NewObj("nodate", 4, list)}
        Dim dates = New String() {"2020-01-01 00:00:00Z", "2099-01-01 00:00:00Z"}
        For i = 0 To 2
            T.SetProp(entries(i), "Archive", CStr(archive))
            If i < 2 Then T.SetProp(NewObj("enddate", 14, entries(i)), "Value", dates(i))
            T.RunTask(entries(i), 10, value1:="enddate")
        Next

        Assert.Equal(archive & ":1", T.Relations(entries(0)))
        Assert.Equal("archive" & archive & "from" & list, T.Prop(entries(0), "Archive"))
        Assert.Equal(list & ":1", T.Relations(entries(1)))
        Assert.Equal(list & ":1", T.Relations(entries(2)))
    End Sub

    ''' <summary>
    ''' ShadowCopy puts on the central list (Value1) a copy of the entry made from the list's master entry, whose field
    ''' takes the value of the original's field that its ShadowCopyReference names. A central list without a master
    ''' entry gets Root (object 0's stand-in) linked as the copy: the objects above the start page stay Root and Web.
    ''' </summary>
    <Fact>
    Public Sub ShadowCopy_copies_the_entry_onto_the_central_list()
        Dim list = NewObj("list", 7, 3)
        Dim central = NewObj("central", 7, 3)
        Field(NewObj("master", 4, central, 2), "title", "", "ShadowCopyReference", "CUEntry.text")
        Dim entry = NewObj("entry", 4, list)
        Field(entry, "text", "Welt")

        T.RunTask(entry, 21, value1:=CStr(central), checked:=True)

        Dim shadow = Count("SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @o AND type = 3 AND mode = 8", entry)
        Assert.Equal(1L, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @o AND type = 1 AND child_obj_id = " & shadow, central))
        Assert.Equal("Welt", Scalar("SELECT l.[value] FROM LONGTEXT l INNER JOIN OBJ_PROP_VALUE v ON v.obj_prop_value_id = l.obj_prop_value_id INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = v.obj_id WHERE r.parent_obj_id = @o AND r.type = 1", New SqlParameter("@o", shadow)))

        Dim other = NewObj("entry", 4, list)
        Try
            T.RunTask(other, 21, value1:=CStr(NewObj("empty", 7, 3)), checked:=True)
            Dim names As New List(Of String)
            For Each o As Obj In New Obj(3).GetParentObjects()
                names.Add(o.ObjName)
            Next
            Assert.Equal("Root Web", String.Join(" ", names))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = @o", New SqlParameter("@o", other))
        End Try
    End Sub

    ''' <summary>
    ''' PageDelete takes the file of a deleted page off its web's FTP server (one of this machine, started here) into
    ''' the back end's archive folder (setting PageDeleteArchivePath), gzipped, and marks its log row deleted (3); the
    ''' file of a page that is still published stays, its row no longer marked for deletion. SynchronizeFile moves a
    ''' hidden file of the file store from the web into its template folder and removes its row; a hidden file that is
    ''' not on the server goes too. A web on a share (SMB) has its hidden file moved out of its folder the same way.
    ''' </summary>
    <Fact>
    Public Sub PageDelete_and_SynchronizeFile_move_files_off_the_web()
        Dim run = Environment.GetEnvironmentVariable("CU_RUN")
        Dim root = IO.Path.Combine(run, "data", "ftp" & Now.Ticks)
        Dim name = "old" & Now.Ticks & ".html"
        IO.Directory.CreateDirectory(root)
        IO.File.WriteAllText(IO.Path.Combine(root, name), "old")
        IO.File.WriteAllText(IO.Path.Combine(root, "keep.html"), "keep")
        IO.Directory.CreateDirectory(IO.Path.Combine(root, "files"))
        IO.File.WriteAllText(IO.Path.Combine(root, "files", name), "hidden")
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim web = NewObj("ftpweb", 1, 1)
        Using ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -w -u cu -P cu -p " & port & " -d " & root) With {.UseShellExecute = False})
            Try
                Threading.Thread.Sleep(2000)
                Dim props = {"TransferProtocol", "FTP", "FTPServer", "127.0.0.1:" & port, "FTPUser", "cu", "FTPPassword", "cu", "Path", "/"}
                For i = 0 To props.Length - 1 Step 2
                    T.SetProp(web, props(i), props(i + 1))
                Next
                Dim gone = NewObj("gone", 3, web)
                Dim live = NewObj("live", 3, web)
                Scalar("UPDATE OBJ_RELATIONS SET status = CASE child_obj_id WHEN @g THEN 9 ELSE 3 END WHERE child_obj_id IN (@g, @l)", New SqlParameter("@g", gone), New SqlParameter("@l", live))
                Scalar("INSERT INTO _CUB_log_PublishedPages (ClassId, fk_Object_Id, fk_Object_Id_Web, fk_Language_Id, FileName, FilePath, ToDelete) VALUES (3, @g, @w, 0, @n, '', 1), (3, @l, @w, 0, 'keep.html', '', 1)",
                       New SqlParameter("@g", gone), New SqlParameter("@l", live), New SqlParameter("@w", web), New SqlParameter("@n", name))

                T.RunTask(NewObj("wf", 3, web), 25, viaScheduler:=True)

                Assert.False(IO.File.Exists(IO.Path.Combine(root, name)))
                Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(run, "sites", "ContentUpdate", "PageDeleteArchive"), name & ".gz", IO.SearchOption.AllDirectories))
                Assert.Equal("1 3", Scalar("SELECT Deleted || ' ' || Status FROM _CUB_log_PublishedPages WHERE fk_Object_Id = @g", New SqlParameter("@g", gone)))
                Assert.True(IO.File.Exists(IO.Path.Combine(root, "keep.html")))
                Assert.Equal("0 0", Scalar("SELECT ToDelete || ' ' || Deleted FROM _CUB_log_PublishedPages WHERE fk_Object_Id = @l", New SqlParameter("@l", live)))

                Scalar("INSERT INTO _CUB_FILES (path, templatepath, filename, Hide) VALUES ('/files/', '/ContentUpdate/SyncArchive/', @n, 1), ('/files/', '/ContentUpdate/SyncArchive/', 'none' || @n, 1)", New SqlParameter("@n", name))
                T.RunTask(NewObj("wf", 3, web), 26, viaScheduler:=True)
                Assert.False(IO.File.Exists(IO.Path.Combine(root, "files", name)))
                Assert.Equal("hidden", IO.File.ReadAllText(IO.Path.Combine(run, "sites", "ContentUpdate", "SyncArchive", name)))
                Assert.Equal(0L, Count("SELECT COUNT(*) FROM _CUB_FILES WHERE Hide = @o", 1))
            Finally
                ftp.Kill()
                Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
            End Try
        End Using

        ' a web that publishes to a share (SMB): its hidden file is taken out of its folder, with no FTP server asked
        Dim share = NewObj("smbweb", 1, 1)
        Try
            Dim folder = IO.Path.Combine(run, "data", "share" & Now.Ticks)
            IO.Directory.CreateDirectory(IO.Path.Combine(folder, "files"))
            IO.File.WriteAllText(IO.Path.Combine(folder, "files", "s" & name), "shared")
            T.SetProp(share, "TransferProtocol", "SMB")
            T.SetProp(share, "Path", folder)
            Scalar("INSERT INTO _CUB_FILES (path, templatepath, filename, Hide) VALUES ('/files/', '/ContentUpdate/SyncArchive/', @n, 1)", New SqlParameter("@n", "s" & name))
            T.RunTask(NewObj("wf", 3, share), 26, viaScheduler:=True)
            Assert.False(IO.File.Exists(IO.Path.Combine(folder, "files", "s" & name)))
            Assert.Equal("shared", IO.File.ReadAllText(IO.Path.Combine(run, "sites", "ContentUpdate", "SyncArchive", "s" & name)))

            ' a share that is not there: the web is skipped and its hidden file stays listed for the next run
            T.SetProp(share, "Path", IO.Path.Combine(run, "data", "noshare" & Now.Ticks))
            Scalar("DELETE FROM OBJ_PROP_VALUE WHERE obj_id = @w AND [value] = @f", New SqlParameter("@w", share), New SqlParameter("@f", folder))
            Scalar("INSERT INTO _CUB_FILES (path, templatepath, filename, Hide) VALUES ('/files/', '/ContentUpdate/SyncArchive/', @n, 1)", New SqlParameter("@n", "m" & name))
            T.RunTask(NewObj("wf", 3, share), 26, viaScheduler:=True)
            Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE Hide = 1 AND filename = @n", New SqlParameter("@n", "m" & name))))
        Finally
            Scalar("DELETE FROM _CUB_FILES WHERE filename = @n", New SqlParameter("@n", "m" & name))
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", share))
        End Try
    End Sub

    ''' <summary>
    ''' RetrieveFileInformation enters the files it finds in the folder "files" of the web's template folder (in the
    ''' site, setting webpath) into the file store; the web's missing folder "img" adds no image.
    ''' </summary>
    <Fact>
    Public Sub RetrieveFileInformation_enters_the_webs_files_into_the_file_store()
        Dim folder = "rfi" & Now.Ticks
        Dim path = IO.Path.Combine(CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")), folder, "files")
        IO.Directory.CreateDirectory(path)
        IO.File.WriteAllText(IO.Path.Combine(path, "a.pdf"), "pdf")
        Dim web = NewObj("rfiweb", 1, 1)
        Try
            T.SetProp(web, "TemplatePath", "/" & folder & "/")
            T.RunTask(NewObj("wf", 3, web), 27, viaScheduler:=True)
            Assert.Equal("a.pdf", Scalar("SELECT group_concat(filename) FROM _CUB_FILES WHERE templatepath = @t", New SqlParameter("@t", "/" & folder & "/files/")))
            Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM _CUB_IMAGES WHERE templatepath LIKE @t", New SqlParameter("@t", "/" & folder & "/%"))))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub

    ''' <summary>
    ''' CreateNewsletter copies the newsletter template (Value1) into the outbox above its folder, captioned Value2 with
    ''' the date for [Datum], with the template's categories and topics; a Value1 that is no newsletter copies nothing.
    ''' </summary>
    <Fact>
    Public Sub CreateNewsletter_copies_the_template_into_the_outbox()
        Dim outbox = NewObj("outbox", 22, 3)
        Dim template = NewObj("template", 23, NewObj("templates", 2, outbox))
        Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id) VALUES (@o, 1)", New SqlParameter("@o", template))

        T.RunTask(T.NewPage(), 35, value1:=CStr(template), value2:="NL [Datum]")
        Dim page = T.NewPage()
        T.RunTask(page, 35, value1:=CStr(page))

        Dim copies = "FROM OBJ o INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = o.obj_id WHERE r.parent_obj_id = @o AND o.obj_class_id = 23"
        Assert.Equal("NL " & Now.ToString("yyyyMMdd"), Scalar("SELECT group_concat(o.caption) " & copies, New SqlParameter("@o", outbox)))
        Assert.Equal(1L, Count("SELECT COUNT(*) FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = (SELECT o.obj_id " & copies & ")", outbox))
    End Sub

    ''' <summary>
    ''' With the outbox's NewsCopyMode "Copy", CreateNewsletter puts the news of the outbox's object set into the
    ''' newsletter's object set of that name and leaves them in the outbox's set too.
    ''' </summary>
    <Fact>
    Public Sub CreateNewsletter_in_copy_mode_keeps_the_news_in_the_outbox()
        Scalar("INSERT OR IGNORE INTO OBJ_PROP_FIELD (obj_prop_field_id, propertyname) VALUES (77, 'NewsCopyMode')")
        Scalar("INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) VALUES (22, 77, 1, 1)")
        Dim outbox = NewObj("outbox", 22, 3)
        T.SetProp(outbox, "NewsCopyMode", "Copy")
        Dim news = NewObj("news", 7, outbox)
        Dim item = NewObj("item", 4, news)
        Dim template = NewObj("template", 23, NewObj("templates", 2, outbox))
        NewObj("news", 7, template)

        T.RunTask(T.NewPage(), 35, value1:=CStr(template), value2:="NL")

        ' the news are in the newsletter's set and still in the outbox's
        Assert.Equal(2L, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE child_obj_id = @o", item))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE child_obj_id = @o AND parent_obj_id = @n", New SqlParameter("@o", item), New SqlParameter("@n", news))))
    End Sub

    ''' <summary>
    ''' ArchiveNewsletterPdf writes a PDF for each recipient (Value2 1) of the newsletter's deliveries into the back
    ''' end's folder Value3, named after Value4; the recipient of a test delivery is left out (Value1 1: real ones only).
    ''' </summary>
    <Fact>
    Public Sub ArchiveNewsletterPdf_writes_a_pdf_per_recipient()
        Dim newsletter = NewObj("nl", 23, 3)
        Dim folder = "nlarchive" & Now.Ticks
        For Each test In {0, 1}
            Dim delivery = NewId("INSERT INTO NL_DELIVERY (newsletterdelivery_id, newsletter_id, fk_obj_id, status, HTMLMail, test) VALUES (0, @n, @n, 3, '', @t)",
                                 New SqlParameter("@n", newsletter), New SqlParameter("@t", test))
            Scalar("INSERT INTO NL_DELIVERY_CONTACT (fk_delivery_id, fk_contact_id, status) VALUES (@d, @c, 1)", New SqlParameter("@d", delivery), New SqlParameter("@c", 1 + test))
        Next

        T.RunTask(newsletter, 38, viaScheduler:=True, values:={"1", "1", folder, "nl_[ContactId].pdf"})

        Dim pdf = Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "ContentUpdate", folder)))
        Assert.Equal("nl_1.pdf", IO.Path.GetFileName(pdf))
        Assert.StartsWith("%PDF", IO.File.ReadAllText(pdf))
    End Sub

    ''' <summary>
    ''' SendNewsletter makes the newsletter's delivery in the language Value2: subject and sender, the mail rendered by
    ''' the web's template server into the archive folder, the contacts of that language subscribed to its topics as
    ''' recipients (Anna and Erich, not Ben); SendTestNewsletter a test delivery; a newsletter without sender none.
    ''' </summary>
    <Fact>
    Public Sub SendNewsletter_makes_the_delivery_to_the_subscribers()
        Dim web = NewObj("nlweb", 1, 1)
        Try
            T.SetProp(web, "TemplateServer", Site.BaseUrl)
            Dim newsletters = {Mail(web, "Neuigkeiten", "news@example.com"), Mail(web, "Neuigkeiten", Nothing)}
            For Each n In newsletters
                Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id) VALUES (@n, 1)", New SqlParameter("@n", n))
            Next

            T.RunTask(newsletters(0), 51, value2:="0", viaScheduler:=True)
            T.RunTask(newsletters(0), 34, value2:="0", viaScheduler:=True)
            T.RunTask(newsletters(1), 51, value2:="0", viaScheduler:=True)

            Dim deliveries = "FROM NL_DELIVERY WHERE newsletter_id = @o"
            Assert.Equal("Neuigkeiten news@example.com 0|(TEST) Neuigkeiten news@example.com 1", Scalar("SELECT group_concat(titel || ' ' || sender || ' ' || test, '|') " & deliveries, New SqlParameter("@o", newsletters(0))))
            Assert.Equal("1 3", Scalar("SELECT group_concat(fk_contact_id, ' ') FROM NL_DELIVERY_CONTACT WHERE fk_contact_id IN (1, 2, 3) AND fk_delivery_id = (SELECT MIN(delivery_id) " & deliveries & ")", New SqlParameter("@o", newsletters(0))))
            Dim delivery = Count("SELECT MIN(delivery_id) " & deliveries, newsletters(0))
            Assert.Contains("<title>Start</title>", IO.File.ReadAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", "mail", "archive", delivery & ".html")))
            Assert.Equal(0L, Count("SELECT COUNT(*) " & deliveries, newsletters(1)))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub

    ''' <summary>A field with its value as the editor stores it (the long text of Value) and, given, a property.</summary>
    Private Shared Function Field(parent As Integer, name As String, value As String, Optional prop As String = Nothing, Optional propValue As String = Nothing) As Integer
        Dim id = NewObj(name, 5, parent)
        T.SetProp(id, "Value", value)
        Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT obj_prop_value_id, [value] FROM OBJ_PROP_VALUE WHERE obj_id = @o AND obj_prop_field_id = 1", New SqlParameter("@o", id))
        If prop IsNot Nothing Then T.SetProp(id, prop, propValue)
        Return id
    End Function

    ''' <summary>
    ''' XmlExport writes the list Value1 as XML (nodes named by XMLOutNode) into the folder of its settings object
    ''' (Value2); XmlImport reads that file into another list (nodes by XMLInNode) as entries made from its master.
    ''' An export whose Value1 is no list id writes nothing.
    ''' </summary>
    <Fact>
    Public Sub XmlExport_and_XmlImport_carry_a_list_over()
        Dim folder = "xml" & Now.Ticks
        IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "ContentUpdate", folder))
        Dim settings = NewObj("xmlsettings", 4, 3)
        Field(settings, "folder", folder)
        Field(settings, "prefix", "exp_")
        Field(settings, "transfertype", "1")
        Dim list = NewObj("list", 7, 3)
        T.SetProp(list, "XMLOutNode", "entries")
        NewObj("master", 4, list, 2)
        For Each title In {"Hallo", "Welt"}
            Dim entry = NewObj("entry", 4, list)
            T.SetProp(entry, "XMLOutNode", "entry")
            Field(entry, "title", title, "XMLOutNode", "title")
        Next
        Dim target = NewObj("target", 7, 3)
        T.SetProp(target, "XMLInNode", "entries")
        Dim master = NewObj("master", 4, target, 2)
        T.SetProp(master, "XMLInNode", "entry")
        Field(master, "title", "", "XMLInNode", "title")

        T.RunTask(T.NewPage(), 44, value1:="list", value2:=CStr(settings), viaScheduler:=True)
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "ContentUpdate", folder)))
        T.RunTask(T.NewPage(), 44, value1:=CStr(list), value2:=CStr(settings), viaScheduler:=True)
        T.RunTask(T.NewPage(), 45, value1:=CStr(target), value2:=CStr(settings), viaScheduler:=True)

        Assert.Equal("Hallo Welt", Scalar("SELECT group_concat(l.[value], ' ') FROM OBJ_RELATIONS r INNER JOIN OBJ_RELATIONS f ON f.parent_obj_id = r.child_obj_id " &
            "INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = f.child_obj_id AND v.obj_prop_field_id = 1 INNER JOIN LONGTEXT l ON l.obj_prop_value_id = v.obj_prop_value_id " &
            "WHERE r.parent_obj_id = @o AND r.type = 1", New SqlParameter("@o", target)))
    End Sub

    ''' <summary>A mail (class 23) in language 0 under the parent, its subject, sender (if given) and template the start page's.</summary>
    Private Shared Function Mail(parent As Integer, subject As String, sender As String) As Integer
        Dim id = NewObj("mail", 23, parent)
        T.SetProp(id, "Subject", subject)
        If sender IsNot Nothing Then T.SetProp(id, "Sender", sender)
        T.SetProp(id, "Template", "/templates/start.aspx")
        Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@n, 0)", New SqlParameter("@n", id))
        Return id
    End Function

    ''' <summary>
    ''' CreateLessonLetters makes a delivery of each lesson (mail) of the course per language, to the course's contacts
    ''' of that language whose last lesson is the one before: lesson 1 to Anna (German) and Ben (English), lesson 2 to
    ''' Erich, who had lesson 1.
    ''' </summary>
    <Fact>
    Public Sub CreateLessonLetters_sends_each_contact_the_next_lesson()
        Dim web = NewObj("nlweb", 1, 1)
        Try
            T.SetProp(web, "TemplateServer", Site.BaseUrl)
            Dim course = NewObj("course", 25, web)
            Dim lessons = {Mail(course, "Lektion 1", "kurs@example.com"), Mail(course, "Lektion 2", "kurs@example.com")}
            Scalar("INSERT INTO NL_COURSE_CONTACT (fk_course_id, fk_contact_id, last_fk_obj_id, status) VALUES (@c, 1, 0, 1), (@c, 2, 0, 1), (@c, 3, @l, 1)",
                   New SqlParameter("@c", course), New SqlParameter("@l", lessons(0)))

            T.RunTask(course, 37, viaScheduler:=True)

            For i = 0 To 1
                Assert.Equal({"1 2", "3"}(i), Scalar("SELECT group_concat(dc.fk_contact_id, ' ') FROM NL_DELIVERY d INNER JOIN NL_DELIVERY_CONTACT dc ON dc.fk_delivery_id = d.delivery_id WHERE d.newsletter_id = @l",
                                                     New SqlParameter("@l", lessons(i))))
            Next
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub

    ''' <summary>
    ''' CleanUpIntranetFiles asks the intranet web service (setting Intranet_WS_Root: the stand-in of stubs/ in the public
    ''' site, whose folder stands for the intranet's documents) for the files under the path Value1 and has it delete those
    ''' that no published page uses; without a path it asks nothing.
    ''' </summary>
    <Fact>
    Public Sub CleanUpIntranetFiles_deletes_the_intranet_files_nothing_uses()
        Dim folder = "intranet" & Now.Ticks
        Dim docs = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", folder, "a")
        IO.Directory.CreateDirectory(docs)
        For Each name In {"used.pdf", "unused.pdf"}
            IO.File.WriteAllText(IO.Path.Combine(docs, name), name)
        Next
        Scalar("INSERT INTO _CUB_log_PublishedPages (ClassId, fk_Object_Id, fk_Object_Id_Web, FileName, FilePath) VALUES (9, 3, 2, 'used.pdf', @p)",
               New SqlParameter("@p", "/" & folder & "/a/"))

        T.RunTask(T.NewPage(), 29, value1:="", viaScheduler:=True)
        Assert.Equal(2, IO.Directory.GetFiles(docs).Length)
        T.RunTask(T.NewPage(), 29, value1:=folder, viaScheduler:=True)
        Assert.Equal("used.pdf", IO.Path.GetFileName(Assert.Single(IO.Directory.GetFiles(docs))))
    End Sub

End Class
