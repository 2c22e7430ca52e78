Imports System.Web
Imports System.Web.Services
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data


''' <summary>
''' Handles drag-and-drop moves of an object in the folder tree and answers with a small JSON text.
''' The handler requires integer parent, dest and target query values. Without an "action" value it
''' re-parents the target under dest at the end. With one, it also requires beforeID and inserts the
''' target just above, or with below=1 just below, that object by shifting the siblings' positions.
''' When rows change, it reorders dest's child relations and updates the DirectoryPage parent. The
''' class fields carry the parsed values from MoveTarget's parsing steps to its SQL and follow-up
''' calls.
''' </summary>
Public Class MovePage
    Implements System.Web.IHttpHandler


    ''' <summary>
    ''' These fields are set in MoveTarget per request; IsReusable returns False, so ASP.NET does
    ''' not reuse an instance across requests.
    ''' </summary>
    Dim destID As Integer = 0
    Dim parentID As Integer = 0
    Dim targetID As Integer = 0
    Dim beforeObjID As Integer = 0
    Dim below As Boolean = False

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/plain"

        ' Write the json response

        If (MoveTarget(context)) Then
            ' Output is {"success":"true", "detail":"no detail"}, where success is a string, not a
            ' JSON boolean.
            context.Response.Write("{""success"":""" & "" & "true" & """")
            context.Response.Write(", ""detail"":""no detail""}")
        Else
            context.Response.Write("{""success"":""" & "" & "false" & """")
            context.Response.Write(", ""detail"":""no detail""}")
        End If

    End Sub

    Private Function MoveTarget(ByVal context As HttpContext) As Boolean

        ' Each of parent, dest and target is required; if one is missing, empty or not an integer,
        ' the method returns False before the database is touched.
        If (context.Request.QueryString("parent") IsNot Nothing AndAlso context.Request.QueryString("parent") <> "") Then
            Try : parentID = Convert.ToInt32(context.Request.QueryString("parent").ToString) : Catch ex As Exception : Return False : End Try
        Else
            Return False
        End If
        If (context.Request.QueryString("dest") IsNot Nothing AndAlso context.Request.QueryString("dest") <> "") Then
            Try : destID = Convert.ToInt32(context.Request.QueryString("dest").ToString) : Catch ex As Exception : Return False : End Try
        Else
            Return False
        End If
        If (context.Request.QueryString("target") IsNot Nothing AndAlso context.Request.QueryString("target") <> "") Then
            Try : targetID = Convert.ToInt32(context.Request.QueryString("target").ToString) : Catch ex As Exception : Return False : End Try
        Else
            Return False
        End If

        Dim ret As Integer = 0

        'standard = ist drop onto folder
        If context.Request.QueryString("action") Is Nothing Then

            ' Int32.MaxValue places the moved object after every sibling until
            ' ReOrderChildRelation runs below.
            Dim pos As Integer = 2147483647  'MaxValue
            ' Only a type 1 relation that still has the given parent is moved; if target is not a
            ' child of parent, no row changes and the result is False.
            Dim sql As String = "UPDATE obj_relations SET parent_obj_id = @dest_id, position =" & pos & " WHERE child_obj_id = @target_id  AND parent_obj_id = @parent_id AND [type] = 1"

            Dim args(2) As SqlParameter
            args(0) = New SqlParameter("@dest_id", destID)
            args(1) = New SqlParameter("@parent_id", parentID)
            args(2) = New SqlParameter("@target_id", targetID)

            Dim obj As Object
            obj = SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, args)
            ' ExecuteNonQuery returns the number of affected rows, which decides success below.
            If (Not IsDBNull(obj)) Then ret = obj

        Else

            If (context.Request.QueryString("beforeID") IsNot Nothing AndAlso context.Request.QueryString("beforeID") <> "") Then
                Try
                    beforeObjID = Convert.ToInt32(context.Request.QueryString("beforeID").ToString)
                    If context.Request.QueryString("below") IsNot Nothing AndAlso context.Request.QueryString("below") = "1" Then below = True
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If

            ' A request where dest, parent and beforeID are all the same object is rejected.
            If destID = parentID AndAlso destID = beforeObjID Then Return False


            Dim sql As String = String.Empty

            sql = " DECLARE @dest_position int "
            ' @dest_position is the before object's position under dest, or 0 if it is not a child
            ' of dest.
            sql += " SET @dest_position = ISNULL((SELECT position FROM OBJ_RELATIONS WHERE parent_obj_id =@dest_id AND child_obj_id=@before_obj_id),0)"


            ' Example with siblings at 1, 2 and 3 and the before object at 2: below shifts 3 to 4
            ' and gives the target 3; above shifts 2 and 3 to 3 and 4 and gives the target 2.
            If below Then 'move below target

                sql += "   UPDATE OBJ_RELATIONS"
                sql += "   SET position = position + 1"
                sql += "   WHERE (parent_obj_id = @dest_id)"
                sql += "   AND position > @dest_position"

                sql += " UPDATE OBJ_RELATIONS"
                sql += " SET position = @dest_position +1"
                sql += vbTab & ", parent_obj_id = @dest_id"
                ' The target row is matched by its old parent, so it moves only if it still sits
                ' under parent.
                sql += " WHERE parent_obj_id = @old_parent_id AND child_obj_id = @target_id"

            Else 'move above target

                sql += " UPDATE OBJ_RELATIONS"
                sql += " SET position = position + 1"
                sql += " WHERE (parent_obj_id = @dest_id)"
                sql += " AND position >= @dest_position"

                sql += " UPDATE OBJ_RELATIONS"
                sql += " SET position = @dest_position"
                sql += vbTab & ", parent_obj_id = @dest_id"
                sql += " WHERE parent_obj_id = @old_parent_id AND child_obj_id = @target_id"

            End If

            '---------
            Dim args(3) As SqlParameter
            ' The slots are filled out of order; SQL Server binds parameters by name, so only the
            ' names matter.
            args(0) = New SqlParameter("@dest_id", destID)
            args(2) = New SqlParameter("@old_parent_id", parentID)
            args(3) = New SqlParameter("@target_id", targetID)
            args(1) = New SqlParameter("@before_obj_id", beforeObjID)

            Dim obj As Object
            ' For this batch the returned count is the sum of rows affected by both UPDATE
            ' statements.
            obj = SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, args)
            If (Not IsDBNull(obj)) Then ret = obj

        End If

        ' On success the destination folder is loaded and its child relations reordered, which
        ' renumbers the positions set above.
        If ret > 0 Then
            'Reordering OBJ_RELATIONS
            Dim ParentFolder As New Obj
            ParentFolder.Load(destID)
            Dim oAdmin As New ObjAdmin(ParentFolder)
            oAdmin.ReOrderChildRelation()
            'Set Parent ID in Browser-History (DirectoryPage table)
            UtilDirectory.ChangeParentDirectoryPage(targetID, parentID, destID)

            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' False makes ASP.NET create a new handler for each request, which the per-request fields rely
    ''' on.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property


End Class
