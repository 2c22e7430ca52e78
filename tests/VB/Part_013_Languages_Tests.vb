Imports System.Data.SqlClient
Imports System.Net.Http

''' <summary>
''' 013: the page editor's language checkboxes (CU setting DisplayOutputLanguages) switch a page's publishing in a
''' language (OBJ_LANGUAGE.Publish), which the public navigation's sub-levels follow (005 NaviPages); the part
''' properties (CU setting and container property EnablePartProperty) do so for a part.
''' </summary>
Public Class Part_013_Languages_Tests

    ''' <summary>A CU setting through CUSettings.aspx (which renews the back end's cached settings), unless it stands.</summary>
    Private Shared Sub Setting(client As HttpClient, key As String)
        ' Returns as soon as the key exists, whatever its value, so an existing setting is left
        ' unchanged. Otherwise the first postback opens the insert row, and the second saves the
        ' key with value 1 and the next id (highest 57 gives 58).
        If CInt(Scalar("SELECT COUNT(*) FROM CU_SETTINGS WHERE cu_key = @k", New SqlParameter("@k", key))) > 0 Then Return
        Dim settings = Html(Send(client, "CUSettings.aspx", Form(Html(Send(client, "CUSettings.aspx")), "btnInsertEntry", "x")))
        Send(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", key, "txtInsValue", "1", "btnSave", "x"))
    End Sub

    ''' <summary>A deletable page under parentId, in German, with the caption.</summary>
    Private Shared Function NewPage(parentId As Integer, caption As String) As Integer
        ' The page's class is 3 and its caption goes both into OBJ and into field 0 for language
        ' 0. The four inserts run as one batch that shares @o with the new id.
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('lang013', 3, @c)", New SqlParameter("@c", caption))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 3, 9); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0); " &
               "INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 0, 0, @c); " &
               "INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 53, 0, '1')",
               New SqlParameter("@p", parentId), New SqlParameter("@o", id), New SqlParameter("@c", caption))
        Return id
    End Function

    <Fact>
    Public Sub Unticked_language_takes_the_sub_page_out_of_the_navigation()
        Dim client = Admin()
        Setting(client, "DisplayOutputLanguages")
        ' Six hex characters of a GUID keep the caption unique per run, so captions from earlier
        ' runs cannot satisfy or spoil the navigation checks.
        Dim caption = "Team" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim parentId = NewPage(2, "Eltern013")
        Dim pageId = NewPage(parentId, caption)
        ' Before any change, the navigation rendered for page 3 lists the grandchild as a sub
        ' entry carrying the caption as its title.
        Assert.Contains("<li class=""sub""><a href=""/"" title=""" & caption & """>", Part_044_Lists_Tests.Render(3))

        Dim url = "page.aspx?page_id=" & pageId & "&parent_id=" & parentId & "&WebID=2&Lang=0"
        Dim properties = Html(Send(client, url, Form(Html(Send(client, url)), "btnPageProperties", "x")))
        Assert.Contains("name=""cbLanguage~0"" checked=""checked""", properties)
        Dim fields = Form(properties, "btnSavePageProperies", "x")
        ' A browser leaves an unticked checkbox out of its post, so removing the field has the
        ' same effect as unticking German.
        fields.Remove("cbLanguage~0")
        Html(Send(client, url, fields))
        ' Publish is read as a Long; 0 means the page is no longer published in German.
        Assert.Equal(0L, CLng(Scalar("SELECT Publish FROM OBJ_LANGUAGE WHERE obj_id = @o AND language_id = 0", New SqlParameter("@o", pageId))))
        Assert.DoesNotContain(caption, Part_044_Lists_Tests.Render(3))
    End Sub

    <Fact>
    Public Sub Part_properties_untick_a_language_of_the_part()
        Dim client = Admin()
        Setting(client, "EnablePartProperty")
        Dim pageId = NewPage(3, "Teile013")
        ' The page gets language 3 beside German, and the part below gets both.
        Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 3)", New SqlParameter("@o", pageId))
        Dim part = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('part', 4, 'Teil')")
        ' The field id is looked up by name, so the part's EnablePartProperty value exists only if
        ' such a field is defined.
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, 1, 3); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0), (@o, 3); " &
               "INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, '1' FROM OBJ_PROP_FIELD WHERE propertyname = 'EnablePartProperty'",
               New SqlParameter("@p", pageId), New SqlParameter("@o", part))

        Dim url = "page.aspx?page_id=" & pageId & "&parent_id=3&WebID=2&Lang=0&Path=" & pageId & "-" & part
        Dim properties = Html(Send(client, url, Form(Html(Send(client, url)), "btnPartProperty", "x")))
        ' German is forced to on and language 3 is removed, so only language 3 ends up unticked.
        Dim fields = Form(properties, "btnSavePartProperies", "x", "cbLanguagePart~0", "on")
        fields.Remove("cbLanguagePart~3")
        Html(Send(client, url, fields))
        ' The inner query orders the rows by language, so the concatenated language:Publish pairs
        ' read 0:1 before 3:0.
        Assert.Equal("0:1,3:0", CStr(Scalar("SELECT group_concat(language_id || ':' || Publish) FROM (SELECT * FROM OBJ_LANGUAGE WHERE obj_id = @o ORDER BY language_id)", New SqlParameter("@o", part))))
    End Sub
End Class
