Imports System.IO
Imports System.Web
Public Class a
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Dim savePath As String = "C:\temp\"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
    End Sub

    Sub Upload_Click(ByVal source As Object, ByVal e As EventArgs)
        If Not (uploadedFile.PostedFile Is Nothing) Then
            Try
                Dim postedFile As HttpPostedFile = uploadedFile.PostedFile
                Dim fileName As String = Path.GetFileName(postedFile.FileName)
                Dim contentType As String = postedFile.ContentType
                Dim fileSize As Integer = postedFile.ContentLength

                postedFile.SaveAs(savePath + fileName)

                message.Text = HttpUtility.HtmlEncode(postedFile.FileName) & " uploaded<br>" + "content type: " & HttpUtility.HtmlEncode(contentType) & "<br>" + "content length: " & fileSize.ToString
            Catch exc As Exception
                message.Text = "Failed uploading file"
            End Try
        End If

        message.Text &= HttpUtility.HtmlEncode(Text1.Text) & HttpUtility.HtmlEncode(imageid.Value)

    End Sub
End Class
