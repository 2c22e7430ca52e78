' Shows one content part as it was at a chosen history timestamp, and lets the user pick another
' timestamp or go back. Page_Init reads Path, lang, timestampId and pager from the query string,
' loads MaskContainer1, resolves the selected container into mContainer and fills the timestamp
' drop-down. Page_Load runs afterwards, so Labelling can read mContainer. The show button reloads
' this page with the chosen timestampId. The back button redirects to the decoded previous URL
' after rewriting its lang value and checking that it stays on this host.
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.Utility
Imports Renmenex.Labelling

Public Class PartHistory
    Inherits System.Web.UI.Page

    Private CUPage As Renmenex.ContentUpdate.Page
    Dim MaskLanguage As String = "0"
    Dim CULabelling As Labelling.Labelling
    Dim mContainer As New Container
    Private intLanguageID As Integer = UtilCommon.GetDefaultLanguage()
    Private strPath As String = String.Empty
    Private timestampId As Integer = Integer.MaxValue

#Region " Web Form Code "

    'Dieser Aufruf ist für den Web Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on every request, postbacks included, and relies on Page_Init having already set
        ' CULabelling and mContainer.
        Labelling()
        If Not Page.IsPostBack Then
            ' The decoded previous URL is written only on the first request; on postbacks the
            ' hidden field keeps its posted value.
            BackUrl.Value = Utility.Base64Decode2(Request.QueryString("previous").ToString)
        End If
    End Sub

    Public Sub Page_Init(ByVal [Src] As Object, ByVal E As EventArgs) Handles MyBase.Init
        InitializeComponent()

        CUPage = New Renmenex.ContentUpdate.Page()
        If Not CUPage.LanguageCheck Then
            Response.Redirect("Start.aspx")
        End If

        ' Any failure reading the identity's language is swallowed, which leaves MaskLanguage at
        ' "0" for CInt below.
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Labelling.Labelling(CInt(MaskLanguage))
        TitleLabel.InnerText = CUPage.Caption

        If Request.QueryString("Path") IsNot Nothing Then
            strPath = Request.QueryString("Path").ToString()
        End If

        If strPath = String.Empty Then
            strPath = CUPage.Id
        End If

        Dim intLangId As String = Request.QueryString("lang").ToString()
        ' A non-numeric lang value makes TryParse store 0, which replaces the default language.
        Integer.TryParse(intLangId, intLanguageID)

        Dim strTimestampId As String = Request.QueryString("timestampId").ToString()
        ' A non-numeric value makes TryParse set timestampId to 0, which replaces the
        ' Integer.MaxValue default.
        Integer.TryParse(strTimestampId, timestampId)

        ' MaskContainer1 is loaded here before the container is resolved, because
        ' GetSeletedContainer takes the container from it when the query has no Path.
        MaskContainer1.PagerParameters = MakePagerParameters()
        MaskContainer1.Containers = CUPage.Containers
        MaskContainer1.OpenPath = strPath
        MaskContainer1.Level = 1
        MaskContainer1.CULabelling = CULabelling
        MaskContainer1.TimestampId = Integer.Parse(timestampId)
        MaskContainer1.LoadData(False)

        ' Kept in the field so Labelling, which Page_Load calls later, can show this container's
        ' caption and active language.
        mContainer = GetSeletedContainer()

        BindToTimestamp(mContainer)

    End Sub

