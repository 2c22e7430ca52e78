Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.UI.EditorControls

''' <summary>
''' 039: the container editor looks up a container's RSS feed for its RSSFeed button
''' (GetRSSObjID, as its Render calls it), against the database of the started stand-in (CU_DSN), and the page editor's
''' RSSFeed and product category buttons open their dialogs; the page editor's contact block of a part's last editor.
''' </summary>
Public Class Part_039_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
    End Sub

    Private Shared Function NewObj(cn As SqlConnection, classId As Integer, parentId As Integer, status As Integer) As Integer
        Using cmd As New SqlCommand("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('t039', @c, 't039'); SELECT @@IDENTITY", cn)
            cmd.Parameters.AddWithValue("@c", classId)
            Dim id = CInt(cmd.ExecuteScalar())
            If parentId > 0 Then
                Using rel As New SqlCommand("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, 1, @s)", cn)
                    rel.Parameters.AddWithValue("@p", parentId)
                    rel.Parameters.AddWithValue("@o", id)
                    rel.Parameters.AddWithValue("@s", status)
                    rel.ExecuteNonQuery()
                End Using
            End If
            Return id
        End Using
    End Function

    <Fact>
    Public Sub RssButtonTakesTheContainersFeedNotADeletedOneAndOpensItsDialog()
        ' the seeded part "feed" (19920) of the page "about" (4414) holds the feed 19921 (db/seed.sql)
        Dim withFeed = 19920, feed = 19921, withDeletedFeed As Integer
        Using cn As New SqlConnection(Site.Dsn)
            cn.Open()
            withDeletedFeed = NewObj(cn, 4, 3, 1)
            NewObj(cn, 40, withDeletedFeed, 9)
        End Using

        Dim editor As New ContainerEditor()
        Assert.Equal(feed, editor.GetRSSObjID(withFeed))
        Assert.Equal(0, editor.GetRSSObjID(withDeletedFeed))

        ' in the page editor the part's RSSFeed button and the seeded product category element's button (part 2702 of page
        ' 2701, button 1, language 0) call the editor's functions, which open RSSAdmin for the feed (its list's entry fields)
        ' and product_categories for the part, its seeded categories 3 and 4 ticked
        Dim client = Admin()
        Dim page = Html(Send(client, "page.aspx?page_id=4414&parent_id=2&WebID=2&Lang=0&Path=4414-" & withFeed))
        Assert.Contains("RSSFeedWindow(" & feed & ",0,2)", page)
        Assert.Matches("id=""btnProductCategories1""[^>]*onclick=""ProductCategoryWindow\(2702,0,1, 0\)""", Html(Send(client, "page.aspx?page_id=2701")))
        Assert.Contains("function RSSFeedWindow(rssObjId, lang, webId) { window.open('RSSAdmin.aspx?rss_id=' + rssObjId + '&lang=' + lang + '&WebID=' + webId", page)
        Assert.Contains("function ProductCategoryWindow(containerId, lang, buttonNr, startingCategoryId) { window.open('product_categories.aspx?obj_id=' + containerId + '&lang=' + lang + '&button=' + buttonNr + '&category=' + startingCategoryId", page)
        Assert.Contains("<option value=""title"">", Html(Send(client, "RSSAdmin.aspx?rss_id=" & feed & "&lang=0&WebID=2")))
        Assert.Matches("value='3'[^>]*checked='checked'[\s\S]*value='4'[^>]*checked='checked'", Html(Send(client, "product_categories.aspx?obj_id=2702&lang=0&button=1&category=0")))
    End Sub

    ''' <summary>With the CU setting ObjectLastUserProfilInfo (made on the settings page), the page editor's "last edited
    ''' by" of a part opens its editor's contact block, headed and captioned by 036's preloaded MASK_LABELLING keys, which
    ''' it finds only as spelled there (db/seed.sql, 036).</summary>
    <Fact>
    Public Sub LastEditorsContactBlockShowsItsHeadingsAndCaptions()
        Dim client = Admin()
        If Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'ObjectLastUserProfilInfo'") Is Nothing Then
            Dim settings = Html(Send(client, "CUSettings.aspx", Form(Html(Send(client, "CUSettings.aspx")), "btnInsertEntry", "x")))
            Send(client, "CUSettings.aspx", Form(settings, "txtInsID", CStr(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")),
                 "txtInsKey", "ObjectLastUserProfilInfo", "txtInsValue", "1", "btnSave", "x"))
        End If
        ' the start page's part "content", last saved by the administrator (contact 1, Anna Muster of Bern)
        Scalar("UPDATE OBJ SET last_user = 1 WHERE obj_id = 4401")
        Dim block = Regex.Match(Html(Send(client, "page.aspx?page_id=3")), "id=""ProfilePanel"".*?</table>\s*</div>\s*</div>", RegexOptions.Singleline).Value
        For Each expected In {">Person</h2>", ">Adresse</h2>", ">Kontakt</h2>", ">Land</td>", ">PLZ</td>"}
            Assert.Contains(expected, block)
        Next
    End Sub

    ''' <summary>A form field's answer whose caption holds quotes (a form part from the library's "formular" on the start
    ''' page's placeholder, AddPart.aspx) keeps it when the page editor's form, as it shows the field, is saved again.</summary>
    <Fact>
    Public Sub FormAnswerCaptionWithQuotesSurvivesSavingTheEditorAgain()
        Dim client = Admin(), url = "AddPart.aspx?lang=0&page_id=3&container=4411&WebID=2"
        Send(client, url, Form(Html(Send(client, url)), "objNew", "4411,4496,9,-2", "btnSave", "x"))
        Dim part = CInt(Scalar("SELECT MAX(r.child_obj_id) FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = 4411 AND o.objname = 'formular'"))
        Try
            Dim fields = CInt(Scalar("SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @p", New SqlParameter("@p", part))).ToString()
            Dim editor = "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4411-" & part & "-" & fields
            Dim page = Html(Send(client, editor, Form(Html(Send(client, editor)), "Event", "AddQuestion", "ActiveContainer", fields)))
            Dim question = Regex.Match(page, "name=""(CT" & fields & "QId(\d+))QuestionType""").Groups
            Dim box = question(1).Value, answer = CInt(Scalar("SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @q", New SqlParameter("@q", CInt(question(2).Value))))
            Dim save = Function(shown As String, changes() As String) Html(Send(client, editor, Form(shown, {"Event", "Save", "ActiveContainer", fields, "SaveContainerId", fields, "ActiveQuestion", question(2).Value}.Concat(changes).ToArray())))
            ' a check box field whose answer's text is its value (DetailQuestion)
            page = save(page, {box, "Groesse", box & "Name", "Groesse", box & "QuestionType", "0", box & "DetailQuestion", "1", box & "AId" & answer & "Caption", "Gross ""XL"""})
            save(page, {})
            Assert.Equal("Gross ""XL""", Caption(answer))
            ' as a drop-down field (FF_TopicList) its answer keeps a recipient named with quotes
            page = save(page, {box & "QuestionType", "6", box & "AId" & answer & "Email", """Verkauf"" <verkauf@example.com>"})
            save(page, {})
            Assert.Equal("""Verkauf"" <verkauf@example.com>", CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                                                        "WHERE v.obj_id = @a AND f.propertyname = 'TextAnswer' ORDER BY v.obj_prop_value_id DESC LIMIT 1", New SqlParameter("@a", answer))))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 4411 AND child_obj_id = @p", New SqlParameter("@p", part))
        End Try
    End Sub
End Class
