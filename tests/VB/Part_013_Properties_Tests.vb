Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the object properties screen properties.aspx (class Properties) over HTTP with the administrator's login, as
''' NewObject.aspx opens it after creating a page: it shows the page's properties with their labels (UILabelling),
''' saves name, caption and template through the postback, asks before it deletes the object, and shows an unknown
''' object as none. The database is the started stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_Properties_Tests

    ''' <summary>Creates a page under the web through NewObject.aspx and gives the properties.aspx address it sends to.</summary>
    Private Shared Function NewPage(client As HttpClient, name As String) As String
        ' The screen is fetched first and its HTML handed to Form, so the create post is built
        ' from NewObject.aspx as served under object 2 in language 0, with class 3 and the given
        ' name filled in.
        Dim url = "NewObject.aspx?obj_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "ClassDropDown", "3", "NameTextBox", name, "NewObjectButton", "OK"))
        ' A successful create answers with a redirect instead of a page, so any other status stops
        ' the test here.
        Assert.Equal(HttpStatusCode.Redirect, created.StatusCode)
        ' Only the last path segment of the Location is kept, giving a relative address such as
        ' "properties.aspx?parent_id=2&obj_id=…" that Send can request like the other screen
        ' names.
        Return created.Headers.Location.OriginalString.Split("/"c).Last()
    End Function

    ''' <summary>The name of the repeater text box that shows the property.</summary>
    Private Shared Function Box(page As String, propertyName As String) As String
        ' The pattern finds a label whose for attribute and text both equal the property name,
        ' then the first text input after it, and captures that input's name; the property name
        ' goes into the pattern unescaped, so it must hold no regex metacharacters.
        Dim row = Regex.Match(page, "for=""" & propertyName & """>" & propertyName & "</label>\s*<input type=""text""[^>]*name=""([^""]+)""")
        ' The property name is the failure message, so a missing row says which property was not
        ' found.
        Assert.True(row.Success, propertyName)
        Return row.Groups(1).Value
    End Function

    ''' <summary>
    ''' Creates a page with a unique name, checks the screen's German labels, then saves a new name,
    ''' caption and template in one postback and reads all three back from the database.
    ''' </summary>
    <Fact>
    Public Sub Properties_opens_after_NewObject_and_saves_name_caption_and_template()
        Dim client = Admin()
        ' Eight hex characters of a fresh Guid keep the name unique across runs; the save later
        ' appends "x" to it.
        Dim name = "prop" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim url = NewPage(client, name)
        Assert.StartsWith("properties.aspx?parent_id=2&obj_id=", url)
        ' The object id is parsed from the redirect address and drives every database check below.
        Dim objId = CInt(Regex.Match(url, "obj_id=(\d+)").Groups(1).Value)

        Dim page = Html(Send(client, url))
        ' The name box must already hold the name just created, which shows the screen loaded this
        ' object.
        Assert.Contains("value=""" & name & """ name=""ObjNameTextBox""", page)
        Assert.Contains("<label id=""ObjNameLabel"">Objektname</label>", page)
        Assert.Contains("value=""Speichern"" id=""SaveButton""", page)

        ' The Caption and Template boxes are found with Box in the same HTML, because their input
        ' names come from the repeater rather than being fixed.
        Html(Send(client, url, Form(page, "ObjNameTextBox", name & "x", Box(page, "Caption"), "Titel013",
                                    Box(page, "Template"), "tpl/standard.htm", "SaveButton", "x")))
        Dim o As New SqlParameter("@o", objId)
        Assert.Equal(name & "x", CStr(Scalar("SELECT objname FROM OBJ WHERE obj_id = @o", o)))
        ' The caption is read through the shared helper; the template is read from OBJ_PROP_VALUE
        ' by joining OBJ_PROP_FIELD on the property name, for this object in language 0.
        Assert.Equal("Titel013", Caption(objId))
        Assert.Equal("tpl/standard.htm", CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                                    "WHERE v.obj_id = @o AND f.propertyname = 'Template' AND v.language_id = 0", New SqlParameter("@o", objId))))
    End Sub

    ''' <summary>
    ''' Deleting takes two posts: RemoveObjectButton only brings up a confirmation, and
    ''' DeleteOkButton on that confirmation deletes the object and redirects.
    ''' </summary>
    <Fact>
    Public Sub Properties_asks_before_it_deletes_the_object()
        Dim client = Admin()
        Dim name = "del" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim url = NewPage(client, name)
        Dim objId = CInt(Regex.Match(url, "obj_id=(\d+)").Groups(1).Value)
        Dim page = Html(Send(client, url))
        ' The confirm button must not be on the first load; it appears only after the remove
        ' request.
        Assert.DoesNotContain("DeleteOkButton", page)

        Dim ask = Html(Send(client, url, Form(page, "RemoveObjectButton", "x")))
        ' The markup is decoded before matching, because the quotes around the name come back
        ' HTML-encoded; a new page has no children, hence 0.
        Assert.Contains("Objekt " & objId & " """ & name & """ mit 0 Unterobjekten", WebUtility.HtmlDecode(ask))
        ' One row still exists, so the remove request by itself deleted nothing.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", objId))))

        ' The confirm post is built from the confirmation page, since DeleteOkButton exists only
        ' there.
        Dim deleted = Send(client, url, Form(ask, "DeleteOkButton", "x"))
        Assert.Equal(HttpStatusCode.Redirect, deleted.StatusCode)
        ' The redirect names the deleted id and Reload=1 and is compared on its last path segment.
        Assert.Equal("start.aspx?deleted_id=" & objId & "&Reload=1", deleted.Headers.Location.OriginalString.Split("/"c).Last())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", objId))))
    End Sub

    ''' <summary>
    ''' The part (class 4) is inserted directly under object 3 with a language-0 row and an OBJ_USER
    ''' row for user 1 in mode 2; contact 1 is given ObjectStatus 1 just for this test.
    ''' </summary>
    <Fact>
    Public Sub Saving_a_parts_properties_keeps_its_status_for_a_user_with_the_status_right()
        Dim part = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('teil013', 4, 'Teil013')")
        Dim o As New SqlParameter("@o", part)
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @o, 1, 1, 99); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0); INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, @o, 2)", o)
        Scalar("UPDATE CU_CONTACT SET ObjectStatus = 1 WHERE contact_id = 1")
        ' Finally resets ObjectStatus to NULL even when the assertion fails, so later tests see
        ' contact 1 without that right.
        Try
            Dim client = Admin(), url = "properties.aspx?parent_id=3&obj_id=" & part & "&Lang=0"
            ' Only SaveButton is added, so the post carries back exactly the values the screen
            ' showed.
            Html(Send(client, url, Form(Html(Send(client, url)), "SaveButton", "x")))
            ' Status_Obj was not set on insert; after the save it is expected to be 1.
            Assert.Equal(1, CInt(Scalar("SELECT Status_Obj FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", part))))
        Finally
            Scalar("UPDATE CU_CONTACT SET ObjectStatus = NULL WHERE contact_id = 1")
        End Try
    End Sub

    ''' <summary>
    ''' Object id 987654 is taken to be absent: the header shows id 0, the name box is empty and the
    ''' remove button is disabled.
    ''' </summary>
    <Fact>
    Public Sub Properties_of_an_unknown_object_shows_none_and_offers_no_delete()
        Dim page = Html(Send(Admin(), "properties.aspx?parent_id=2&obj_id=987654&Reload=1&Lang=0"))
        Assert.Contains("<span id=""ObjectInfo1_IdLabel"">0</span>", page)
        ' Here the input's name follows its type directly, with no value attribute before it,
        ' unlike the filled box in the first test.
        Assert.Contains("<input type=""text"" name=""ObjNameTextBox""", page)
        Assert.Matches("name=""RemoveObjectButton""[^>]*disabled", page)
    End Sub
End Class
