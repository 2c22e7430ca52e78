Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' The locked pages of LockedObjects.aspx: pages whose property "locked" is "1" (set by the workflow task
''' Lock), each with a button that frees it as the task Unlock does (the property becomes empty).
''' </summary>
Public Class UCLockedObjects
    Inherits System.Web.UI.UserControl

    Protected WithEvents grdLockedObjects As System.Web.UI.WebControls.GridView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then BindLockedObjects()
    End Sub

    Private Sub BindLockedObjects()
        Dim sql As String = "SELECT o.obj_id, o.objname, o.caption FROM OBJ o " &
            "INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id " &
            "INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
            "WHERE f.propertyname = @propertyname AND v.[value] = @locked AND o.obj_class_id = @classId ORDER BY o.obj_id"
        Dim parameters() As SqlParameter = {New SqlParameter("@propertyname", "locked"), New SqlParameter("@locked", "1"), New SqlParameter("@classId", CInt(CUClass.Page))}
        Dim ds As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, sql, parameters)
        grdLockedObjects.DataSource = ds.Tables(0)
        grdLockedObjects.DataBind()
    End Sub

    Private Sub grdLockedObjects_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles grdLockedObjects.RowCommand
        If e.CommandName <> "Unlock" Then Return
        Dim lockedObj As New Obj
        lockedObj.Load(CInt(e.CommandArgument))
        If lockedObj.Id > 0 Then lockedObj.Properties("locked").Value = ""
        BindLockedObjects()
    End Sub

End Class
