Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 005: a newsletter whose news are matched by category (Categories 1) sent by the task SendNewsletter through the
''' scheduler goes to the subscribers of its topics that meet its criteria (NL_OBJ_SelectionDefinition, as 001's
''' ObjCategories saves them), which the delivery keeps. Seed: Anna (1) and Erich (3) read "Produkte" in German.
''' </summary>
Public Class Part_005_Delivery_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    ''' <summary>A newsletter of "Produkte" under the web, with the criteria "Vorname ist gleich" each name, one group
    ''' each, the groups joined by OR (1) or AND (0).</summary>
    Private Shared Function Newsletter(web As Integer, outer As Integer, ParamArray names() As String) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('nl', 23, 'nl')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@w, @n, 1, 1); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@n, 0); " &
               "INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) VALUES (@n, 1, 1)",
               New SqlParameter("@w", web), New SqlParameter("@n", id))
        For Each p In {"Subject|Auswahl", "Sender|news@example.com", "Template|/templates/start.aspx", "Categories|1"}
            T.SetProp(id, p.Split("|"c)(0), p.Split("|"c)(1))
        Next
        For i = 0 To names.Length - 1
            Scalar("INSERT INTO NL_OBJ_SelectionDefinition (fk_obj_id_Newsletter, Position_Id, Hide, ConditionInPanel, ConditionOutPanel, " &
                   "fk_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFunction_id, Panel_Id, Panel_Id_Parent, searchValue_Text, Selectionfield_type) " &
                   "VALUES (@n, 1, 0, 0, @o, 1, 1, @p, 0, @t, 1)", New SqlParameter("@n", id), New SqlParameter("@o", outer),
                   New SqlParameter("@p", i + 1), New SqlParameter("@t", names(i)))
        Next
        Return id
    End Function

    Private Shared Function Recipients(newsletter As Integer) As String
        Return Convert.ToString(Scalar("SELECT group_concat(fk_contact_id, ' ') FROM (SELECT fk_contact_id FROM NL_DELIVERY_CONTACT WHERE fk_contact_id IN (1, 2, 3) " &
                           "AND fk_delivery_id = (SELECT MIN(delivery_id) FROM NL_DELIVERY WHERE newsletter_id = @n) ORDER BY fk_contact_id)",
                           New SqlParameter("@n", newsletter)))
    End Function

    <Fact>
    Public Sub SendNewsletter_sends_to_the_subscribers_that_meet_its_criteria()
        Dim web = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('nlweb', 1, 'nlweb')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (1, @w, 1, 1)", New SqlParameter("@w", web))
        Try
            T.SetProp(web, "TemplateServer", Site.BaseUrl)
            Dim anna = Newsletter(web, 0, "Anna")
            Dim either = Newsletter(web, 1, "Anna", "Erich")
            Dim both = Newsletter(web, 0, "Anna", "Erich")
            ' and "Erhalten ist gleich 1" of a newsletter made from the seeded template Vorlage (19902): 19690 went to Anna
            Dim received = Newsletter(web, 0)
            Scalar("INSERT INTO NL_OBJ_SelectionDefinition (fk_obj_id_Newsletter, Position_Id, Hide, ConditionInPanel, ConditionOutPanel, " &
                   "fk_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFunction_id, fk_obj_id_NewsletterOutbox, fk_obj_id_NewsletterTemplate, Panel_Id, " &
                   "Panel_Id_Parent, searchValue_number, Selectionfield_type, fk_newsletter_id) VALUES (@n, 1, 0, 0, 0, 5, 1, 19900, 19902, 1, 0, 1, 3, 0)",
                   New SqlParameter("@n", received))
            For Each n In {anna, either, both, received}
                T.RunTask(n, 51, value2:="0", viaScheduler:=True)
            Next

            Assert.Equal("1", Recipients(anna))
            Assert.Equal("Anna", CStr(Scalar("SELECT s.searchValue_Text FROM NL_DELIVERY_SelectionDefinition s INNER JOIN NL_DELIVERY d " &
                                             "ON d.delivery_id = s.fk_delivery_id WHERE d.newsletter_id = @n", New SqlParameter("@n", anna))))
            Assert.Equal("1 3", Recipients(either))
            Assert.Equal("", Recipients(both))
            Assert.Equal("1", Recipients(received))

            ' the newsletter's topics as the document rights read them (Obj.GetCategoriesTopicsList), twice on a pool of one
            ' connection: the first call gives its connection back
            Dim letter As New Obj(anna)
            Utility.ConnString = Site.Dsn & ";Max Pool Size=1;Connect Timeout=5"
            Try
                Assert.Equal({"1"}, letter.GetCategoriesTopicsList())
                Assert.Equal({"1"}, letter.GetCategoriesTopicsList())
            Finally
                Utility.ConnString = Site.Dsn
            End Try
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub

    ''' <summary>The mail's plain text (a page rendered with mail=true and PlainText=true) writes a link as its caption and
    ''' address, also after a link whose address is not in double quotes.</summary>
    <Fact>
    Public Sub Plain_text_mail_writes_a_link_with_its_address_after_a_single_quoted_one()
        Dim pageId = Part_013_Editing_Tests.NewPageFromTemplate(Admin(), "Klartext005")
        Dim title = Part_013_Editing_Tests.Part(Part_013_Editing_Tests.Part(pageId, "content"), "title")
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@f, 5, 0, '1'); UPDATE LONGTEXT SET [value] = @t " &
               "WHERE obj_prop_value_id = (SELECT obj_prop_value_id FROM OBJ_PROP_VALUE WHERE obj_id = @f AND obj_prop_field_id = 1 AND language_id = 0)",
               New SqlParameter("@f", title), New SqlParameter("@t", "<p><a href='http://www.example.com/alt'>Alt</a> Siehe <a href=""http://www.example.com/katalog"">Katalog</a></p>"))
        Dim plain = Html(Site.Client().GetAsync("templates/start.aspx?Page_id=" & pageId & "&Lang=0&mail=true&PlainText=true").Result)
        Assert.Contains("Katalog [http://www.example.com/katalog]", plain)

        ' a text field's own plain text (Field.PlaintextWithBreak, as 036's and 048's mails take it) passes over an
        ' abbreviation and writes an anchor without address as its text
        Dim text = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('text', 5, 'text')")
        Dim valueId = NewId("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@f, 1, 0, 'x')", New SqlParameter("@f", text))
        Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (@v, @t)", New SqlParameter("@v", valueId),
               New SqlParameter("@t", "<p><abbr title=""Kilogramm"">kg</abbr> Siehe <a href=""http://www.example.com/katalog"">Katalog</a> <a name=""ende"">Ende</a></p>"))
        Dim field As New Field
        field.Load(text)
        Assert.Contains("kg Siehe Katalog [http://www.example.com/katalog] Ende", field.PlaintextWithBreak)
    End Sub
End Class
