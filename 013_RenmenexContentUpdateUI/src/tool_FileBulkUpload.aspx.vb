Imports System
Imports System.Text
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data
Imports Microsoft
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling


Partial Public Class tool_FileBulkUpload
	Inherits System.Web.UI.Page

	''' <summary>
	''' Sets up a bulk upload page on its first request only. It reads the page hierarchy from the
	''' path parameter and builds a close button that returns to page.aspx. It also builds
	''' strFlashVars, lines of "name: value" that give the uploader its target URL, localized labels
	''' and size limit. Postbacks do nothing.
	''' </summary>
	Dim MaskLanguage As String
	Dim CULabelling As Renmenex.Labelling.Labelling
    Dim categories As New FileCategories
    Public strFlashVars As String

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		If (Not IsPostBack) Then
			' path has the form "child-parent": for 5-12, parentID is 12 and childID is 5; a value
			' without a hyphen makes index 1 fail.
			Dim parentID As String = Request.QueryString("path").Split("-")(1).ToString()
			Dim childID As String = Request.QueryString("path").Split("-")(0).ToString()

			Dim templateID As String = "0"
			Dim curObjID As String = Request.QueryString("page_id").ToString()

			Dim rnd As New Random()
			' A random number below 99999999, passed as bulkid to the upload handler.
			Dim sessionID As String = rnd.Next(99999999).ToString()

			MaskLanguage = "0"
			Try
				MaskLanguage = Identity.UILanguageId
			Catch
			End Try
			CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)
			Dim closeUrl As String = "page.aspx?parent_id=" + HttpUtility.UrlEncode(parentID) + "&page_id=" + HttpUtility.UrlEncode(curObjID) + "&WebID=" + HttpUtility.UrlEncode(Request.QueryString("webid")) + "&lang=" + HttpUtility.UrlEncode(Request.QueryString("lang")) + "&mode=0&Path=" + HttpUtility.UrlEncode(curObjID) + "-" + HttpUtility.UrlEncode(childID)
			' The URL is JavaScript-encoded for the string literal and then attribute-encoded,
			' because that literal sits inside an onclick attribute.
			CloseButtonLiteral.Text = "<button onclick=""closeBulkWindow('" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(closeUrl)) + "');"">" + CULabelling.getString("Close2Button") + "</button>"

			Dim webID As String
			Dim CUObj As Obj = New Obj
			Dim OSet As New ObjectSet
			Dim categoryNames(1) As String

			MaskLanguage = "0"
			Try
				MaskLanguage = Identity.UILanguageId
			Catch
			End Try
			CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)
			webID = (Request.QueryString("webid"))

			Dim maxFileSizeBytes As String = "MaxFileSizeInBytes"
			' Mode 1 selects the image size limit instead of the file limit.
			If Request.QueryString("mode") = "1" Then
				maxFileSizeBytes = "MaxImageSizeInBytes"
			End If
			Dim maxFileSizeAsString As String = (Utility.GetSettingValue(maxFileSizeBytes))
			If String.IsNullOrEmpty(maxFileSizeAsString) Then
				' Retries with the key names ending in "InByte"; if that value is empty too, the
				' limit becomes 1024000 bytes.
				maxFileSizeBytes = "MaxFileSizeInByte"
				If Request.QueryString("mode") = "1" Then
					maxFileSizeBytes = "MaxImageSizeInByte"
				End If
				maxFileSizeAsString = (Utility.GetSettingValue(maxFileSizeBytes))
			End If

			If String.IsNullOrEmpty(maxFileSizeAsString) Then
				maxFileSizeAsString = "1024000"
			End If

			Dim authCookie As String = If(Request.Cookies(FormsAuthentication.FormsCookieName) Is Nothing, String.Empty, Request.Cookies(FormsAuthentication.FormsCookieName).Value)
			Dim aspSessionID As String = Session.SessionID
			' The %26 sequences are encoded ampersands, so these parameters stay inside the one
			' uploadUrl value; the session id and the forms-authentication cookie value (an empty
			' string when there is no cookie) travel in the upload URL.
			Dim paramString = String.Format("%26ASPSESSID={0}%26AUTHID={1}%26", aspSessionID, authCookie)
			strFlashVars = ("uploadUrl: ""bulkuploadhandler.aspx?lang=" + HttpUtility.JavaScriptStringEncode(Request.QueryString("lang"))) & paramString & "%26listid=" & HttpUtility.JavaScriptStringEncode(Request.QueryString("listid")) & "%26mode=" & HttpUtility.JavaScriptStringEncode(Request.QueryString("mode")) & "%26bulkid=" & sessionID & """, " & vbNewLine
			strFlashVars += "browseButtonText: """ & CULabelling.getString("BrowseButton") & """, " & vbNewLine
			strFlashVars += "uploadButtonText: """ & CULabelling.getString("UploadButton") & """, " & vbNewLine
			strFlashVars += "clearListButtonText: """ & CULabelling.getString("ClearListButton") & """, " & vbNewLine
			strFlashVars += "removeButtonText: """ & CULabelling.getString("RemoveButton") & """, " & vbNewLine
			strFlashVars += "labelUploadText: """ & CULabelling.getString("SelectFilesLabel") & """, " & vbNewLine
			strFlashVars += "progressMainText: """ & CULabelling.getString("BulkUploadProgressLabel") & """, " & vbNewLine
			strFlashVars += "progressUploadingText: ""..."", " & vbNewLine
			strFlashVars += "progressUploadCanceledText: """ & CULabelling.getString("CanceledLabel") & """, " & vbNewLine
			strFlashVars += "progressUploadCompleteText: """ & CULabelling.getString("UploadCompleteLabel") & """, " & vbNewLine
			' As the last entry it has no trailing comma, and the size is inserted unquoted as a
			' number.
			strFlashVars += "maxFileSize: " & maxFileSizeAsString & vbNewLine
		End If
	End Sub


End Class
