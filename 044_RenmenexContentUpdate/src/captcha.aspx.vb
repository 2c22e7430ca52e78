Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web

''' <summary>
''' The captcha image that 005's Question writes into a form's captcha field (captcha.aspx beside the form's action, the
''' browser's key as uk) and that 019's captcha rows show: a random code, kept under the key (UtilCaptcha) and in the
''' session (CUCaptchaText, which 019's checks read), drawn as a PNG. A key already kept is drawn with its code again.
''' </summary>
Public Class Captcha
    Inherits System.Web.UI.Page

    Private Const Chars As String = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim key As String = Request.QueryString("uk")
        Dim code As String = If(String.IsNullOrEmpty(key), "", UtilCaptcha.GetCaptcha(key))
        Dim rnd As New Random()
        If code = "" Then
            For i As Integer = 1 To 5
                code &= Chars(rnd.Next(Chars.Length))
            Next
            If Not String.IsNullOrEmpty(key) Then UtilCaptcha.SetCaptcha(key, code)
        End If
        Session("CUCaptchaText") = code

        ' light lines across, then each character in its own cell of 21 pixels
        Using bmp As New Bitmap(120, 40), g As Graphics = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericMonospace, 20, FontStyle.Bold), png As New MemoryStream()
            g.Clear(Color.WhiteSmoke)
            For i As Integer = 1 To 6
                g.DrawLine(Pens.Silver, rnd.Next(120), rnd.Next(40), rnd.Next(120), rnd.Next(40))
            Next
            For i As Integer = 0 To code.Length - 1
                g.DrawString(code(i), font, Brushes.DarkSlateGray, 6 + i * 21, 4)
            Next
            bmp.Save(png, ImageFormat.Png)
            Response.ContentType = "image/png"
            Response.Cache.SetCacheability(HttpCacheability.NoCache)
            png.WriteTo(Response.OutputStream)
        End Using
    End Sub

End Class
