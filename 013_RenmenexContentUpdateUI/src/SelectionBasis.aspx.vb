' Creates a new Obj on every load and hands it to the ObjectInfo1 control.
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Public Class SelectionBasis
    Inherits System.Web.UI.Page
    Public Obj As Obj

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Obj = New Obj
        ObjectInfo1.Obj = Obj

    End Sub

End Class
