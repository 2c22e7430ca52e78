Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' 005: a deleted page's content-property record (udsp_UNDA_Delete_Data_ObjContent_By_ObjIds), the delete over HTTP
''' with the administrator's login.
''' </summary>
Public Class Part_005_UndaData_Tests

    ''' <summary>
    ''' The test deletes a page the way an editor does. It creates the page through NewObject.aspx,
    ''' attaches a content-property record with one language row directly in the database, and
    ''' deletes the page from its properties screen. It then checks that both rows are gone.
    ''' </summary>
    <Fact>
    Public Sub Deleting_a_page_removes_its_content_properties()
        Dim client = Admin()
        Dim url = "NewObject.aspx?obj_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "ClassDropDown", "3", "NameTextBox", "unda005", "NewObjectButton", "OK"))
        ' The redirect after creation points at the new page's properties screen. Its last path
        ' segment is used twice: as the address for the delete posts, and as the source of the
        ' page id.
        Dim props = created.Headers.Location.OriginalString.Split("/"c).Last()
        Dim page = CInt(Regex.Match(props, "obj_id=(\d+)").Groups(1).Value)
        Dim record = NewId("INSERT INTO UNDA_Data_ObjContent_Properties (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id, isSelectionDefinition, Hide) VALUES (0, @p, 0, 0)", New SqlParameter("@p", page))
        Scalar("INSERT INTO UNDA_Data_ObjContent_Properties_Lang (fk_UNDA_Data_ObjContent_Properties_id, fk_CORE_Code_Language_id, ContentName) VALUES (@r, 0, 'x')", New SqlParameter("@r", record))

        ' Deleting takes two posts. RemoveObjectButton only returns a confirmation form.
        ' DeleteOkButton, posted from that form, performs the delete and answers with a redirect.
        Dim ask = Html(Send(client, props, Form(Html(Send(client, props)), "RemoveObjectButton", "x")))
        Assert.Equal(HttpStatusCode.Redirect, Send(client, props, Form(ask, "DeleteOkButton", "x")).StatusCode)

        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = @p", New SqlParameter("@p", page))))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM UNDA_Data_ObjContent_Properties_Lang WHERE fk_UNDA_Data_ObjContent_Properties_id = @r", New SqlParameter("@r", record))))
        ' A seeded record that belongs to object 2903 must still exist, so the delete removes only
        ' the deleted page's records.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = 2903")))
    End Sub
End Class
