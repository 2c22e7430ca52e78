' Looks for a repeated object along the path of children whose dbo.GetChildObjects query fails,
' and lets the user delete the relation that leads back to it. Inspect starts at the startid query
' value and calls CheckChildren, which recurses into failing children and adds each to traces
' until one appears a second time. That repeat sets the relationid and childObject fields. Inspect
' then writes the chain to lblObjChain and binds relationid to btnDelete. btnDelete_Click deletes
' that row and runs Inspect again.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class RelationInspector
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Contains on a List of this structure compares field values, so an object counts as repeated
    ''' only when both ID and Name match an earlier entry.
    ''' </summary>
    Private Structure ObjectInfor
        Public ID As Integer
        Public Name As String
    End Structure
    ''' <summary>
    ''' Failing children in the order they were descended into from the start object.
    ''' </summary>
    Private traces As List(Of ObjectInfor)
    ''' <summary>
    ''' Shared by every level of the recursion; once a repeat is found it holds the repeated object,
    ''' which Inspect shows in bold after the chain.
    ''' </summary>
    Private childObject As New ObjectInfor

    ''' <summary>
    ''' Stays 0 unless CheckChildren finds a repeat and its relation row exists.
    ''' </summary>
    Private relationid As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Rebuilt on postbacks too, because the delete handler runs Inspect again.
        traces = New List(Of ObjectInfor)
        If Not Page.IsPostBack Then
            Inspect()
        End If
    End Sub

    Protected Sub Inspect()
        Dim startid As Integer = 2
        If Request.QueryString("startid") IsNot Nothing Then
            startid = CInt(Request.QueryString("startid"))
        End If
        CheckChildren(startid)

        Dim strTraces As String = String.Empty
        If relationid <> 0 Then
            For Each trace As ObjectInfor In traces
                strTraces += String.Format(" {0} ({1}) -> ", trace.ID, Server.HtmlEncode(trace.Name))
            Next
            strTraces += String.Format("<strong> [{0} ({1})] </strong>", childObject.ID, Server.HtmlEncode(childObject.Name))
            strTraces += String.Format("<p>The invalid relation is: <strong> {0} </strong> </p>", relationid.ToString())
            lblObjChain.Text = strTraces

            btnDelete.Visible = True
            btnDelete.Text = "Delete relation " + relationid.ToString()
            btnDelete.CommandArgument = relationid.ToString()
        Else
            lblObjChain.Text = "There is no invalid relation."
            relationid = 0
            btnDelete.Visible = False
            btnDelete.CommandArgument = ""
        End If
    End Sub
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Shadows the field, which is back to 0 on a postback, so the Inspect call below searches
        ' from scratch.
        Dim relationid As Integer = 0

        If Not String.IsNullOrEmpty(btnDelete.CommandArgument) AndAlso _
            Integer.TryParse(btnDelete.CommandArgument, relationid) AndAlso _
            relationid > 0 Then

            Dim strSQL As String = String.Format("DELETE OBJ_RELATIONS WHERE obj_relations_id ={0}", relationid)
            Try
                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSQL)
                Inspect()
                ' Inspect has just overwritten the label, so the success note is prepended
                ' afterwards.
                lblObjChain.Text = String.Format("<p>Relation <strong> {0} </strong>was deleted successfully.</p>", relationid) + lblObjChain.Text
            Catch ex As Exception
                lblObjChain.Text = "Error: " + ex.Message
            End Try
        End If
    End Sub
    Private Sub CheckChildren(ByVal parent_id As Integer)
        Dim strSql As String = "SELECT child_obj_id, OBJ.objname FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id WHERE parent_obj_id = " & parent_id

        Dim ds As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, strSql)

        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In ds.Tables(0).Rows

                childObject.ID = Integer.Parse(row("child_obj_id").ToString())
                childObject.Name = row("objname").ToString()

                ' Only whether this query throws matters; its rows are discarded.
                Dim validationStr As String = String.Format("SELECT * FROM dbo.GetChildObjects(0,{0}) ", childObject.ID)
                Try
                    SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.Text, validationStr)
                Catch
                    ' Example: 2 has failing child 5, 5 has 7, 7 has 5 again, so traces becomes 5,
                    ' 7 and the relation from parent 7 to child 5 is reported.
                    If Not traces.Contains(childObject) Then
                        traces.Add(childObject)
                    Else
                        Dim strSql2 As String = String.Format("SELECT obj_relations_id FROM OBJ_RELATIONS WHERE parent_obj_id = {0} AND child_obj_id = {1}", parent_id, childObject.ID)
                        Dim objid As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, strSql2)

                        If objid IsNot Nothing Then
                            relationid = Integer.Parse(objid.ToString())
                        End If
                        Exit For
                    End If

                    ' Only the first failing child at each level is followed, and the loop stops
                    ' after the recursion returns.
                    CheckChildren(childObject.ID)
                    Exit For
                End Try

            Next
        End If

    End Sub
End Class
