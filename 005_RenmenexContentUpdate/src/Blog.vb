' Loads a blog's overview rows through a stored procedure and keeps them for later reads through
' OverviewTable.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web
Imports HtmlAgilityPack

Public Class Blog
    Inherits Web

    Private mOverviewTable As DataTable

    Public ReadOnly Property OverviewTable() As DataTable
        Get
            Return mOverviewTable
        End Get
    End Property

    Public Sub LoadEntryUrl(ByVal languageId As Integer)

        Dim pa(2) As SqlParameter
        '@ObjWebPublishId
        pa(0) = New SqlParameter("@ObjWebPublishId", SqlDbType.Int)
        pa(0).Value = Id
        '@Total
        pa(1) = New SqlParameter("@Total", SqlDbType.Int)
        pa(1).Value = 0
        '@LanguageId
        pa(2) = New SqlParameter("@LanguageId", SqlDbType.Int)
        pa(2).Value = languageId
        'execute stored procedure
        Dim ds As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString,
                                                     CommandType.StoredProcedure,
                                                     "udsp_BLOG_GetBlogOverview",
                                                     pa)
        ' Only the first result table is kept. When no table comes back, OverviewTable keeps its
        ' previous value, which is Nothing before any successful load.
        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then

            mOverviewTable = ds.Tables(0)

        End If

    End Sub

End Class