#End Region

    Public Sub Labelling()

        btnChangeTimestamp.Text = CULabelling.getString("ChangeTimestampButton")
        btnBack.Text = CULabelling.getString("BackToLatestLabel")
        TimestampLabel.InnerHtml = CULabelling.getString("TimestampLabel")
        btnShow.Text = CULabelling.getString("ShowButton")
        btnCloseShowHistoryPanel.Text = CULabelling.getString("Close2Button")

        lblPartHistory.Text = CULabelling.getString("PartHistoryLabel")
        lblPartName.Text = mContainer.Caption
        lblLanguage.Text = CULabelling.getString("LanguageLabel")

        ' lblActiveLang is set only when one of the container's languages has the Id taken from
        ' the lang query value.
        For Each language As Language In mContainer.Languages
            If language.Id = intLanguageID Then
                lblActiveLang.Text = language.Name
            End If
        Next

    End Sub

    ''' <summary>
    ''' The pager value holds "|"-separated entries of the form
    ''' listId-pageIndex-sortField-sortDirection, and the two sort parts are Base64-encoded. For
    ''' example, "3-2-X-Y|5-0-Z-W" gives parameters for lists 3 and 5. Entries that do not split
    ''' into exactly four parts are skipped, and non-numeric numbers become 0.
    ''' </summary>
    Private Function MakePagerParameters() As PagerParameterCollection
        Dim paramStr As String = Me.Page.Request.QueryString("pager")

        Dim retVal As New PagerParameterCollection()

        If Not String.IsNullOrEmpty(paramStr) Then
            Dim params() As String = paramStr.Split("|"c)

            For Each p As String In params
                Dim vals() As String = p.Split("-"c)

                If vals IsNot Nothing And vals.Length = 4 Then
                    Dim param As New PagerParameter()
                    Integer.TryParse(vals(0), param.CuListID)
                    Integer.TryParse(vals(1), param.PageIndex)

                    param.SortField = Utility.Base64Decode2(vals(2))
                    param.SortDirection = Utility.Base64Decode2(vals(3))

                    retVal.Add(param)
                End If
            Next
        End If

        retVal.Url = Me.Page.Request.Url
        Return retVal
    End Function

    Public Sub btnChangeTimestamp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ShowPartHistoryPanel()
    End Sub

    Public Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim backUrl As String = Utility.Base64Decode2(Request.QueryString("previous").ToString())
            ' This takes "&lang=" plus its whole value up to the next "&", e.g. "&lang=12", and swaps in
            ' the current language. If "&lang=" is absent, IndexOf returns -1, Substring throws,
            ' and the catch logs the error without redirecting.
            Dim langStart As Integer = backUrl.IndexOf("&lang=", StringComparison.OrdinalIgnoreCase)
            Dim langEnd As Integer = backUrl.IndexOf("&", langStart + 1)
            If langEnd < 0 Then langEnd = backUrl.Length
            backUrl = backUrl.Substring(0, langStart) + "&lang=" + intLanguageID.ToString() + backUrl.Substring(langEnd)
            ' This replace is case-sensitive and changes every lowercase "path" in the URL, not
            ' only the parameter name.
            backUrl = backUrl.Replace("path", "Path")
            ' A target that fails the check ends the handler with no redirect and no log entry.
            If Not IsLocalRedirectTarget(backUrl) Then
                Exit Sub
            End If
            Response.Redirect(backUrl)
        Catch ex As Exception
            DevLog.Write("PartHistory.btnBack_Click", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Whitespace and control characters are removed first, so "/ /host" is judged as "//host". An
    ''' absolute URL passes only with http or https and the current request's host. A relative one
    ''' fails if it starts with "//", "/\" or "\", or contains any colon. So "PartHistory.aspx?x=1"
    ''' passes, while "x.aspx?a=b:c" does not.
    ''' </summary>
    Private Function IsLocalRedirectTarget(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then
            Return False
        End If
        Dim compact As New System.Text.StringBuilder()
        For Each ch As Char In url
            If Not Char.IsWhiteSpace(ch) AndAlso Not Char.IsControl(ch) Then
                compact.Append(ch)
            End If
        Next
        Dim normalized As String = compact.ToString()
        Dim target As Uri = Nothing
        If Not Uri.TryCreate(normalized, UriKind.RelativeOrAbsolute, target) Then
            Return False
        End If
        If target.IsAbsoluteUri Then
            Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) AndAlso
                   String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
        End If
        Return Not (normalized.StartsWith("//") OrElse normalized.StartsWith("/\") OrElse normalized.StartsWith("\") OrElse normalized.Contains(":"))
    End Function

    Public Sub btnClosePartHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PartHistoryPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Reloads this page with the selected timestampId. It passes previous on as read from the
    ''' query string, and uses the container id when Path is empty. Nothing happens if no timestamp
    ''' is selected.
    ''' </summary>
    Public Sub btnShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not String.IsNullOrEmpty(Me.HistoryTimestampsDropDown.SelectedValue) Then
                Dim containerId As Integer = GetSeletedContainer().Id
                Dim backUrl As String = Request.QueryString("previous").ToString()
                Dim strPath As String = String.Empty
                If Request.QueryString("Path") IsNot Nothing AndAlso Not String.IsNullOrEmpty(Request.QueryString("Path")) Then
                    strPath = Request.QueryString("Path")
                Else
                    strPath = containerId
                End If
                Dim historyUrl As String = String.Format("PartHistory.aspx?page_id={0}&timestampId={1}&previous={2}&lang={3}&Path={4}",
                               Request.QueryString("page_id"), Me.HistoryTimestampsDropDown.SelectedValue, backUrl, intLanguageID, strPath)
                Response.Redirect(historyUrl)
            End If
        Catch ex As Exception
            DevLog.Write("PartHistory.btnShow_Click", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The title label string serves as a format pattern whose {0} receives the parent container's
    ''' caption.
    ''' </summary>
    Private Sub ShowPartHistoryPanel()
        Dim parentContainer As New Container
        parentContainer = UtilHistory.GetParentContainer(GetSeletedContainer)

        ShowHistoryTitle.InnerText = String.Format(CULabelling.getString("ShowPartHistoryTitle"),
                                                   parentContainer.Caption)

        PartHistoryPanel.Visible = True
    End Sub

    ''' <summary>
    ''' Path holds dash-separated container ids, tried from last to first. The loop stops at the
    ''' first id whose load leaves container.Id above 0, so for "10-25-40" it tries 40, then 25,
    ''' then 10. Without Path the container comes from MaskContainer1.
    ''' </summary>
    Private Function GetSeletedContainer() As Container

        Dim container As Container = New Container()
        Dim childContainer As New Container()
        Dim strPath As String = Request.QueryString("Path")
        If Not String.IsNullOrEmpty(strPath) Then
            Dim cid As Integer = 0
            Dim arrPath() As String = Split(strPath, "-")
            For i As Integer = arrPath.Length - 1 To 0 Step -1
                cid = arrPath(i)
                container.Load(cid)
                If container.Id > 0 Then
                    If arrPath.Length > 1 Then
                        If i > 0 Then
                            childContainer.Load(CInt(arrPath(i - 1)))
                        End If
                    End If
                    Exit For
                End If
            Next
        Else
            container = MaskContainer1.Container()
        End If

        ' A container whose ContainerType property is "1" is replaced by the child at index 1 of
        ' its child containers, if it has any.
        If container.Properties("ContainerType").Value = "1" Then
            Dim childContainers As Objects = container.GetChildObjects(CUClass.Container)
            If childContainers.Count() > 0 Then
                container.Load(childContainers(1).Id)
            End If
        End If

        Return container

    End Function

    Private Sub BindToTimestamp()
        BindToTimestamp(GetSeletedContainer())
    End Sub

    ''' <summary>
    ''' Rows are fetched for the parent of the given container. Each row becomes an item labelled
    ''' "timestamp by user", with obj_hist_timestamp_id as its value, and "by" is used when ByLabel
    ''' is empty.
    ''' </summary>
    Private Sub BindToTimestamp(container As Container)
        Dim timestampHistory As DataTable = UtilHistory.GetTimestampHistory(UtilHistory.GetParentContainerId(container))

        Dim byLabel As String = "by"
        If Not String.IsNullOrEmpty(CULabelling.getString("ByLabel")) Then
            byLabel = CULabelling.getString("ByLabel")
        End If

        ' Clearing first keeps repeated calls from listing the same timestamps twice.
        Me.HistoryTimestampsDropDown.Items.Clear()

        For Each row As DataRow In timestampHistory.Rows
            Dim seletedItem As ListItem = New ListItem(String.Format("{0} {1} {2}", row("timestamp").ToString(), byLabel, row("username").ToString()),
                                                       row("obj_hist_timestamp_id").ToString())
            ' Ids are compared as text, so timestampId 7 selects the row with id "7". When no row
            ' matches, nothing is preselected and lblTimestampInfo is not set here.
            If row("obj_hist_timestamp_id").ToString().Equals(timestampId.ToString()) Then
                seletedItem.Selected = True

                lblTimestampInfo.Text = String.Format("{0} {1} {2} {3} {4}", CULabelling.getString("TimestampLabel"), CULabelling.getString("OfLabel"),
                                                      row("timestamp").ToString(), CULabelling.getString("ChangedByLabel"), row("username").ToString())
            End If

            Me.HistoryTimestampsDropDown.Items.Add(seletedItem)
        Next

    End Sub

End Class
