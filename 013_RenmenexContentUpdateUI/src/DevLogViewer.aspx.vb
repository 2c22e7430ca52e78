' Searches the DevLog table and binds the newest matching rows to Repeater1. The date box starts
' at today on first load, and each search click matches class with LIKE, can limit results to one
' day, and caps the row count.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Public Class DevlogViewer
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (Me.IsPostBack) Then
            txtDate.Text = DateTime.Today.ToString("dd.MM.yyyy")
        End If
    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim anz As Integer = 0
        ' An empty or non-numeric result count falls back to 20 rows.
        If Not Integer.TryParse(txtResults.Text, anz) Then
            anz = 20
        End If
        Dim dt As DateTime = DateTime.Today
        Dim DateSQL As String = ""
        ' A date not in dd.MM.yyyy form leaves DateSQL empty, so every day is searched.
        If (DateTime.TryParseExact(txtDate.Text, "dd.MM.yyyy", Nothing, Globalization.DateTimeStyles.None, dt)) Then
            DateSQL = String.Format(" AND CAST(date_created AS DATE) = CAST('{0}' AS DATETIME)", dt.ToString("yyyy-MM-dd"))
        End If
        Dim SQL As String = String.Format("select top {0} * from DevLog where [class] like @class {1} ORDER BY date_created DESC", anz, DateSQL)
        Dim da As New SqlDataAdapter(SQL, Utility.ConnString)
        da.SelectCommand.Parameters.AddWithValue("@class", txtClass.Text)
        Dim dtData As New DataTable
        da.Fill(dtData)
        Repeater1.DataSource = dtData
        Repeater1.DataBind()

    End Sub
End Class
