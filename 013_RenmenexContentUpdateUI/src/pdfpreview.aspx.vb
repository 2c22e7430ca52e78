Imports Renmenex.ContentUpdate
Imports Renmenex.Utility
Imports System.IO

Public Class PdfPreview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Results of Page_Load: file name, document store id as text, viewer path and page count;
    ''' objFileId holds the parsed id query value.
    ''' </summary>
    Public filename As String
    Public docid As String
    Public pathTo As String
    Public totalPages As Integer
    Public objFileId As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This local File shadows the docid field, which is reached only as Me.docid.
        Dim docid As New File
        If Not String.IsNullOrEmpty(Request.QueryString("id")) Then
            ' A non-numeric id leaves objFileId at 0, and the file load below is skipped.
            Integer.TryParse(Request.QueryString("id"), objFileId)
        End If

        Dim languageId As Integer
        If Not String.IsNullOrEmpty(Request.QueryString("langid")) Then
            Integer.TryParse(Request.QueryString("langid"), languageId)
        End If

        docid.LanguageCode = languageId
        If objFileId <> 0 Then
            docid.Load(objFileId)
            Dim cubFile As CubFile = docid.GetCubFile()
            Me.docid = cubFile.Fk_DocumentStore_id.ToString
        End If

        Me.filename = docid.FileName
        Dim fi As New System.IO.FileInfo(docid.PathInfo.LocalPath)
        ' And binds tighter than Or: the branch runs when filestore is '1', or when it is empty
        ' and the FileStore setting is 'db'.
        If docid.Properties("filestore").Value = "1" Or docid.Properties("filestore").Value = "" And GetSettingValue("FileStore") = "db" Then
            Me.pathTo = "../" & GetSettingValue("PDF_FileStore_Output") & docid.Properties("TemplatePath").Value & fi.Name.Replace(".pdf", "")
            ' For example '../' & 'out/' & '/tpl/' & 'report' gives '../out//tpl/report',
            ' collapsed here to '../out/tpl/report'.
            Me.pathTo = Me.pathTo.Replace("//", "/")
        Else
            Me.pathTo = docid.Properties("TemplatePath").Value & fi.Name.Replace(".pdf", "")
        End If

        If Me.docid <> 0 And ((docid.Properties("PDFOutputStore").Value = "" And GetSettingValue("PDFOutputStore") = "1") Or docid.Properties("PDFOutputStore").Value = "1") Then
            ' The page's own URL is reused for the content handler, e.g.
            ' '.../pdfpreview.aspx?id=5' becomes '.../pdfcontent.ashx?id=5'.
            Me.pathTo = Request.Url.AbsoluteUri.Replace("pdfpreview.aspx", "pdfcontent.ashx")

            Me.totalPages = UtilFile.GetPdfTotalPages(Me.docid)
        Else
            Try
                ' Otherwise pages are counted as .swf files in a swf folder beside the PDF, e.g.
                ' C:\d\a.pdf gives C:\d\a\swf\; a missing folder or any error leaves 0.
                Dim dir As New DirectoryInfo(fi.FullName.Replace(".pdf", "") & "\swf\")
                If dir.Exists Then
                    Dim files As FileInfo() = dir.GetFiles("*.swf")
                    Me.totalPages = files.Length
                End If
            Catch ex As Exception
                Me.totalPages = 0
            End Try
        End If

    End Sub

End Class
