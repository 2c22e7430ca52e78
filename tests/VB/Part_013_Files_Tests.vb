Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the file and image dialogs of the CU back end (/ContentUpdate/tool/fileupload.aspx and ImageDialog.aspx) over
''' HTTP with the cookie of a real login (admin / admin of the seed): a file uploaded into a file object, a refused
''' file type, an image uploaded into an image object and chosen for another one; the files land under the template
''' path of the object, here a folder of the CU application (the host maps no path of another application), and the
''' database is the started stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_Files_Tests

    Private Shared Function Post(client As HttpClient, page As String, fields As Dictionary(Of String, String)) As String
        Return Html(client.PostAsync(Tool & page, New FormUrlEncodedContent(fields)).Result)
    End Function

    ''' <summary>The multipart postback of the page's form with a file in the file input fileField.</summary>
    Private Shared Function Upload(client As HttpClient, page As String, fields As Dictionary(Of String, String), fileField As String, fileName As String, content As Byte()) As String
        Dim body As New MultipartFormDataContent
        For Each f In fields
            body.Add(New StringContent(f.Value), f.Key)
        Next
        body.Add(New ByteArrayContent(content), fileField, fileName)
        Return Html(client.PostAsync(Tool & page, body).Result)
    End Function

    ''' <summary>A new object of the class on the start page (3) whose template path is a new folder of the CU
    ''' application; returns (object id, template path, folder).</summary>
    Private Shared Function NewObject(classId As Integer) As Tuple(Of Integer, String, String)
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", "f013" & tag), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @o, 1, 1, 1)", New SqlParameter("@o", id))
        Dim templatePath = "/ContentUpdate/files013_" & tag & "/"
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, @v FROM OBJ_PROP_FIELD WHERE propertyname = 'TemplatePath'",
               New SqlParameter("@o", id), New SqlParameter("@v", templatePath))
        ' the public site's folder (CU setting webpath) lies beside the CU application's
        Dim webpath = CStr(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")).TrimEnd("/"c)
        Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(webpath), "ContentUpdate", "files013_" & tag)
        IO.Directory.CreateDirectory(folder)
        Return Tuple.Create(id, templatePath, folder)
    End Function

    Private Shared Function Prop(objId As Integer, name As String) As String
        Return CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id WHERE v.obj_id = @o AND f.propertyname = @n",
                           New SqlParameter("@o", objId), New SqlParameter("@n", name)))
    End Function

    <Fact>
    Public Sub FileUpload_stores_a_file_for_the_file_object_CheckExistingFile_finds_it_and_an_executable_is_refused()
        Dim client = Admin()
        Dim file = NewObject(9)
        Dim url = "fileupload.aspx?image_id=" & file.Item1
        Dim content = New Byte(4999) {}
        Call New Random(13).NextBytes(content)

        Dim page = Upload(client, url, Form(Html(client.GetAsync(Tool & url).Result), "UploadButton", "Upload"), "filefield", "report.pdf", content)
        Assert.Equal(content, IO.File.ReadAllBytes(IO.Path.Combine(file.Item3, "report.pdf")))
        Assert.Equal("report.pdf", Prop(file.Item1, "Filename"))
        Assert.Equal("pdf", Prop(file.Item1, "Filetype"))
        Dim cubFile = CInt(Scalar("SELECT _CUB_FILES_Id FROM _CUB_FILES WHERE templatepath = @t AND filename = 'report.pdf' AND inused = 1", New SqlParameter("@t", file.Item2)))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id = @c AND fk_obj_id = @o", New SqlParameter("@c", cubFile), New SqlParameter("@o", file.Item1))))
        Assert.Contains("report.pdf", Regex.Match(page, "<span id=""message"">[^<]*").Value)

        ' the dialog's check before an upload: the name is taken, another is free
        Assert.StartsWith("-+-true-+-", Html(client.GetAsync(Tool & "CheckExistingFile.aspx?image_id=" & file.Item1 & "&filename=report.pdf").Result))
        Assert.StartsWith("-+-false-+-", Html(client.GetAsync(Tool & "CheckExistingFile.aspx?image_id=" & file.Item1 & "&filename=other.pdf").Result))

        ' a program is not stored and the file object keeps its file
        page = Upload(client, url, Form(page, "UploadButton", "Upload"), "filefield", "setup.exe", New Byte(99) {})
        Assert.False(IO.File.Exists(IO.Path.Combine(file.Item3, "setup.exe")))
        Assert.Contains(".exe", Regex.Match(page, "<span id=""message"">[^<]*").Value)
        Assert.Equal("report.pdf", Prop(file.Item1, "Filename"))
        Assert.Null(Scalar("SELECT _CUB_FILES_Id FROM _CUB_FILES WHERE templatepath = @t AND filename = 'setup.exe'", New SqlParameter("@t", file.Item2)))

        ' the delete button takes the file out of the object: its link is hidden and the file counts no use
        Post(client, url, Form(page, "__EVENTTARGET", "DeleteButton"))
        Assert.True(CBool(Scalar("SELECT Hide FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id = @c AND fk_obj_id = @o", New SqlParameter("@c", cubFile), New SqlParameter("@o", file.Item1))))
        Assert.Equal(0, CInt(Scalar("SELECT usage_count FROM _CUB_FILES WHERE _CUB_FILES_Id = @c", New SqlParameter("@c", cubFile))))
    End Sub

    ''' <summary>A file replaced in its object is no longer in use: the Choose tab takes it back, and the Delete tab offers
    ''' the file the object left, not its current one, and deletes it.</summary>
    <Fact>
    Public Sub A_replaced_file_is_chosen_again_and_the_file_left_is_deleted()
        Dim client = Admin()
        Dim file = NewObject(9)
        Dim url = "fileupload.aspx?image_id=" & file.Item1
        For Each name In {"first.pdf", "second.pdf"}
            Upload(client, url, Form(Html(client.GetAsync(Tool & url).Result), "UploadButton", "Upload"), "filefield", name, Text.Encoding.UTF8.GetBytes("%PDF " & name))
        Next
        Dim inused = Function(name As String) CBool(Scalar("SELECT inused FROM _CUB_FILES WHERE templatepath = @t AND filename = @n", New SqlParameter("@t", file.Item2), New SqlParameter("@n", name)))
        Assert.False(inused("first.pdf"))

        Dim page = Html(client.GetAsync(Tool & url).Result)
        Dim choose = Regex.Match(page, "__doPostBack\(&#39;(repCTList\$ctl\d+\$SelectButton)&#39;,&#39;click&#39;\)"">first\.pdf ").Groups(1).Value
        Post(client, url, Form(page, choose & ".x", "5", choose & ".y", "5"))
        Assert.Equal("first.pdf", Prop(file.Item1, "Filename"))
        Assert.False(inused("second.pdf"))

        page = Post(client, url, Form(Html(client.GetAsync(Tool & url).Result), "__EVENTTARGET", "DeleteTabLink"))
        Dim offered = Regex.Matches(page, "([\w.]+\.pdf) [^<]*<a id=""repDelList_ctl\d+_lnkDownLoad").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"second.pdf"}, offered)
        page = Post(client, url, Form(page, "__EVENTTARGET", Regex.Match(page, "__doPostBack\(&#39;(repDelList\$ctl\d+\$lnkDeleteFile)&#39;").Groups(1).Value))
        Post(client, url, Form(page, "DeleteOKButton", "x"))
        Assert.False(IO.File.Exists(IO.Path.Combine(file.Item3, "second.pdf")))
        Assert.True(IO.File.Exists(IO.Path.Combine(file.Item3, "first.pdf")))
        Assert.True(CBool(Scalar("SELECT Hide FROM _CUB_FILES WHERE templatepath = @t AND filename = 'second.pdf'", New SqlParameter("@t", file.Item2))))
    End Sub

    <Fact>
    Public Sub ImageDialog_uploads_an_image_and_another_image_object_chooses_it_from_the_list()
        Dim client = Admin()
        ' the dialog is on where the CU setting ImageDialog is 1; the settings page turns it on
        If Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'ImageDialog'") Is Nothing Then
            Dim settings = Post(client, "CUSettings.aspx", Form(Html(client.GetAsync(Tool & "CUSettings.aspx").Result), "btnInsertEntry", "x"))
            Post(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", "ImageDialog", "txtInsValue", "1", "btnSave", "x"))
        End If
        ' the image class's file properties (until db/seed.sql has them)
        Scalar("INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) " &
               "SELECT 6, obj_prop_field_id, 1, 1 FROM OBJ_PROP_FIELD WHERE propertyname IN ('Path', 'TemplatePath', 'Size', 'Filetype', 'Legend')")
        Dim first = NewObject(6)
        Dim png As Byte()
        Using bitmap As New Drawing.Bitmap(40, 30), stream As New IO.MemoryStream
            bitmap.Save(stream, Drawing.Imaging.ImageFormat.Png)
            png = stream.ToArray()
        End Using

        Dim url = "ImageDialog.aspx?image_id=" & first.Item1 & "&lang=0&webid=2"
        Upload(client, url, Form(Html(client.GetAsync(Tool & url).Result), "EventBox", "upload", "HiddenUploadButton", "x"), "FileUpload", "photo.png", png)
        Assert.Equal(png, IO.File.ReadAllBytes(IO.Path.Combine(first.Item3, "photo.png")))
        Assert.Equal("photo.png", Prop(first.Item1, "Filename"))
        Assert.True(CBool(Scalar("SELECT inused FROM _CUB_IMAGES WHERE templatepath = @t AND filename = 'photo.png'", New SqlParameter("@t", first.Item2))))
        ' a file that is no image type is refused: no image record, the object keeps its image
        Upload(client, url, Form(Html(client.GetAsync(Tool & url).Result), "EventBox", "upload", "HiddenUploadButton", "x"), "FileUpload", "setup.exe", png)
        Assert.Null(Scalar("SELECT filename FROM _CUB_IMAGES WHERE templatepath = @t AND filename LIKE 'setup%'", New SqlParameter("@t", first.Item2)))
        Assert.Equal("photo.png", Prop(first.Item1, "Filename"))

        ' a second image object in the same folder: the list shows the image, its preview is chosen
        Dim second = NewObject(6)
        Scalar("UPDATE OBJ_PROP_VALUE SET [value] = @t WHERE obj_id = @o", New SqlParameter("@t", first.Item2), New SqlParameter("@o", second.Item1))
        url = "ImageDialog.aspx?image_id=" & second.Item1 & "&lang=0&webid=2"
        Dim page = Post(client, url, Form(Html(client.GetAsync(Tool & url).Result), "ShowImages", "x"))
        Dim button = Regex.Match(page, "name=""([^""]*ImgButton)""").Groups(1).Value
        page = Post(client, url, Form(page, button & ".x", "5", button & ".y", "5"))
        Dim popup = page.IndexOf("id=""PreviewPopUp""")
        Assert.True(popup > 0)
        Assert.Contains("photo.png", page.Substring(popup))
        Assert.Null(Prop(second.Item1, "Filename"))
        ' its close link hides it again
        Assert.DoesNotContain("id=""PreviewPopUp""", Post(client, url, Form(page, "__EVENTTARGET", "ClosePreviewLink")))
        Post(client, url, Form(page, "__EVENTTARGET", "PreviewChooseButton"))
        Assert.Equal("photo.png", Prop(second.Item1, "Filename"))
        ' the image keeps the sizes of its copies, which the second object (no sizes of its own) adds none to
        Assert.Equal("90x70,400x250", Scalar("SELECT sizeHistory FROM _CUB_IMAGES WHERE templatepath = @t AND filename = 'photo.png'", New SqlParameter("@t", first.Item2)))
    End Sub
End Class
