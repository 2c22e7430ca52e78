Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports Xunit

''' <summary>
''' 005: a container's save (039 ContainerEditor calls ObjAdmin.UpdateContentPropertyModifiedDate) marks the property
''' record of the page that holds it as modified now by the contact, and no other page's.
''' </summary>
Public Class Part_005_ContentProperty_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    <Fact>
    Public Sub Saving_a_container_marks_its_pages_properties_modified()
        Dim pageId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('cp005', 3, 'cp005')")
        Dim containerId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('content', 4, 'content')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @c, 1, 1)", New SqlParameter("@p", pageId), New SqlParameter("@c", containerId))
        Scalar("INSERT INTO UNDA_Data_ObjContent_Properties (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id, isSelectionDefinition, Hide) VALUES (0, @p, 0, 0)", New SqlParameter("@p", pageId))

        ObjAdmin.UpdateContentPropertyModifiedDate(New Obj(containerId), 0, 77)

        Dim modifiedBy = "SELECT COALESCE(UserID_Modified, 0) FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = @p AND Date_PropLastModify IS NOT NULL"
        Assert.Equal(77, CInt(Scalar(modifiedBy, New SqlParameter("@p", pageId))))
        Assert.NotEqual(77, CInt(Scalar("SELECT COALESCE(UserID_Modified, 0) FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = 2903")))
    End Sub

    ''' <summary>
    ''' 013's SelectLink.aspx shows an internal link's page by its preview link (PathInfo.Link): for a page whose
    ''' MasterPageId names a parameter ("id&amp;cat") and that has no containers yet, the master page's template URL
    ''' with the page as ContentPageId.
    ''' </summary>
    <Fact>
    Public Sub Preview_link_of_a_page_whose_master_page_names_a_parameter_and_that_has_no_containers()
        Scalar("INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT 'MasterPageId' WHERE NOT EXISTS (SELECT 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'MasterPageId')")
        Scalar("INSERT INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id, lang_type, inheritance_mode) SELECT 3, obj_prop_field_id, 1, 0 FROM OBJ_PROP_FIELD f " &
               "WHERE propertyname = 'MasterPageId' AND NOT EXISTS (SELECT 1 FROM OBJ_CLASS_PROP_FIELD c WHERE c.obj_class_id = 3 AND c.obj_prop_field_id = f.obj_prop_field_id)")
        Dim master = Part_005_Tasks_Tests.NewPage(), target = Part_005_Tasks_Tests.NewPage()
        Part_005_Tasks_Tests.SetProp(master, "Template", "/templates/start.aspx")
        Part_005_Tasks_Tests.SetProp(target, "MasterPageId", master & "&cat")
        Dim link = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('link', 12, 'link')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @l, 1, 1)", New SqlParameter("@p", Part_005_Tasks_Tests.NewPage()), New SqlParameter("@l", link))
        Part_005_Tasks_Tests.SetProp(link, "Value", CStr(target))
        Part_005_Tasks_Tests.SetProp(link, "Intern", "True")

        Dim page = Net.WebUtility.HtmlDecode(Html(Send(Admin(), "SelectLink.aspx?obj_id=" & link & "&lang=0&WebID=2")))
        Assert.Matches("id=""PreviewURL"" [^>]*value=""[^""]*/templates/start\.aspx\?Page_Id=" & master & "&[^""]*&ContentPageId=" & target & """", page)
    End Sub
End Class
