''' <summary>
''' Loads the image with a fixed id and writes its Src to the response.
''' </summary>
Public Class testform
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim img As New Image
        img.Load(10473)
        Response.Write(img.Src)
    End Sub

End Class
