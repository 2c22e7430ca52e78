' Renders a theme-selection tree for a Theme object. It loads the theme hierarchy for the object's
' language through a stored procedure and marks the theme ids selected in the "Value" property.
' The markup comes from `Tree.BuildTree`. `MaskBox` records the element id it used, and
' `RenderScript` emits a script bound to that id. `RenderScript` therefore must run after
' `MaskBox`, or the script gets an empty id.
Imports Renmenex.Labelling
Imports Renmenex.Utility
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text

Partial Public Class Theme
    Inherits Obj
    ''' <summary>
    ''' Filled once on first access and not recomputed if "Value" changes afterwards.
    ''' </summary>
    Private mCurrentThemeIds As List(Of Integer)
    ''' <summary>
    ''' Set by the most recent `MaskBox` call and read by `RenderScript`.
    ''' </summary>
    Private mSourceElementId As String

    Public Overrides Sub Unload()
        MyBase.Unload()
    End Sub

    Public ReadOnly Property SourceElementId() As String
        Get
            Return mSourceElementId
        End Get
    End Property

    Public ReadOnly Property CurrentThemeIds() As List(Of Integer)
        Get
            If mCurrentThemeIds Is Nothing Then
                mCurrentThemeIds = New List(Of Integer)
                Dim strThemeIds As String = Me.Properties("Value").Value
                If Not String.IsNullOrEmpty(strThemeIds) Then
                    ' Example: "3, 5,x,3" yields [3, 5]. The leading space in " 5" is accepted by
                    ' TryParse, "x" is skipped, and the repeated 3 is dropped.
                    Dim arrayThemeIds() As String = strThemeIds.Split(New Char() {","c})
                    For Each strThemeId As String In arrayThemeIds
                        Dim themeId As Int32
                        If Int32.TryParse(strThemeId, themeId) Then
                            If Not mCurrentThemeIds.Contains(themeId) Then
                                mCurrentThemeIds.Add(themeId)
                            End If
                        End If
                    Next
                End If
            End If
            Return mCurrentThemeIds
        End Get
    End Property

    Public Overridable Function MaskBox(ByVal containerId As Integer) As String
        Return MaskBox(containerId, "")
    End Function

    Public Overridable Function MaskBox(ByVal containerId As Integer, ByVal name As String) As String
        Dim sourceElementId As String
        Dim [readOnly] As Boolean
        ' An explicit name makes the box editable regardless of the "locked" property.
        If name <> "" Then
            sourceElementId = name
            [readOnly] = False
        Else
            ' Example: Id 42 gives "Id42" when containerId is 0, and "CT7XId42" when containerId
            ' is 7.
            If containerId = 0 Then
                sourceElementId = "Id" & Id
            Else
                sourceElementId = "CT" & containerId & "XId" & Me.Id
            End If
            ' An empty or "false" (any case) lock falls back to `IsReadOnly`; any other value
            ' forces read-only.
            If Me.Properties("locked").Value = "" OrElse Me.Properties("locked").Value.ToLower = "false" Then
                [readOnly] = Me.IsReadOnly
            Else
                [readOnly] = True
            End If
        End If
        mSourceElementId = sourceElementId
        ' The theme tree is queried from the database on every call; it is not cached.
        Dim objTree As Tree = GetThemes(Me.LanguageCode)
        Dim sb As StringBuilder = Tree.BuildTree(objTree, Me.CurrentThemeIds, sourceElementId, [readOnly])
        Return sb.ToString
    End Function

    Private Function GetThemes(ByVal languageId As Integer) As Tree
        Dim objTheme As New Tree
        Dim dr As SqlDataReader = Nothing
        Try
            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@LanguageId", SqlDbType.Int)
            params(0).Value = languageId
            params(1) = New SqlParameter("@ParentThemeId", SqlDbType.Int)
            params(1).Value = 0
            dr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_GetThemes", params)
            While dr.Read
                Dim parentId As Int32 = dr.GetInt32(dr.GetOrdinal("ParentId"))
                Dim themeId As Int32 = dr.GetInt32(dr.GetOrdinal("ThemeId"))
                Dim themeGer As String = dr.GetString(dr.GetOrdinal("Theme"))
                Dim level As Int32 = dr.GetInt32(dr.GetOrdinal("Level"))
                ' Rows with parent id 0 or below become roots. Any other row attaches to its
                ' parent as found in the tree built so far, so a row whose parent has not been
                ' read yet is dropped. The procedure must therefore return parents before their
                ' children.
                If parentId <= 0 Then
                    objTheme.AddChild(parentId, themeId, themeGer, level)
                Else
                    Dim objParent As Tree = Tree.GetParent(objTheme, parentId)
                    If objParent IsNot Nothing Then
                        objParent.AddChild(parentId, themeId, themeGer, level)
                    End If
                End If
            End While
        Finally
            ' The Finally block closes the reader even when a column read throws, for example on a
            ' NULL value.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return objTheme
    End Function


    Public Function RenderScript() As String
        Dim sb As New StringBuilder

        sb.AppendLine("<script language=""javascript"">")
        sb.AppendLine("$(document).ready(function () {")
        ' The braces are passed as format arguments so the JavaScript object literal does not
        ' clash with format placeholders. Example: id "Id42" gives "var Id42_Tree = new InsTree({
        ' HidSourceEId: 'Id42' });".
        sb.AppendLine(String.Format("var {1}_Tree = new InsTree({0} HidSourceEId: '{1}' {2});", "{", mSourceElementId, "}"))
        sb.AppendLine(String.Format("{0}_Tree.Init();", mSourceElementId))
        sb.AppendLine("});")
        sb.AppendLine("</script>")

        Return sb.ToString
    End Function

End Class
