Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' 005's SQL names the property fields by the code's ids (Caption 0): a page made from the template folder
''' (013's SelectPage.aspx) keeps only the caption of the default language, as Utility.DeletePageCaptions leaves it.
''' </summary>
Public Class Part_005_Captions_Tests

    <Fact>
    Public Sub A_page_from_a_template_keeps_only_its_default_language_caption()
        Dim client = Admin()
        Dim url = "SelectPage.aspx?TempFolder=1351&Page_id=3&parent_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "AddDropDown", "1352", "AddTextBox", "Seite005", "AddButton", "x"))
        Assert.Equal(HttpStatusCode.Redirect, created.StatusCode)
        Dim pageId = CInt(Regex.Match(created.Headers.Location.OriginalString, "page_id=(\d+)").Groups(1).Value)
        Assert.Equal("Seite005", Caption(pageId))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                    "WHERE v.obj_id = @p AND f.propertyname = 'Caption' AND v.language_id <> 0", New SqlParameter("@p", pageId))))
    End Sub
End Class
