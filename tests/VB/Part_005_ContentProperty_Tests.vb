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
End Class
