Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' 013 with the administrator's login: DirectoryBrowser's folder list, a document in the database store (FileStore 1)
''' shown in ImageDetail and downloaded through fileupload's link, SurveyAdmins on a survey with two pages, the XML
''' library's names of the exports, and product_categories' update of the web product overview's positions; the
''' database is the started stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_FoldersStoreAndAdmin_Tests

    Private Shared ReadOnly Run As String = If(Environment.GetEnvironmentVariable("CU_RUN"), "run")

    Private Shared Function P(name As String, value As Object) As SqlParameter
        Return New SqlParameter(name, value)
    End Function

    ''' <summary>An object of the class under the parent, in German (OBJ_LANGUAGE 0), with these properties in language 0.</summary>
    Private Shared Function NewObj(parentId As Integer, classId As Integer, ParamArray props() As String) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('o026', @c, 'o026')", P("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 1, 1)", P("@p", parentId), P("@o", id))
        Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0)", P("@o", id))
        For i = 0 To props.Length - 2 Step 2
            Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, @v FROM OBJ_PROP_FIELD WHERE propertyname = @n",
                   P("@o", id), P("@n", props(i)), P("@v", props(i + 1)))
        Next
        Return id
    End Function

    Private Shared Function Prop(objId As Integer, name As String) As String
        Return CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                           "WHERE v.obj_id = @o AND f.propertyname = @n AND v.language_id = 0 ORDER BY v.obj_prop_value_id DESC LIMIT 1", P("@o", objId), P("@n", name)))
    End Function

    Private Shared Function B64(text As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(text))
    End Function

    ''' <summary>A folder lists its sub-folders and files (the IIS virtual folders, which Mono lacks, fail on their own);
    ''' a folder that is not there lists the drives.</summary>
    <Fact>
    Public Sub DirectoryBrowser_lists_a_folder_and_the_drives_for_an_unknown_one()
        Dim client = Admin()
        Dim folder = IO.Path.GetFullPath(IO.Path.Combine(Run, "sites", "ContentUpdate", "tool"))
        Dim page = Html(Send(client, "DirectoryBrowser.aspx?field=f&folder=" & WebUtility.UrlEncode(B64(folder))))
        Assert.Contains("folder=" & B64(IO.Path.Combine(folder, "controls")) & "&", page)
        Assert.Contains("&nbsp;DirectoryBrowser.aspx</span>", page)
        page = Html(Send(client, "DirectoryBrowser.aspx?field=f&folder=" & WebUtility.UrlEncode(B64(folder & "/none026"))))
        Assert.Contains("folder=" & B64("/") & "&", page)
        Assert.DoesNotContain("DirectoryBrowser.aspx</span>", page)
    End Sub

    ''' <summary>A document uploaded into a file object kept in the database store: ImageDetail shows its name and size,
    ''' fileupload's link sends its bytes, an unknown store id is not found, nor a file the store does not hold.</summary>
    <Fact>
    Public Sub A_document_in_the_database_store_is_shown_in_ImageDetail_and_downloaded()
        Dim client = Admin()
        Dim folder = "/ContentUpdate/files026_" & Guid.NewGuid().ToString("N").Substring(0, 8) & "/"
        Dim fileId = NewObj(3, 9, "TemplatePath", folder, "FileStore", "1")
        Dim content = New Byte(4999) {}
        Call New Random(26).NextBytes(content)
        Dim url = "fileupload.aspx?image_id=" & fileId
        Dim body As New MultipartFormDataContent
        For Each f In Form(Html(Send(client, url)), "UploadButton", "Upload")
            body.Add(New StringContent(f.Value), f.Key)
        Next
        body.Add(New ByteArrayContent(content), "filefield", "bericht.pdf")
        Dim page = Html(client.PostAsync(Tool & url, body).Result)

        Dim download = Send(client, Regex.Match(page, "href=""(GetFile\.ashx\?fobj=\d+)"">Herunterladen</a>").Groups(1).Value)
        Assert.Equal(content, download.Content.ReadAsByteArrayAsync().Result)
        Assert.Contains("bericht.pdf", download.Content.Headers.GetValues("Content-Disposition").First())
        Assert.Equal(HttpStatusCode.NotFound, Send(client, "GetFile.ashx?fobj=987654").StatusCode)

        Dim detail = "ImageDetail.aspx?lang=0&isFile=true&refer=&folder=" & WebUtility.UrlEncode(B64(folder)) & "&file="
        page = Html(Send(client, detail & WebUtility.UrlEncode(B64("bericht.pdf"))))
        Assert.Contains("<tr><td>5.00 kb</td></tr>", page)
        Assert.DoesNotContain("Datei nicht gefunden", page)
        Assert.Contains("fehlt.pdf&nbsp; <b style='color:red'>(Datei nicht gefunden)</b>", Html(Send(client, detail & WebUtility.UrlEncode(B64("fehlt.pdf")))))
    End Sub

    ''' <summary>A survey's caption, end URL and pages are shown in German; OK saves the caption and end URL and hides an
    ''' unticked page, which then leaves the order; an unknown survey shows no pages.</summary>
    <Fact>
    Public Sub SurveyAdmins_shows_a_surveys_pages_and_saves_its_caption()
        Dim client = Admin()
        Dim survey = NewObj(2, 43, "Caption", "Umfrage026", "EndURL", "http://127.0.0.1/danke")
        NewObj(survey, 3, "Caption", "Frage026A")
        Dim second = NewObj(survey, 3, "Caption", "Frage026B")
        Dim url = "SurveyAdmins.aspx?page_id=" & survey
        Dim page = Html(Send(client, url))
        Assert.Contains("value=""Umfrage026"" name=""CaptionTextBox""", page)
        Assert.Contains("value=""http://127.0.0.1/danke"" name=""EndUrlTextBox""", page)
        Assert.Contains(">Frage026A</label>", page)
        Assert.Contains("SubPageID=" & second & "&", page)

        Dim fields = Form(page, "CaptionTextBox", "Umfrage026neu", "EndUrlTextBox", "http://127.0.0.1/merci", "Button1", "OK")
        fields.Remove("VisibleCheckBoxList$1")
        Html(Send(client, url, fields))
        Assert.Equal("Umfrage026neu", Prop(survey, "Caption"))
        Assert.Equal("http://127.0.0.1/merci", Prop(survey, "EndURL"))
        Assert.Equal("hidden", Prop(second, "visible"))
        page = Html(Send(client, url))
        Assert.DoesNotContain("SubPageID=" & second & "&", page)

        page = Html(Send(client, "SurveyAdmins.aspx?page_id=987654"))
        Assert.Contains("name=""CaptionTextBox"" disabled=""disabled""", page)
        Assert.DoesNotContain("VisibleCheckBoxList_0", page)

        ' a page whose caption holds markup characters is shown under that caption
        NewObj(survey, 3, "Caption", "Preise & <Neu>")
        Assert.Contains(">Preise &amp; &lt;Neu&gt;&nbsp;<", Html(Send(client, url)))
    End Sub

    ''' <summary>XMLLibrary lists an export under the name and description given at export, as text, and a file that is no
    ''' export under its file name.</summary>
    <Fact>
    Public Sub XMLLibrary_lists_an_export_under_its_given_name()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim url = "XMLexporter.aspx?Obj_id=" & NewObj(2, 3, "Caption", "Export026")
        Send(client, url, Form(Html(Send(client, url)), "FilenameTextBox", "x" & tag & ".xml", "NameTextBox", "Mein Export", "DescriptionTextBox", "Startseite <" & tag & ">", "ExportButton", "x"))
        Dim other = IO.Path.Combine(Run, "sites", "ContentUpdate", "XML", "y" & tag & ".xml")
        IO.File.WriteAllText(other, "<kein")
        Try
            Dim library = Html(Send(client, "XMLLibrary.aspx?obj_ID=2"))
            Dim entry = "class='actionbarlink'>{0}</a></b></td><td align=right width=40 valign=top rowspan=4><img [^>]*></td></tr><tr><td class='text'>{1}</td></tr><tr><td  class='text'>File: {2}<"
            Assert.Matches(String.Format(entry, "Mein Export", "Startseite &lt;" & tag & "&gt;", "x" & tag & ".xml"), library)
            Assert.Matches(String.Format(entry, "y" & tag, "", "y" & tag & ".xml"), library)
        Finally
            IO.File.Delete(other)
        End Try
    End Sub

    ''' <summary>Saving a part's product categories keeps the web product overview's positions to the part's products:
    ''' a product that leaves its categories loses its position, one that comes in follows the last; no category
    ''' drops them all.</summary>
    <Fact>
    Public Sub ProductCategories_updates_the_web_product_overview_positions()
        Dim client = Admin()
        Dim part = NewObj(3, 4)
        Dim url = "product_categories.aspx?button=1&lang=0&obj_id=" & part
        Dim positions = Function() CStr(Scalar("SELECT COALESCE(GROUP_CONCAT(ProductId || '#' || Position), '') FROM (SELECT * FROM PROD_Data_WebProductOverview WHERE ObjPartId = @p ORDER BY ProductId)", P("@p", part)))
        ' category 4 holds product 2, category 3 product 1
        Html(Send(client, url, Form(Html(Send(client, url)), "SelectedCategories", "4", "btnSave", "x")))
        client.PostAsync(Tool & "WebProductOverview.ashx", New StringContent("[{""ObjWebId"":2,""ObjPartId"":" & part & ",""ProductId"":2,""Position"":4}]")).Wait()
        Assert.Equal("2#4", positions())

        ' product 1 follows the last position; product 2 keeps its own only while it stands in category 3 too (other tests may put it there)
        Html(Send(client, url, Form(Html(Send(client, url)), "SelectedCategories", "3", "btnSave", "x")))
        Dim twoInThree = CInt(Scalar("SELECT COUNT(*) FROM PROD_base_Product_Category WHERE fk_PROD_base_Category_id = 3 AND fk_PROD_base_Product_id = 2 AND hide = 0")) > 0
        Assert.Equal(If(twoInThree, "1#5,2#4", "1#5"), positions())
        Dim none = Form(Html(Send(client, url)), "btnSave", "x")
        none.Remove("SelectedCategories")
        Html(Send(client, url, none))
        Assert.Equal("", positions())
    End Sub
End Class
