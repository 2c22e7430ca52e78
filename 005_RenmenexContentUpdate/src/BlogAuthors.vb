' Reads the blog authors for one language into BlogPage objects, which here only hold author
' fields. Callers set LanguageId, then LoadAllAuthors passes it to LoadAllAuthor. That method runs
' udsp_BLOG_GetBlogAuthors and copies each row's named columns into a new entry, skipping null
' columns.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text


Public Class BlogAuthors

    Public Sub New()

    End Sub

    Public Function LoadAllAuthors() As List(Of BlogPage)
        Return LoadAllAuthor(_LanguageId)
    End Function

    ''' <summary>
    ''' Held as a string and parsed only when authors are loaded.
    ''' </summary>
    Private _LanguageId As String
    Public Property LanguageId() As String
        Get
            Return _LanguageId
        End Get
        Set(ByVal value As String)
            _LanguageId = value
        End Set
    End Property


#Region "Load All Authors"

    Private Function LoadAllAuthor(ByVal langId As String) As List(Of BlogPage)

        Dim blogs As New List(Of BlogPage)

        Dim id As Integer
        ' A missing or non-numeric LanguageId leaves id at 0, so values such as "abc" or Nothing
        ' both query language 0.
        Integer.TryParse(langId, id)

        Dim sqlParams(0) As SqlParameter
        sqlParams(0) = New SqlParameter("@LanguageId", SqlDbType.Int)
        sqlParams(0).Value = id

        Using rdr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString,
                                                     CommandType.StoredProcedure,
                                                     "udsp_BLOG_GetBlogAuthors", sqlParams)

            ' With no rows the result is an empty list, never Nothing; the Using block disposes
            ' the reader on every path.
            If rdr IsNot Nothing Then
                If rdr.HasRows Then
                    While rdr.Read()
                        ' Each row gets a fresh BlogPage whose string properties start as
                        ' String.Empty, so a null column leaves that field empty rather than
                        ' Nothing.
                        Dim b As New BlogPage


                        ' GetOrdinal throws if the procedure stops returning any of these named
                        ' columns, and GetString expects each column to hold a string type.
                        If Not rdr.IsDBNull(rdr.GetOrdinal("Author")) Then
                            b.Author = rdr.GetString(rdr.GetOrdinal("Author"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("Function")) Then
                            b.BlogFunction = rdr.GetString(rdr.GetOrdinal("Function"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("Description")) Then
                            b.BlogDescription = rdr.GetString(rdr.GetOrdinal("Description"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("AuthorImageSmall")) Then
                            b.AuthorImageSmall = rdr.GetString(rdr.GetOrdinal("AuthorImageSmall"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("AuthorImageBig")) Then
                            b.AuthorImageBig = rdr.GetString(rdr.GetOrdinal("AuthorImageBig"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("Email")) Then
                            b.Email = rdr.GetString(rdr.GetOrdinal("Email"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("Phone")) Then
                            b.Phone = rdr.GetString(rdr.GetOrdinal("Phone"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("TemplateAuthorImageSmall")) Then
                            b.TemplateAuthorImageSmall = rdr.GetString(rdr.GetOrdinal("TemplateAuthorImageSmall"))
                        End If

                        If Not rdr.IsDBNull(rdr.GetOrdinal("TemplateAuthorImageBig")) Then
                            b.TemplateAuthorImageBig = rdr.GetString(rdr.GetOrdinal("TemplateAuthorImageBig"))
                        End If

                        blogs.Add(b)
                    End While
                End If
            End If
        End Using

        Return blogs
    End Function
#End Region


End Class
