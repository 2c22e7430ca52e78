Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports Microsoft.ApplicationBlocks.Data
Imports System.Globalization.CultureInfo
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate.UI.EditorControls

Partial Public Class editfield
    Inherits System.Web.UI.Page
    

    ''' <summary>
    ''' Edits a single Field loaded from the id query parameter. Page_Load reloads it on every
    ''' request and shows the save button only when the user has write permission, and the save
    ''' handler copies the posted value into the field.
    ''' </summary>
    Protected Field As Field
    Private Obj As Obj
    Private ObjID As Integer
    Private Lang As Integer
    Public bolReloadIndex As Boolean
    Public bolReloadPage As Boolean

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' CType throws when id or Lang is missing or not numeric.
        ObjID = CType(Request.QueryString("id"), Integer)
        Lang = CType(Request.QueryString("Lang"), Integer)

        Field = New Field
        Field.Load(ObjID)

        btnSaveField.Visible = Field.WritePermission

        If Request.Form("sync") <> "" Then
            bolReloadIndex = True
        End If
    End Sub

    Sub btnSaveField_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Reads the posted input named "ID" plus the object id, for example ID42, and stores each
        ' apostrophe as &acute;.
        Field.Value = Request.Form("ID" & ObjID).Replace("'", "&acute;")

        bolReloadPage = True

    End Sub

End Class
