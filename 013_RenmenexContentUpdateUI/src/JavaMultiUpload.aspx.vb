Imports Renmenex.ContentUpdate

Partial Public Class JavaMultiUpload
    Inherits System.Web.UI.Page
    Protected CULabelling As Labelling.Labelling
    Public replaceScript As String = "false"
    Public webFolder As String = ""
    Protected isMultiUpload As String = "true"

    Private MaskLanguage As String
    Protected Upload_UploadURL As String = ""
    Protected lang As Integer = UtilCommon.GetDefaultLanguage

    Private pageId As Integer = 0

    ''' <summary>
    ''' Runs on every request, postbacks included: it first settles whether upload is allowed at all
    ''' and answers 403 otherwise, then sets the language and size limit, and only on the first load
    ''' builds the upload target.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'File Upload is setting for Home
            Dim objHome As New Obj
            objHome.Load(Request.Params("pageId"))
            Dim objCugroup As New Obj
            Dim IsFileUploadEnabled As String
            ' A non-empty listid picks the group directly. Otherwise the group comes from the
            ' ContactSharing set of the page's file container, and without a container objCugroup
            ' stays a fresh Obj.
            If Request.QueryString("listid") IsNot Nothing AndAlso Not String.IsNullOrEmpty(Request.QueryString("listid").ToString()) Then
                Dim listId As Integer = 0
                Integer.TryParse(Request.QueryString("listid").ToString().Trim(), listId)
                objCugroup.Load(listId)
            Else
                Dim fileContainer As Obj = UtilDirectory.getPartFileContainer(objHome)
                If fileContainer IsNot Nothing Then
                    objCugroup = fileContainer.ObjectSets(FilterEnummobjsets.ContactSharing)
                End If
            End If
            ' Only the exact text "0" (after lower-casing) blocks upload; any other value lets the
            ' request continue.
            IsFileUploadEnabled = objCugroup.Properties("AllowFileUpload").Value.ToLower()
            If IsFileUploadEnabled = "0" Then
                Response.StatusCode = 403
                ' Response.End aborts the request by throwing, and the Catch below also sets 403
                ' and ends, so the status stays 403.
                Response.End()
            End If

            ' The external permission check runs only for NL contact users or when a token is
            ' supplied; other users skip it.
            If Renmenex.ContentUpdate.Security.IsNLContactUser Or Request.QueryString("token") IsNot Nothing Then
                ' EscapeDataString keeps the token inside one path segment; with no token the
                ' segment is empty.
                Dim token As String = Uri.EscapeDataString(If(Request.QueryString("token"), String.Empty))
                Dim webServiceUrl As String = System.Configuration.ConfigurationManager.AppSettings("WebServiceDocumentManagerRoot") & "/document/IsAllowedToDoAction/"
                'ACTION UPLOAD: iActionId = 7
                Dim myWebRequest As Net.WebRequest = Net.WebRequest.Create(webServiceUrl & token & "/" & CType(objCugroup.GetMaster(), Obj).Id.ToString() & "/" & 7.ToString)
                Using myWebResponse As Net.WebResponse = myWebRequest.GetResponse()
                    Using reader As New System.IO.StreamReader(myWebResponse.GetResponseStream())
                        ' Boolean.Parse accepts only "True" or "False" in any case, with
                        ' surrounding spaces allowed; any other body throws and ends in the 403
                        ' below.
                        Dim isAllowed As Boolean = Boolean.Parse(reader.ReadToEnd())
                        If Not isAllowed Then
                            Response.StatusCode = 403
                            Response.End()
                        End If
                    End Using
                End Using
            End If
        Catch ex As Exception
            Response.StatusCode = 403
            Response.End()
        End Try

        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
            MaskLanguage = "0"
        End Try

        If (Request.QueryString("lang") IsNot Nothing) Then
            ' Dropping ",0" turns "2,0" into "2". If the text still won't parse, TryParse sets
            ' lang to 0, so LanguageFile then returns the German file.
            Dim paramLang As String = Request.QueryString("lang").ToString().Replace(",0", "")
            Integer.TryParse(paramLang, lang)
        End If

        CULabelling = New Labelling.Labelling(lang)
        hidMaxFileSize.Value = Utility.GetSettingValue("MaxFileSizeInBytes")

        ' The remaining values feed only the first render, so postbacks keep their defaults.
        If Not IsPostBack Then
            If (Request.Params("pageId") IsNot Nothing) Then
                Integer.TryParse(Request.Params("pageId").ToString, pageId)
                Dim objPage As Obj = New Obj
                objPage.Load(pageId)
                If objPage.ClassId = CUClass.Page Then
                    webFolder = objPage.Web.TemplatePath
                    ' The part after "/web/" is kept, so "/sites/web/shop/" becomes "shop/" and
                    ' then "shop" once the trailing slash is removed below.
                    webFolder = webFolder.Substring(webFolder.IndexOf("/web/") + 5)
                End If

                If webFolder.EndsWith("/") Then
                    webFolder = webFolder.Remove(webFolder.Length - 1)
                End If
            End If

            ' Only the exact value "1" switches replaceScript to "true"; any other value leaves
            ' "false".
            If (Request.QueryString("isReplace") IsNot Nothing AndAlso Request.QueryString("isReplace").Equals("1")) Then
                replaceScript = "true"
            End If

            Dim listId As String = String.Empty
            If (Request.QueryString("listid") IsNot Nothing) Then
                listId = Request.QueryString("listid").ToString()
            End If
            Dim token As String = String.Empty
            If (Request.QueryString("token") IsNot Nothing) Then
                ' The token is carried with its own leading "&", so the format strings below
                ' append it directly after listid, or append nothing when it is absent.
                token = "&token=" & System.Web.HttpUtility.UrlEncode(Request.QueryString("token"))
            End If

            Dim uploadUrl As String
            ' The two targets differ only in the fifth parameter, which forwards either
            ' Temp4FileDirectorySearch or isReplace.
            If (Request.QueryString("Temp4FileDirectorySearch") IsNot Nothing) Then
                uploadUrl = String.Format("JavaUpload.aspx?pageId={0}&defaultPageId={1}&defaultPartId={2}&lang={3}&Temp4FileDirectorySearch={4}&listid={5}{6}", pageId, System.Web.HttpUtility.UrlEncode(Request.Params("defaultPageId").Trim), System.Web.HttpUtility.UrlEncode(Request.Params("defaultPartId").Trim), lang, System.Web.HttpUtility.UrlEncode(Request.Params("Temp4FileDirectorySearch")), System.Web.HttpUtility.UrlEncode(listId), token)
            Else
                uploadUrl = String.Format("JavaUpload.aspx?pageId={0}&defaultPageId={1}&defaultPartId={2}&lang={3}&isReplace={4}&listid={5}{6}", pageId, System.Web.HttpUtility.UrlEncode(Request.Params("defaultPageId").Trim), System.Web.HttpUtility.UrlEncode(Request.Params("defaultPartId").Trim), lang, System.Web.HttpUtility.UrlEncode(Request.Params("isReplace")), System.Web.HttpUtility.UrlEncode(listId), token)
            End If
            ' HtmlAttributeEncode turns the "&" separators into "&amp;" so the URL survives inside
            ' the value attribute of the param tag.
            Upload_UploadURL = String.Format("<param name=""Upload.UploadUrl"" value=""{0}"">", System.Web.HttpUtility.HtmlAttributeEncode(uploadUrl)).Trim
        End If
    End Sub

    ''' <summary>
    ''' Maps lang to a file name: 0 gives German, 1 French, 2 Italian, and any other number English.
    ''' </summary>
    Protected Function LanguageFile() As String
        Select Case lang
            Case 0
                Return "Language_de.xml"
            Case 1
                Return "Language_fr.xml"
            Case 2
                Return "Language_it.xml"
            Case Else
                Return "Language_en.xml"
        End Select
    End Function

    ''' <summary>
    ''' Returns False for exactly the callers that go through the external permission check in
    ''' Page_Load, meaning NL contact users or requests with a token, and True for everyone else.
    ''' </summary>
    Protected Function includeSubFolder() As Boolean
        If Renmenex.ContentUpdate.Security.IsNLContactUser() Then
            Return False
        End If

        If Request.QueryString("token") IsNot Nothing Then
            Return False
        End If

        Return True
    End Function
End Class
