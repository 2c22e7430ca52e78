Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the back end's users and groups (CUContact, EditCUContact, AdminGroups), newsletter tools (SearchContact,
''' CorrectContact, NewsletterForwarding, mailer), RSS (RSSAdmin, RSS), the XML exchange pages (XMLexporter,
''' XMLLibrary, XMLimporter) and the handlers Sync.ashx and WebProductOverview.ashx, over HTTP with the administrator's
''' login; the database is the started stand-in's (CU_DSN), mails and files under CU_RUN.
''' </summary>
Public Class Part_013_Users_Tests

    Private Shared ReadOnly Run As String = If(Environment.GetEnvironmentVariable("CU_RUN"), "run")

    Private Shared Function P(name As String, value As Object) As SqlParameter
        Return New SqlParameter(name, value)
    End Function

    ''' <summary>A newsletter contact (type 1) with a unique surname.</summary>
    Private Shared Function NewContact(surname As String, email As String) As Integer
        Return NewId("INSERT INTO NL_CONTACT (surname, firstname, email, fk_contactstatus_id, fk_contacttype_id, fk_language_id) VALUES (@s, 'Nina', @e, 3, 1, 0)",
                     P("@s", surname), P("@e", email))
    End Function

    ''' <summary>An object of the class under parent, published (relation status 3).</summary>
    Private Shared Function NewObj(parentId As Integer, classId As Integer, name As String) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", P("@n", name), P("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 3, 1)", P("@p", parentId), P("@o", id))
        Return id
    End Function

    ''' <summary>The postback of the link that the pattern's first group finds.</summary>
    Private Shared Function PostBack(page As String, pattern As String) As Dictionary(Of String, String)
        Return Form(page, "__EVENTTARGET", Regex.Match(page, pattern).Groups(1).Value)
    End Function

    ''' <summary>
    ''' A group is made and renamed in AdminGroups; a newsletter contact becomes a CU user through CUContact's search
    ''' and import; EditCUContact keeps it unsaved with an empty user name, then gives it name, password, the group and a
    ''' right, and the user logs in at the back end; AdminGroups does not delete the group while it has the user, and deletes one
    ''' without users.
    ''' </summary>
    <Fact>
    Public Sub A_contact_becomes_a_CU_user_with_a_group_and_rights_and_logs_in()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim groups = Html(Send(client, "AdminGroups.aspx?ContactID=1"))
        Assert.Contains("AdminGroups.aspx?ContactID=0&amp;tab=1", Html(Send(client, "CUContact.aspx")))
        groups = Html(Send(client, "AdminGroups.aspx?ContactID=1", Form(groups, "NameTextBox", "Gruppe" & tag, "addButton", "x")))
        Dim groupId = CInt(Scalar("SELECT user_id FROM [USER] WHERE username = @n", P("@n", "Gruppe" & tag)))
        groups = Html(Send(client, "AdminGroups.aspx?ContactID=1", PostBack(groups, "__doPostBack\(&#39;(GroupGrid\$ctl\d+\$lnkEdit)&#39;,&#39;&#39;\)"">Edit</a>[^<]*<a[^>]*>X</a></td><td>Gruppe" & tag & "<")))
        Html(Send(client, "AdminGroups.aspx?ContactID=1", Form(groups, "NameTextBox", "Redaktion" & tag, "addButton", "x")))
        Assert.Equal("Redaktion" & tag, Scalar("SELECT username FROM [USER] WHERE user_id = @g", P("@g", groupId)))

        Dim contactId = NewContact("Nutzer" & tag, tag & "@example.com")
        Dim list = Html(Send(client, "CUContact.aspx"))
        list = Html(Send(client, "CUContact.aspx", Form(list, "butNewEntry", "x")))
        list = Html(Send(client, "CUContact.aspx", Form(list, "txbRelationSurName", "Nutzer" & tag, "butRelationSearch", "x")))
        Dim imported = Send(client, "CUContact.aspx", PostBack(list, "__doPostBack\(&#39;(dgdRelation\$ctl02\$lnkImport)&#39;"))
        Dim url = "EditCUContact.aspx?ContactID=" & contactId & "&tab=2"
        Assert.Equal(url, imported.Headers.Location.OriginalString.Split("/"c).Last())
        Assert.Equal(-1L, CLng(Scalar("SELECT status FROM CU_CONTACT WHERE contact_id = @c", P("@c", contactId))))

        Dim edit = Html(Send(client, url))
        Dim groupBox = Regex.Match(edit, "name=""(repGroup\$ctl\d+\$chkGroup)"" [^>]*value=""" & groupId & """").Groups(1).Value
        Dim right = Regex.Match(edit, "name=""(repPermission\$ctl\d+\$chkPermission)"" [^>]*value=""partadmin""").Groups(1).Value
        Dim user = "nina" & tag
        Html(Send(client, url, Form(edit, "txtUsrname", "", "txtPassW", "geheim015", "txtConfirmPassword", "geheim015", "chkActive", "on", groupBox, "on", right, "on", "btnUpdate", "x")))
        Assert.Equal(-1L, CLng(Scalar("SELECT status FROM CU_CONTACT WHERE contact_id = @c", P("@c", contactId))))
        Html(Send(client, url, Form(edit, "txtUsrname", user, "txtPassW", "geheim015", "txtConfirmPassword", "geheim015", "chkActive", "on", groupBox, "on", right, "on", "btnUpdate", "x")))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM CU_CONTACT WHERE contact_id = @c AND username = @u AND status = 1 AND Active = 1 AND partadmin = 1",
                                     P("@c", contactId), P("@u", user))))
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM CU_CONTACT_USER WHERE contact_id = @c AND user_id = @g AND status = 1", P("@c", contactId), P("@g", groupId))))

        Dim login = Site.Client(cookies:=New CookieContainer())
        Dim answer = Send(login, "Login.aspx", Form(Html(Send(login, "Login.aspx")), "Login1$UserName", user, "Login1$Password", "geheim015", "Login1$LoginButton", "Login"))
        Assert.Equal(HttpStatusCode.Redirect, answer.StatusCode)

        Dim delete = Function(page As String, name As String) PostBack(page, "__doPostBack\(&#39;(GroupGrid\$ctl\d+\$lnkDelete)&#39;,&#39;&#39;\)"">X</a></td><td>" & name & "<")
        groups = Html(Send(client, "AdminGroups.aspx?ContactID=1"))
        Assert.Contains("Die Gruppe hat noch Benutzer.", Html(Send(client, "AdminGroups.aspx?ContactID=1", delete(groups, "Redaktion" & tag))))
        Assert.Equal("Redaktion" & tag, Scalar("SELECT username FROM [USER] WHERE user_id = @g", P("@g", groupId)))
        groups = Html(Send(client, "AdminGroups.aspx?ContactID=1", Form(groups, "NameTextBox", "Leer" & tag, "addButton", "x")))
        Assert.Contains("Die Gruppe wurde gel", Html(Send(client, "AdminGroups.aspx?ContactID=1", delete(groups, "Leer" & tag))))
        Assert.Null(Scalar("SELECT user_id FROM [USER] WHERE username = @n", P("@n", "Leer" & tag)))
    End Sub

    ''' <summary>SearchContact finds a newsletter contact by the start of its surname; CorrectContact sets the names
    ''' of the contacts of a CSV file by their e-mail, and refuses a file without the named columns.</summary>
    <Fact>
    Public Sub SearchContact_finds_a_contact_and_CorrectContact_fixes_its_names_from_a_CSV()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        NewContact("Alt" & tag, tag & "@example.com")
        Dim folder = IO.Path.Combine(Run, "sites", "ContentUpdate", "csv" & tag)
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(IO.Path.Combine(folder, "k.csv"), "Vorname;Nachname;E-Mail" & vbLf & "Jona;Neu" & tag & ";" & tag & "@example.com" & vbLf, Encoding.Default)

        Assert.StartsWith("Error:", Html(Send(client, "CorrectContact.aspx?path=csv" & tag & "/k.csv&firstname=Vorname&lastname=Name")).Split({"<form"}, 2, StringSplitOptions.None)(0).Trim())
        Assert.Contains("Success:", Html(Send(client, "CorrectContact.aspx?path=csv" & tag & "/k.csv&firstname=Vorname&lastname=Nachname")))
        Assert.Equal("Jona", Scalar("SELECT firstname FROM NL_CONTACT WHERE email = @e", P("@e", tag & "@example.com")))

        Dim search = Html(Send(client, "SearchContact.aspx"))
        search = Html(Send(client, "SearchContact.aspx", Form(search, "txbRelationSurName", "Neu" & tag.Substring(0, 3), "butRelationSearch", "x")))
        Assert.Contains("<td>" & tag & "@example.com</td>", search)
        Assert.Contains("SelectContact(", search)
        ' An ID that is no number fails the search: its error is told, and the earlier result is not shown again.
        search = Html(Send(client, "SearchContact.aspx", Form(search, "txbRelationContactID", "Neu", "butRelationSearch", "x")))
        Assert.DoesNotContain("<td>" & tag & "@example.com</td>", search)
        Assert.Contains("alert(""Fehler: ", search)
    End Sub

    ''' <summary>SearchContact also lists a contact stored without first name and e-mail.</summary>
    <Fact>
    Public Sub SearchContact_lists_a_contact_without_first_name_and_email()
        Dim client = Admin()
        Dim surname = "Ohne" & Guid.NewGuid().ToString("N").Substring(0, 6)
        NewId("INSERT INTO NL_CONTACT (surname, fk_contactstatus_id, fk_contacttype_id, fk_language_id) VALUES (@s, 3, 1, 0)", P("@s", surname))
        Dim search = Html(Send(client, "SearchContact.aspx"))
        search = Html(Send(client, "SearchContact.aspx", Form(search, "txbRelationSurName", surname, "butRelationSearch", "x")))
        Assert.Contains("SelectContact(", search)
    End Sub

    ''' <summary>NewsletterForwarding saves where the return mails go and asks for them to be forwarded; mailer sends
    ''' a form's mail to its recipient into the mail folder and goes on to the redirect.</summary>
    <Fact>
    Public Sub NewsletterForwarding_saves_and_forwards_and_mailer_sends_into_the_mail_folder()
        Dim client = Admin()
        Scalar("DELETE FROM ForwardingReturnMails WHERE forward_id = 15; INSERT INTO ForwardingReturnMails (forward_id, DBID, forwardingMail, forwardMails) VALUES (15, '', 'alt@example.com', 0)")
        Dim page = Html(Send(client, "NewsletterForwarding.aspx?fid=15"))
        Assert.Contains("value=""alt@example.com""", page)
        page = Html(Send(client, "NewsletterForwarding.aspx?fid=15", Form(page, "MailTextBox", "neu@example.com", "NoReplySubject", "Danke", "SaveButton", "x")))
        Assert.Equal("neu@example.com|Danke", Scalar("SELECT forwardingMail || '|' || NoReplySubject FROM ForwardingReturnMails WHERE forward_id = 15"))
        Html(Send(client, "NewsletterForwarding.aspx?fid=15", Form(page, "ForwardButton", "x")))
        Assert.True(CBool(Scalar("SELECT forwardMails FROM ForwardingReturnMails WHERE forward_id = 15")))

        Dim formId = NewObj(2, 54, "form015")
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, 'empfang@example.com' FROM OBJ_PROP_FIELD WHERE propertyname = 'Recipient'", P("@o", formId))
        Dim subject = "Formular" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim sent = client.PostAsync(Tool & "mailer.aspx?Form_id=" & formId, New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"Recipient", "empfang@example.com"}, {"Sender", "absender@example.com"}, {"Subject", subject}, {"Redirect", "/danke.html"}})).Result
        Assert.EndsWith("/danke.html", sent.Headers.Location.OriginalString)
        Assert.Contains(IO.Directory.GetFiles(IO.Path.Combine(Run, "mail")), Function(f) IO.File.ReadAllText(f).Contains("Subject: " & subject))
    End Sub

    ''' <summary>RSSAdmin offers the feed's item fields and saves the feed's properties; RSS.aspx writes the feed as XML
    ''' with the item's field as title; without a page id it writes nothing.</summary>
    <Fact>
    Public Sub RSSAdmin_sets_up_a_feed_that_RSS_writes_as_XML()
        Dim client = Admin()
        Dim rssId = 19921 ' the seeded feed, with its list's two entries (db/seed.sql)
        Dim url = "RSSAdmin.aspx?rss_id=" & rssId & "&WebID=2&lang=0"
        Dim page = Html(Send(client, url))
        Assert.Contains("<option value=""title"">", page)
        Html(Send(client, url, Form(page, "CaptionTextBox", "Feed015", "DescriptionTextBox", "Neues", "ItemTitleDropDown", "title", "SaveButton", "x")))

        Dim feed As New Xml.XmlDocument
        feed.LoadXml(Html(Send(client, "RSS.aspx?Page_id=" & rssId & "&Lang=0")).TrimStart(ChrW(&HFEFF)))
        Assert.Equal("Feed015", feed.SelectSingleNode("/rss/channel/title").InnerText)
        Assert.Equal("Neues", feed.SelectSingleNode("/rss/channel/description").InnerText)
        Assert.Equal({"Neuer Katalog", "Tag der offenen Tür"}, feed.SelectNodes("/rss/channel/item/title").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText))
        Assert.Equal("", Html(Send(client, "RSS.aspx")))
    End Sub

    ''' <summary>The Properties tab's "Add to library" opens XMLexporter, which writes a page's branch into the XML
    ''' library, XMLLibrary links it to XMLimporter, which makes it again under another page with its field; an unknown
    ''' object writes no file.</summary>
    <Fact>
    Public Sub XMLexporter_and_XMLimporter_copy_a_branch_to_another_page()
        Dim client = Admin()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim sourceId = NewObj(2, 3, "src" & tag)
        Dim fieldId = NewObj(NewObj(sourceId, 4, "box"), 5, "text")
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 1, 0, 'Hallo015')", P("@o", fieldId))
        Dim targetId = NewObj(2, 3, "tgt" & tag)

        Dim unknown = Html(Send(client, "XMLexporter.aspx?Obj_id=987654"))
        Send(client, "XMLexporter.aspx?Obj_id=987654", Form(unknown, "FilenameTextBox", "none" & tag & ".xml", "ExportButton", "x"))
        Assert.False(IO.File.Exists(IO.Path.Combine(Run, "sites", "ContentUpdate", "XML", "none" & tag & ".xml")))

        Dim props = "properties.aspx?parent_id=2&obj_id=" & sourceId & "&Lang=0"
        Dim url = Send(client, props, Form(Html(Send(client, props)), "AddToLibraryButton", "x")).Headers.Location.OriginalString.Split("/"c).Last()
        Assert.Equal("XMLexporter.aspx?Obj_id=" & sourceId, url)
        Dim exported = Send(client, url, Form(Html(Send(client, url)), "FilenameTextBox", "../" & tag & ".xml", "NameTextBox", "Zweig", "ExportButton", "x"))
        Dim library = Html(Send(client, exported.Headers.Location.OriginalString.Split("/"c).Last()))
        Dim link = WebUtility.HtmlDecode(Regex.Match(library, "href='(XMLimporter\.aspx\?[^']*" & tag & "\.xml)'").Groups(1).Value)
        Html(Send(client, link.Replace("Obj_id=" & sourceId, "Obj_id=" & targetId)))

        Dim copy = "SELECT r.child_obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = @p AND o.objname = @n"
        Dim boxCopy = CInt(Scalar(copy, P("@p", CInt(Scalar(copy, P("@p", targetId), P("@n", "src" & tag)))), P("@n", "box")))
        Assert.Equal("Hallo015", Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v WHERE v.obj_prop_field_id = 1 AND v.obj_id = (" & copy & ")", P("@p", boxCopy), P("@n", "text")))
    End Sub

    ''' <summary>Sync.ashx has the intranet (its CU setting: the stand-in of stubs/ on this run's port) sync an object's user access, and does
    ''' not ask it for no object; WebProductOverview.ashx stores the positions of a part's products, and answers false
    ''' to an empty list.</summary>
    <Fact>
    Public Sub Sync_asks_the_intranet_and_WebProductOverview_stores_positions()
        Dim client = Admin()
        Assert.Equal("true", Html(Send(client, "Sync.ashx?action=SyncUserAccess&objId=3")))
        Assert.Equal("false", Html(Send(client, "Sync.ashx?action=SyncUserAccess&objId=0")))

        Dim partId = NewObj(2, 4, "products015")
        Dim json = "[{""ObjWebId"":2,""ObjPartId"":" & partId & ",""ProductId"":5,""Position"":2},{""ObjWebId"":2,""ObjPartId"":" & partId & ",""ProductId"":6,""Position"":1},{""ObjWebId"":2,""ObjPartId"":" & partId & ",""ProductId"":7}]"
        Assert.Equal("""true""", client.PostAsync(Tool & "WebProductOverview.ashx", New StringContent(json)).Result.Content.ReadAsStringAsync().Result)
        Assert.Equal("5#2,6#1", Scalar("SELECT GROUP_CONCAT(ProductId || '#' || Position) FROM (SELECT * FROM PROD_Data_WebProductOverview WHERE ObjPartId = @p ORDER BY ProductId)", P("@p", partId)))
        Assert.Equal("""false""", client.PostAsync(Tool & "WebProductOverview.ashx", New StringContent("[]")).Result.Content.ReadAsStringAsync().Result)
    End Sub
End Class
