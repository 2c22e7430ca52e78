Imports System
Imports System.Text
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports Microsoft.ApplicationBlocks.Data
Imports System.Globalization.CultureInfo
Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.Labelling

Partial Public Class EditTextBox
	Inherits System.Web.UI.Page

	''' <summary>
	''' Lets a user edit a file as text in EditorTextBox and save it back. Page_Load finds the file
	''' either from a content object's property or from a base64 path in the query string, and ends
	''' the response when no usable path remains. On the first request it reads the file and masks
	''' some sequences. SaveButton_Click unmasks them and overwrites the same file, using the Path
	''' and Encoding that Page_Load rebuilt from the query string on that postback.
	''' </summary>
	Private CUObj As Obj
	Private CUObjID As String
	Public WebID As String
	Private LangID As String
	Private PropID As String
	Private Encoding As String
	Private PlainText As String
	Private strText As String
	Private filePath As String
	Private Path As String
    Private MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'
		' CODEGEN: This method is required by the Web Form Designer
		' Do not modify it using the code editor.
		'
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stays "0" when the identity's UI language cannot be read.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

		If Request.QueryString("path") = Nothing Then
			CUObj = New Obj
			CUObjID = Request.QueryString("ObjID") 'Master page id
			If Request.QueryString("page_id") <> "" Then
				CUObjID = Request.QueryString("page_id")
			End If
			CUObj.Load(CUObjID)
			PropID = Request.QueryString("PropID")
			If PropID = "" Then
				' Without a PropID the file path comes from property 14.
				PropID = 14
			End If
			Dim Prop As Renmenex.ContentUpdate.CUProperty
			Prop = CUObj.Properties.FindByPropID(PropID)
			If Not Prop Is Nothing Then
				filePath = Prop.Value
			End If


			' Keeps the virtual path only if it contains Obj.Application, compared
			' case-insensitively, and clears it when "tool" occurs after the first character.
			If (InStr(UCase(filePath), UCase(Obj.Application)) < 1) Or InStr(filePath, "tool") > 1 Then
				filePath = ""
			End If

			If filePath <> "" Then
				Path = Server.MapPath(filePath)
			End If
		Else
			' Here the decoded value is used as a physical path without Server.MapPath, and
			' IsInFolder, checked against the site root and the two configured folders, decides
			' whether it is kept.
			filePath = Utility.Base64Decode2(Request.QueryString("path"))
			If Not DownloadFile.IsInFolder(filePath, Server.MapPath("~/"), Utility.GetSettingValue("CUPublicPath"), Utility.GetSettingValue("ToolPath")) Then filePath = ""
            Path = filePath
        End If

		If filePath <> "" Then
			' Reading and saving both use this charset, which defaults to iso-8859-1 when no
			' Encoding parameter is given.
			Encoding = "iso-8859-1"
			If Request.QueryString("Encoding") <> "" Then
				Encoding = Request.QueryString("Encoding")
			End If

			WebID = Request.QueryString("WebID")
			LangID = Request.QueryString("Lang") & Request.QueryString("LangID")
			PlainText = Request.QueryString("PlainText")

			If IsPostBack = False Then

				Labelling()

                Dim sr As New IO.StreamReader(Path, System.Text.Encoding.GetEncoding(Encoding))
                strText &= sr.ReadToEnd
                sr.Close()
				' Masks closing textarea tags in the file so they cannot end the editor field
				' early; WriteToTemplate restores them.
				strText = Replace(strText, "</textarea>", "</textareaend>")
                ' Order matters: the &nbsp; inserted here is masked by the next line too, so a Â
                ' in the file is saved back as &nbsp;.
                strText = Replace(strText, "Â", "&nbsp;")
				strText = Replace(strText, "&nbsp;", "&CUnbsp;")
				EditorTextBox.Text = strText
			End If
		Else
			' No path survived the checks; ending the response here also stops any postback
			' handler from running.
			Response.Write("Dieses Template kann nicht bearbeitet werden")
			Response.End()
		End If
	End Sub

	Private Sub Labelling()
		TitleLabel.Text = "Code Editor"
		EditorLiteral.Text = " " & HttpUtility.HtmlEncode(filePath)


		If Request.QueryString("path") = Nothing Then
			PreviewSubmit.Value = CULabelling.getString("PreviewButton")
			' User-control (.ascx) files get no preview button.
			If filePath.IndexOf(".ascx", 0) > -1 Then
				PreviewSubmit.Visible = False
			End If
            If PlainText <> "" Then
                PreviewSubmit.Attributes.Add("onClick", "plainText(" & CUObj.Id & "," & HttpUtility.JavaScriptStringEncode(LangID, True) & ")")
            Else
                PreviewSubmit.Attributes.Add("onClick", "preview('" & HttpUtility.JavaScriptStringEncode(filePath) & "'," & CUObj.Id & "," & HttpUtility.JavaScriptStringEncode(LangID, True) & ")")
			End If

			PublishButton.Text = CULabelling.getString("PublishButton")
			PublishButton.Attributes.Add("onClick", "opensave(" & CUObj.Id & ")")
			' Text and onClick are set, but the publish button is then always hidden.
			PublishButton.Visible = False
		Else
            PreviewSubmit.Visible = False
			PublishButton.Visible = False
		End If

		LineNrHyperLink.Text = CULabelling.getString("ShowLineNumbersButton")
		LineNrHyperLink.NavigateUrl = "JavaScript:LineNr()"

		RemoveLineNrHyperLink.Text = CULabelling.getString("HideLineNumbersButton")
		RemoveLineNrHyperLink.NavigateUrl = "JavaScript:RemoveLineNr()"

		SaveButton.Text = CULabelling.getString("SaveButton")

	End Sub

	Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
		WriteToTemplate(EditorTextBox.Text)
		' Redirecting to the same URL makes a fresh request, so the editor reloads the file as
		' saved.
		Response.Redirect(Request.Url.AbsoluteUri.ToString)
	End Sub

	Private Sub WriteToTemplate(ByVal strCUCode As String)
		strCUCode = Replace(strCUCode, "&CUnbsp;", "&nbsp;")
		strCUCode = Replace(strCUCode, "</textareaend>", "</textarea>")

        ' Only overwrites an existing file (append is False); a missing path writes nothing.
        If System.IO.File.Exists(Path) = True Then
            Dim sw As IO.StreamWriter
            sw = New IO.StreamWriter(Path, False, System.Text.Encoding.GetEncoding(Encoding))
            sw.Write(strCUCode)
            sw.Close()
        End If

        End Sub
End Class
