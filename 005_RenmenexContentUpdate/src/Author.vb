' Renders a blog author picker as an HTML select for an object's edit form and looks up the data
' it needs. MaskBox derives the field name and read-only state, then asks
' CheckAllowInitSelectedAuthor whether this container may preselect an author. When the stored
' Value is empty, it falls back to the current contact's author from GetAuthorIdByContact. Each
' row of udsp_BLOG_GetAuthors becomes an option, and the one equal to the value is marked
' selected.
Imports System.Text
Imports System.Web
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Author
    Inherits Obj

    Private mValue As String
    Private mProp As New CUProperty

    ''' <summary>
    ''' Clears the held value before the base class unloads its own state.
    ''' </summary>
    Public Overrides Sub Unload()
        mValue = ""
        MyBase.Unload()
    End Sub

    ''' <summary>
    ''' Passes an empty name, so the field name is derived and the lock rules apply.
    ''' </summary>
    Public Overridable Function MaskBox(ByVal containerId As Integer) As String
        Return MaskBox(containerId, "")
    End Function

    Public Overridable Function MaskBox(ByVal containerId As Integer, ByVal name As String) As String
        Dim n As String
        Dim ro As Boolean 'readonly
        ' An explicit name yields an editable field whatever the locked property says. Otherwise
        ' the name is derived: containerId 5 and Id 12 give CT5XId12, and containerId 0 gives
        ' Id12.
        If name <> "" Then
            n = name
            ro = False
        Else
            If containerId = 0 Then
                n = "Id" & Id.ToString
            Else
                n = "CT" & containerId.ToString & "XId" & Id.ToString
            End If
            ' An empty locked value, or "false" in any case, defers to IsReadOnly; any other
            ' value, such as "true", forces read-only.
            If Properties.Item("locked").Value = "" OrElse Properties.Item("locked").Value.ToLower = "false" Then
                ro = IsReadOnly
            Else
                ro = True
            End If
        End If

        Dim s_ro As String = ""
        ' Wenn ReadOnly generiere entsprechende Anweisung
        If ro Then s_ro = "disabled=""disabled"""

        Dim value As String = Properties.Item("Value").Value

        'Check if Load autors on backend is allowed...
        Dim allowInitAuthor As Boolean = False
        allowInitAuthor = CheckAllowInitSelectedAuthor(containerId, CUClass.BlogPage)
        Dim rd As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, _
                                                                    CommandType.Text, "udsp_BLOG_GetAuthors")
        Try
        ' The contact default applies only when preselection is allowed and no value is stored. A
        ' contact without a visible author leaves value as Nothing, which VB compares like an
        ' empty string.
        If allowInitAuthor And String.IsNullOrEmpty(value) Then
            Dim contID As String = Identity.ContactId.ToString
            value = GetAuthorIdByContact(contID)
        End If

        Dim sb As New StringBuilder()
        sb.AppendLine(String.Format("<select name=""{0}"" {1}>", n, s_ro))
        sb.AppendLine("<option value=""""></option>")
        While rd.Read
            Dim authorId As String = rd.Item(0).ToString
            Dim authorName As String = rd.Item(1).ToString
            ' An exact string match on the first column decides the selected option.
            Dim selected As String = IIf(value = authorId, "selected=""selected""", "")
            sb.AppendLine(String.Format("<option value=""{0}"" {2}>{1}</option>", HttpUtility.HtmlEncode(authorId), HttpUtility.HtmlEncode(authorName), selected))
        End While
        sb.AppendLine(String.Format("</select>"))
        Return sb.ToString
        Finally
            ' Closing in Finally releases the reader even when building the markup throws.
            rd.Close()
        End Try
    End Function

    'check if page state is approved or online to get a default value for selected authors
    Private Function CheckAllowInitSelectedAuthor(ByVal containerId As Integer, ByVal blogPageClassId As Integer) As Boolean
        ' Returns True only when the procedure yields a count above zero; a null result or any
        ' exception leaves the count at 0 and so gives False.
        Dim allowed As Boolean = False
        'Check if Load autors on backend is allowed...

        Dim resultCount As Integer = 0

        Dim sqlParams(1) As SqlParameter
        sqlParams(0) = New SqlParameter("@AuthorContainerId", SqlDbType.Int)
        sqlParams(0).Value = containerId
        sqlParams(1) = New SqlParameter("@BlogPageClassId", SqlDbType.Int)
        sqlParams(1).Value = blogPageClassId

        Try
            Dim count = SqlHelper.ExecuteScalar(Utility.ConnString,
                                                    CommandType.StoredProcedure,
                                                    "udsp_BLOG_CheckAllowInitSelectedAuthor_ByContainerId",
                                                    sqlParams)

            If count IsNot Nothing Then
                resultCount = Convert.ToInt32(count)
            End If
        Catch ex As Exception
            'well...
        End Try

        If resultCount > 0 Then allowed = True

        Return allowed
    End Function

    ''' <summary>
    ''' Returns the id of one non-hidden author linked to the contact, or Nothing when no row
    ''' matches; a null id column would come back as an empty string.
    ''' </summary>
    Private Function GetAuthorIdByContact(ByVal contID As String) As String
        Dim sqlquery As String = "SELECT TOP 1 BLOG_Base_Author_Id FROM BLOG_Base_Author WHERE hide = 0 AND fk_contact_id = @ContactId"
        Dim authorID = SqlHelper.ExecuteScalar(Utility.ConnString,
                                                   CommandType.Text,
                                                   sqlquery,
                                                   New SqlParameter("@ContactId", contID))

        If authorID IsNot Nothing Then
            Return authorID.ToString
        End If

        Return Nothing
    End Function

End Class
