' Pushes favorites, remarks and page-object changes for content objects to the database through
' stored procedures, opening a new connection for each call. Each routine first reads the
' ObjectEvents setting and returns when it is "false". The short overloads supply defaults (object
' 0, empty supplier, no delete) and forward to the full versions. Errors raised inside each Try
' are caught and dropped, so callers continue without any result or failure signal.
Imports System.Data.SqlClient
Imports System.Net.Mail

Public Class EventFavoritesRemarks

    Shared Sub UpdateFavoritesRemarksFunctions(ByVal aParentId As Integer, ByVal aObjectId As Integer, ByVal aSupplierId As String, ByVal aLanguageId As Integer)
        Dim cn As SqlConnection = Nothing
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        ' Only a value that trims and lower-cases to "false" disables events: " False " exits
        ' here, while an empty string or "0" lets the call run.
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        Try
            cn = New SqlConnection(Utility.ConnString)
            Dim cmd = Utility.CreateCommand(cn, "udsp_Make_EventFavoritesRemarks")
            ' aParentId is sent as @_ObjectListId and aObjectId as @current_entry_id.
            Utility.AddInputParameter(cmd, "@_ObjectListId", aParentId)
            Utility.AddInputParameter(cmd, "@current_entry_id", aObjectId)
            Utility.AddInputParameter(cmd, "@_SupplierId", aSupplierId)
            Utility.AddInputParameter(cmd, "@language_id", aLanguageId)
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
        Finally
            ' Runs whether or not ExecuteNonQuery throws, so the connection is closed on every
            ' path past the setting check.
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Sub

    Public Shared Sub UpdateFavoritesRemarksFunctions(ByVal entry_id As Integer, ByVal language_id As Integer)
        ' Callers that know only the entry and language get list id 0 and an empty supplier id.
        UpdateFavoritesRemarksFunctions(0, entry_id, String.Empty, language_id)
    End Sub

    ' **************************************************************************************************************

    Shared Sub UpdateEventObject_Favorites(ByVal container_set_id As Integer)
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        ' Forwards with object 0, empty supplier and aDelete False, so only the favorites
        ' procedure runs and the hide step is skipped.
        UpdateEventObject_Favorites(container_set_id, 0, String.Empty, False)
    End Sub

    Shared Sub UpdateEventObject_Favorites(ByVal container_set_id As Integer, ByVal aObjectId As Integer, ByVal aSupplierId As String, ByVal aDelete As Boolean)
        Dim cn As SqlConnection = Nothing
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        Try
            cn = New SqlConnection(Utility.ConnString)
            Dim cmd = Utility.CreateCommand(cn, "udsp_Change_EventFavorites_Functions")
            Utility.AddInputParameter(cmd, "@container_set_id", container_set_id)
            ' This routine always sends False for @isInsertEven_Objects.
            Utility.AddInputParameter(cmd, "@isInsertEven_Objects", False)
            Utility.AddInputParameter(cmd, "@aSupplierId", aSupplierId)
            Utility.AddInputParameter(cmd, "@aDelete", aDelete)
            cn.Open()
            cmd.ExecuteNonQuery()
            If aDelete Then
                ' The first connection must be closed before cn is replaced, because the Finally
                ' closes only the object cn refers to last; without this the first connection
                ' would stay open.
                cn.Close()
                cn = New SqlConnection(Utility.ConnString)
                cmd = Utility.CreateCommand(cn, "udsp_Handle_CONT_Even_Object")
                Utility.AddInputParameter(cmd, "@_ObjectListId", container_set_id)
                Utility.AddInputParameter(cmd, "@_ObjectId", aObjectId)
                Utility.AddInputParameter(cmd, "@_SupplierId", aSupplierId)
                ' @_Hide 1 hides the object, whereas the page-change routine in EventPageExtension
                ' sends 0.
                Utility.AddInputParameter(cmd, "@_Hide", 1)
                cn.Open()
                cmd.ExecuteNonQuery()
            End If
        Catch e As Exception
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Sub


    ' **************************************************************************************************************

    Shared Sub UpdateEventObject_Remarks(ByVal container_set_id As Integer)
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        UpdateEventObject_Remarks(container_set_id, 0, String.Empty, False)
    End Sub

    ''' <summary>
    ''' Same steps as UpdateEventObject_Favorites, except that udsp_Change_EventRemarks_Functions
    ''' runs first.
    ''' </summary>
    Shared Sub UpdateEventObject_Remarks(ByVal container_set_id As Integer, ByVal aObjectId As Integer, ByVal aSupplierId As String, ByVal aDelete As Boolean)
        Dim cn As SqlConnection = Nothing
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        Try
            cn = New SqlConnection(Utility.ConnString)
            Dim cmd = Utility.CreateCommand(cn, "udsp_Change_EventRemarks_Functions")
            Utility.AddInputParameter(cmd, "@container_set_id", container_set_id)
            Utility.AddInputParameter(cmd, "@isInsertEven_Objects", False)
            Utility.AddInputParameter(cmd, "@aSupplierId", aSupplierId)
            Utility.AddInputParameter(cmd, "@aDelete", aDelete)
            cn.Open()
            cmd.ExecuteNonQuery()
            If aDelete Then
                cn.Close()
                cn = New SqlConnection(Utility.ConnString)
                cmd = Utility.CreateCommand(cn, "udsp_Handle_CONT_Even_Object")
                Utility.AddInputParameter(cmd, "@_ObjectListId", container_set_id)
                Utility.AddInputParameter(cmd, "@_ObjectId", aObjectId)
                Utility.AddInputParameter(cmd, "@_SupplierId", aSupplierId)
                Utility.AddInputParameter(cmd, "@_Hide", 1)
                cn.Open()
                cmd.ExecuteNonQuery()
            End If
        Catch e As Exception
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Sub


    ' **************************************************************************************************************

    Shared Sub Delete_EventObject(ByVal container_set_id As Integer, ByVal entry_id As Integer)
        ' Removes the page-object event rows for one entry of a container set; unlike the update
        ' routines it has no delete flag or hide step.
        Dim cn As SqlConnection = Nothing
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        Try
            cn = New SqlConnection(Utility.ConnString)
            Dim cmd = Utility.CreateCommand(cn, "udsp_Delete_Event_PageObjects")
            Utility.AddInputParameter(cmd, "@container_set_id", container_set_id)
            Utility.AddInputParameter(cmd, "@current_entry_id", entry_id)
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Sub

End Class
