' Shared database helpers for product publishing: stored-procedure lookups for product files,
' certificate images and configuration images, a general-setting reader, and string helpers for a
' language folder and resized image names. Each dataset helper returns the first result table, or
' a new empty table when no result set comes back. OnStart only writes a debug message, so running
' this class as a task changes nothing.
Imports System.IO
Imports System.Collections.Generic
Imports Renmenex.Utility.Utility
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class ProductData
    Inherits ProcessBase
    Public Overrides Sub OnStart()
        WriteMessageDebug("Do nothing: ProductData")
    End Sub

    ''' <summary>
    ''' Lists a product's files of the given type name for publishing.
    ''' </summary>
    Public Shared Function GetFileByProduct(ByVal productId As Integer, ByVal fileType As String) As DataTable
        Dim listParam(1) As SqlParameter
        listParam(0) = New SqlParameter("@productId", SqlDbType.Int)
        listParam(0).Value = productId
        listParam(1) = New SqlParameter("@TypeName", SqlDbType.NVarChar)
        listParam(1).Value = fileType
        Dim dsFile As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure,
                                                         "udsp_PROD_base_Product_GetAllFile_Publish", listParam)
        If dsFile IsNot Nothing AndAlso dsFile.Tables.Count > 0 Then
            Return dsFile.Tables(0)
        Else
            Return New DataTable()
        End If
    End Function
    Public Shared Function GetProdSetting(ByVal settingKey As String) As String
        Dim query As String = "SELECT Setting_Value FROM PROD_Code_GeneralSettings WHERE Setting_Key = @SettingKey"
        Dim param(1) As SqlParameter
        param(0) = New SqlParameter("@SettingKey", SqlDbType.NVarChar)
        param(0).Value = settingKey
        ' ExecuteScalar returns Nothing when no row matches the key, which becomes an empty
        ' string.
        Dim value = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, query, param)
        If Not value Is Nothing Then
            Return value.ToString
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns the second-to-last slash-separated segment; "/img/en/" splits into "", "img", "en",
    ''' "" and so gives "en".
    ''' </summary>
    Public Shared Function GetLangFolder(ByVal path As String) As String
        If String.IsNullOrEmpty(path) Then Return ""

        Dim aResult = path.Split("/"c)
        Return aResult(aResult.Length - 2)
    End Function

    ''' <summary>
    ''' The original name comes first, then three size variants; "photo.jpg" gives photo.jpg,
    ''' photo_Img_Small.jpg, photo_Img_Medium.jpg and photo_Img_Large.jpg. A name without an
    ''' extension just gets the suffixes.
    ''' </summary>
    Public Shared Function GetAllImageSize(ByVal originFileName As String) As List(Of String)
        Dim lSizes As List(Of String) = New List(Of String)
        lSizes.Add(originFileName)

        Dim extension = Path.GetExtension(originFileName)

        Dim aSuffixSize = {"Img_Small", "Img_Medium", "Img_Large"}
        Dim nameOfImageWithoutExtension = originFileName.Substring(0, originFileName.Length - (extension.Length))

        For Each suffix In aSuffixSize
            lSizes.Add($"{nameOfImageWithoutExtension}_{suffix}{extension}")
        Next
        Return lSizes
    End Function

    ''' <summary>
    ''' Same pattern with Config_ suffixes; "a.png" gives a.png, a_Config_Img_Small.png,
    ''' a_Config_Img_Medium.png and a_Config_Img_Large.png.
    ''' </summary>
    Public Shared Function GetAllConfigImageSize(ByVal originFileName As String) As List(Of String)
        Dim lSizes As List(Of String) = New List(Of String)
        lSizes.Add(originFileName)

        Dim extension = Path.GetExtension(originFileName)

        Dim aSuffixSize = {"Config_Img_Small", "Config_Img_Medium", "Config_Img_Large"}
        Dim nameOfImageWithoutExtension = originFileName.Substring(0, originFileName.Length - (extension.Length))

        For Each suffix In aSuffixSize
            lSizes.Add($"{nameOfImageWithoutExtension}_{suffix}{extension}")
        Next
        Return lSizes
    End Function

    ''' <summary>
    ''' Certificate list for a base product in one language.
    ''' </summary>
    Public Shared Function GetCertImage(ByVal productId As Integer, ByVal languageId As Integer) As DataTable
        Dim listParam(1) As SqlParameter
        listParam(0) = New SqlParameter("@BaseProductId", SqlDbType.Int)
        listParam(0).Value = productId

        listParam(1) = New SqlParameter("@LanguageId ", SqlDbType.Int)
        listParam(1).Value = languageId

        Dim ds As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.
            StoredProcedure, "udsp_PROD_Select_Product_Certificate_List", listParam)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            Return ds.Tables(0)
        End If
        Return New DataTable
    End Function

    Public Shared Function GetConfigImage(ByVal productId As Integer, ByVal languageId As Integer) As DataTable
        Dim listParam(1) As SqlParameter
        listParam(0) = New SqlParameter("@productId", SqlDbType.Int)
        listParam(0).Value = productId
        listParam(1) = New SqlParameter("@langId ", SqlDbType.Int)
        listParam(1).Value = languageId
        ' An empty table is returned when no result set comes back; database errors are rethrown.
        Try
            Dim ds As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString,
                CommandType.StoredProcedure, "udsp_PROD_Get_Product_Configuration_Detail", listParam)

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                Return ds.Tables(0)
            End If
        Catch ex As Exception
            Throw

        End Try
        Return New DataTable
    End Function

    ''' <summary>
    ''' Same lookup as GetFileByProduct but for files to delete, with hide passed to the procedure
    ''' as a bit.
    ''' </summary>
    Public Shared Function GetFileDeleteProduct(ByVal productId As Integer, ByVal fileType As String, ByVal hide As Boolean) _
        As DataTable
        Dim listParam(2) As SqlParameter
        listParam(0) = New SqlParameter("@productId", SqlDbType.Int)
        listParam(0).Value = productId
        listParam(1) = New SqlParameter("@TypeName", SqlDbType.NVarChar)
        listParam(1).Value = fileType
        listParam(2) = New SqlParameter("@hide", SqlDbType.Bit)
        listParam(2).Value = hide
        Dim dsFile As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure,
                                                         "udsp_PROD_base_Product_GetAllFile_Delete", listParam)
        If dsFile IsNot Nothing AndAlso dsFile.Tables.Count > 0 Then
            Return dsFile.Tables(0)
        Else
            Return New DataTable()
        End If
    End Function
End Class
