' Collects every role with status 1 when it is created, keyed by role name.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Roles
    Inherits CUCollection

    Private Sub Load(ByVal eventId As Integer)
        Dim sdrGetRoles As SqlDataReader
        Dim objRole As Role

        ' Only an id of 0 or less loads anything, and the constructor always passes 0.
        If eventId > 0 Then
        Else
            Dim strSql As String
            strSql = "SELECT role_id, rolename, status FROM  ROLE WHERE (status = 1)"
            sdrGetRoles = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSql)
            While sdrGetRoles.Read
                objRole = New Role(CType(sdrGetRoles("role_id"), Integer), sdrGetRoles("rolename").ToString, CType(sdrGetRoles("status"), Integer))
                Add(objRole, objRole.Name)
            End While
            sdrGetRoles.Close()

        End If

    End Sub

    ''' <summary>
    ''' Adds through AddFirst keyed by the role name, unlike Load, which uses the inherited
    ''' two-argument Add.
    ''' </summary>
    Public Overloads Sub Add(ByVal role As Role)
        MyBase.AddFirst(role, role.Name)
    End Sub

    Public Sub New()
        Load(0)
    End Sub

End Class
