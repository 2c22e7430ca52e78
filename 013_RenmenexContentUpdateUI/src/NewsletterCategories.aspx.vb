''' <summary>
''' On each load, points the embedded frame at the category admin form for the requested obj_id and
''' Lang, then gives ObjectInfo1 a new Obj.
''' </summary>
Public Class NewsletterCategories
    Inherits System.Web.UI.Page
    Public Obj As Obj

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Query values are passed to the frame unchanged.
        iframe.Attributes.Item("src") = "address/objcategoriesadminform.aspx?type=1&obj_id=" & Request.QueryString.Item("obj_id") & "&Lang=" & Request.QueryString.Item("Lang")
        Obj = New Obj()
        ' ObjectInfo1 receives the same instance that the public Obj field holds.
        ObjectInfo1.Obj = Obj
    End Sub

End Class
