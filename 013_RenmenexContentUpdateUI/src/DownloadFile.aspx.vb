Imports System.IO
Imports System.Web
Imports Microsoft.Win32

''' <summary>
''' Streams a file named in the query string to the browser as an attachment.
''' </summary>
Public Class DownloadFile
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing filename ends the page with no output.
        Dim file As String = IIf(Request.QueryString("filename") <> Nothing, Request.QueryString("filename"), "")
        If file = "" Then
            Exit Sub
        End If
        ' With encode=1 the filename arrives Base64-encoded and is decoded by
        ' Utility.Base64Decode2.
        If Request.QueryString("encode") = "1" Then file = Utility.Base64Decode2(file)
        Dim fi As FileInfo = New FileInfo(file)
        ' The file is sent only if it exists under the application root or one of the two
        ' configured folders; otherwise the response ends empty.
        If fi.Exists AndAlso IsInFolder(file, Server.MapPath("~/"), Utility.GetSettingValue("CUPublicPath"), Utility.GetSettingValue("ToolPath")) Then
            Dim length As Long = fi.Length
            Response.ClearContent()
            Response.ContentType = MimeType(Path.GetExtension(file))
            Response.AddHeader("Content-Disposition", String.Format("attachment; filename = {0}", System.IO.Path.GetFileName(file)))
            ' "F0" writes the byte count without decimals.
            Response.AddHeader("Content-Length", length.ToString("F0"))
            Response.TransmitFile(file)
            Response.End()
        Else
            Response.End()
        End If
    End Sub

    ''' <summary>Whether file lies inside one of the folders (empty ones skipped).</summary>
    Public Shared Function IsInFolder(ByVal file As String, ByVal ParamArray folders As String()) As Boolean
        For Each folder As String In folders
            ' Each folder is made absolute and given exactly one trailing separator, so C:\a
            ' matches C:\a\x but not C:\ab\x.
            If folder <> "" AndAlso Path.GetFullPath(file).StartsWith(Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Looks up the extension's "Content Type" value in the Windows registry and falls back to
    ''' application/octet-stream for empty or unregistered extensions.
    ''' </summary>
    Public Shared Function MimeType(ByVal Extension As String) As String
        Dim mime As String = "application/octet-stream"
        If String.IsNullOrEmpty(Extension) Then Return mime
        Dim ext As String = Extension.ToLower()
        Dim rk As RegistryKey = Registry.ClassesRoot.OpenSubKey(ext)
        If rk IsNot Nothing AndAlso rk.GetValue("Content Type") IsNot Nothing Then
            mime = rk.GetValue("Content Type").ToString()
        End If
        If rk IsNot Nothing Then rk.Close()
        Return mime
    End Function

End Class
