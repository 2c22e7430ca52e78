' Extends Page with blog fields for one blog page, and also serves as the record type that
' BlogAuthors fills with author rows. Load first runs the base Load for the object. LoadBlogData
' then queries udsp_BLOG_GetBlogPageData with the Id and LanguageCode the object holds at that
' point and copies the first row into the properties. Every property starts at a non-null default,
' so unset or null columns read as String.Empty or Date.MinValue.
Imports System.Text
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports HtmlAgilityPack


Public Class BlogPage
    Inherits Page
    ''' <summary>
    ''' Creates an empty instance without touching the database; BlogAuthors relies on this to build
    ''' author entries.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Load Blog Properties
    ''' </summary>
    ''' <param name="objectId">Blog Page ObjectId</param>
    ''' <remarks></remarks>
    Public Overloads Sub Load(ByVal objectId As Integer)
        ' Order matters: the base Load runs first, and LoadBlogData then uses the object's Id
        ' rather than objectId, so it sees whatever the base Load left there.
        Load(objectId, "", 0, False, Date.MinValue, Date.MinValue)
        LoadBlogData(Id)
    End Sub


#Region "Properties"

    ''' <summary>
    ''' Date.MinValue marks that no blog date was loaded; callers can test for it, since the
    ''' property is never Nothing.
    ''' </summary>
    Dim _DateOfBlog As Date = Date.MinValue
    Public Property DateOfBlog As Date
        Get
            Return _DateOfBlog
        End Get
        Set(ByVal value As Date)
            _DateOfBlog = value
        End Set
    End Property

    ''' <summary>
    ''' The string properties below all start as String.Empty, so reading them never yields Nothing
    ''' unless a caller assigns it.
    ''' </summary>
    Dim _Author As String = String.Empty
    Public Property Author As String
        Get
            Return _Author
        End Get
        Set(ByVal value As String)
            _Author = value
        End Set
    End Property

    Dim _Tags As String = String.Empty
    Public Property Tags As String
        Get
            Return _Tags
        End Get
        Set(ByVal value As String)
            _Tags = value
        End Set
    End Property

    Dim _Themes As String = String.Empty
    Public Property Themes As String
        Get
            Return _Themes
        End Get
        Set(ByVal value As String)
            _Themes = value
        End Set
    End Property

    Dim _BlogFunction As String = String.Empty
    Public Property BlogFunction As String
        Get
            Return _BlogFunction
        End Get
        Set(ByVal value As String)
            _BlogFunction = value
        End Set
    End Property

    Dim _BlogDescription As String = String.Empty
    Public Property BlogDescription As String
        Get
            Return _BlogDescription
        End Get
        Set(ByVal value As String)
            _BlogDescription = value
        End Set
    End Property


    Dim _AuthorImageSmall As String = String.Empty
    Public Property AuthorImageSmall As String
        Get
            Return _AuthorImageSmall
        End Get
        Set(ByVal value As String)
            _AuthorImageSmall = value
        End Set
    End Property

    Dim _AuthorImageBig As String = String.Empty
    Public Property AuthorImageBig As String
        Get
            Return _AuthorImageBig
        End Get
        Set(ByVal value As String)
            _AuthorImageBig = value
        End Set
    End Property

    Dim _Email As String = String.Empty
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

    Dim _Phone As String = String.Empty
    Public Property Phone As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)
            _Phone = value
        End Set
    End Property


    ''' <summary>
    ''' The template images come from their own columns, separate from AuthorImageSmall and
    ''' AuthorImageBig; this class does not choose between the two pairs.
    ''' </summary>
    Dim _TemplateAuthorImageSmall As String = String.Empty
    Public Property TemplateAuthorImageSmall As String
        Get
            Return _TemplateAuthorImageSmall
        End Get
        Set(ByVal value As String)
            _TemplateAuthorImageSmall = value
        End Set
    End Property

    Dim _TemplateAuthorImageBig As String = String.Empty
    Public Property TemplateAuthorImageBig As String
        Get
            Return _TemplateAuthorImageBig
        End Get
        Set(ByVal value As String)
            _TemplateAuthorImageBig = value
        End Set
    End Property



#End Region


    Private Sub LoadBlogData(ByVal id As Integer)

        Dim sqlParams(1) As SqlParameter
        sqlParams(0) = New SqlParameter("@ObjBlogPageId", SqlDbType.Int)
        ' Parameters are taken from the object's Id and LanguageCode, and the latter is bound to
        ' the Int parameter @LanguageId.
        sqlParams(0).Value = Me.Id
        sqlParams(1) = New SqlParameter("@LanguageId", SqlDbType.Int)
        sqlParams(1).Value = Me.LanguageCode


        Using rdr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString,
                                                     CommandType.StoredProcedure,
                                                     "udsp_BLOG_GetBlogPageData",
                                                     sqlParams)

            If rdr IsNot Nothing Then
                ' Only the first row is read. With no rows, every property keeps its earlier
                ' value, which after construction is its default.
                If rdr.HasRows AndAlso rdr.Read() Then

                    'BlogDateTime
                    If Not rdr.IsDBNull(rdr.GetOrdinal("BlogDateTime")) Then
                        ' GetDateTime requires a date/time column, just as GetString below
                        ' requires string columns.
                        Me.DateOfBlog = rdr.GetDateTime(rdr.GetOrdinal("BlogDateTime"))
                    End If


                    'Author
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Author")) Then
                        Me.Author = rdr.GetString(rdr.GetOrdinal("Author"))
                    End If


                    'Tags
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Tags")) Then
                        Me.Tags = rdr.GetString(rdr.GetOrdinal("Tags"))
                    End If

                    'Themes
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Themes")) Then
                        Me.Themes = rdr.GetString(rdr.GetOrdinal("Themes"))
                    End If

                    'Function
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Function")) Then
                        Me.BlogFunction = rdr.GetString(rdr.GetOrdinal("Function"))
                    End If

                    'Description
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Description")) Then
                        Me.BlogDescription = rdr.GetString(rdr.GetOrdinal("Description"))
                    End If

                    'AuthorImageSmall
                    If Not rdr.IsDBNull(rdr.GetOrdinal("AuthorImageSmall")) Then
                        Me.AuthorImageSmall = rdr.GetString(rdr.GetOrdinal("AuthorImageSmall"))
                    End If

                    'AuthorImageBig
                    If Not rdr.IsDBNull(rdr.GetOrdinal("AuthorImageBig")) Then
                        Me.AuthorImageBig = rdr.GetString(rdr.GetOrdinal("AuthorImageBig"))
                    End If

                    'Email
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Email")) Then
                        Me.Email = rdr.GetString(rdr.GetOrdinal("Email"))
                    End If

                    'Phone
                    If Not rdr.IsDBNull(rdr.GetOrdinal("Phone")) Then
                        Me.Phone = rdr.GetString(rdr.GetOrdinal("Phone"))
                    End If


                    'TemplateAuthorImageSmall
                    If Not rdr.IsDBNull(rdr.GetOrdinal("TemplateAuthorImageSmall")) Then
                        Me.TemplateAuthorImageSmall = rdr.GetString(rdr.GetOrdinal("TemplateAuthorImageSmall"))
                    End If

                    'TemplateAuthorImageBig
                    If Not rdr.IsDBNull(rdr.GetOrdinal("TemplateAuthorImageBig")) Then
                        Me.TemplateAuthorImageBig = rdr.GetString(rdr.GetOrdinal("TemplateAuthorImageBig"))
                    End If

                End If


            End If
        End Using


    End Sub


End Class
