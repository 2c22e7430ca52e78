' Builds the page editor's preview, history and vote controls. It binds a repeater of recipient
' allocation options for a preview, shows a directory search button, and resolves path strings to
' entry and detail page ids. It also fills a timestamp dropdown and redirects to PartHistory.aspx,
' and deletes votes through a stored procedure. The selected container comes from strPath when
' that is set, and from MaskContainer1 otherwise; the history title, the timestamp list and the
' redirect all depend on it. PreviousConditionGroup carries state from one ItemDataBound call to
' the next, so the rendered spacing depends on row order.
Imports Renmenex.ContentUpdate.BusinessLogic
Imports Renmenex.ContentUpdate.UI.EditorControls

Imports System.Collections.Generic
Imports Newtonsoft.Json.JsonConvert
Imports SF.Utils
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports Renmenex.Labelling
Imports Renmenex.ContentUpdate.XMLExchange
Imports AjaxControlToolkit
Imports Renmenex.ContentUpdate.Utilities
Imports Renmenex.Contact.DAL
Imports Renmenex.MultiText
Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.ContentUpdate.BusinessLogic.Templating

Partial Public Class PageEditor
    Inherits System.Web.UI.Page
#Region "Members"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Loads allocation rows for the page_id and lang query values and binds them to
    ''' RepeaterListOptions, which then renders each row in RepeaterListOptions_ItemDataBound.
    ''' </summary>
    Private Sub BindPreviewOption()
        Dim isParse As Boolean = True

        Dim ds As New DataSet()

        Dim obj_id As String = Request.QueryString("page_id")

        Dim objHandler As New Obj()
        objHandler.Id = CInt(obj_id)

        Dim parentID As Integer = 0
        Dim lang As String = Request.QueryString("lang")

        Dim param(2) As SqlParameter
        param(0) = New SqlParameter("@obj_id", obj_id)
        param(1) = New SqlParameter("@language", lang)

        ' ReferenceObjID comes from the page object's properties after trimming: " 42 " gives 42,
        ' while an empty or non-numeric value gives 0. isParse is always True here, so only the
        ' parse decides.
        param(2) = New SqlParameter("@ReferenceObjID", _
         IIf(Integer.TryParse(objHandler.LoadProperties("ReferenceObjID")("ReferenceObjID").Value.Trim, parentID) AndAlso isParse, parentID, 0))

        ds = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_GetObj_AllocationByNewsletter", param)

        RepeaterListOptions.DataSource = ds
        RepeaterListOptions.DataBind()

    End Sub

    ''' <summary>
    ''' Each row renders one OptionParam checkbox. A row with a contact_id shows the contact label,
    ''' "=" and the contact id; any other row shows its field, function and condition value.
    ''' </summary>
    Private Sub RepeaterListOptions_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RepeaterListOptions.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim dataRow = CType(e.Item.DataItem, DataRowView)

            Dim conditionField As String = String.Empty
            Dim conditionFunction As String = String.Empty
            Dim conditionValue As String = String.Empty
            Dim conditions As String = String.Empty

            If dataRow("contact_id") IsNot Nothing AndAlso dataRow("contact_id").ToString <> String.Empty Then
                conditionField = CULabelling.getString("ContactIDLabel")
                conditionFunction = "="
                conditionValue = dataRow("contact_id").ToString
                ' The flag marks that a contact row was just rendered, so the next condition row
                ' gets a 12px spacer and clears the flag. For rows contact, contact, condition,
                ' condition, the spacer appears only before the third row.
                PreviousConditionGroup = "1"
            Else
                conditionField = dataRow("FieldName").ToString
                conditionFunction = dataRow("FunctionName").ToString
                conditionValue = dataRow("ConditionValue").ToString
                If PreviousConditionGroup = "1" Then
                    conditions = "<div style='margin-top:12px'></div>"
                    PreviousConditionGroup = String.Empty
                End If
            End If

            Dim optionField As Literal = CType(e.Item.FindControl("OptionField"), Literal)
            ' The displayed texts are HTML-encoded and the value is attribute-encoded. For
            ' allocation_id 7 the value is "7_" when the row has a contact and "7" when it does
            ' not, which lets the two kinds be told apart.
            optionField.Text = conditions & _
                String.Format("<input name=""OptionParam"" value=""{0}{4}"" type=""checkbox"" onclick=""enableCriteriaOption();"" />&nbsp;{1}&nbsp;{2}&nbsp;{3}" _
                , HttpUtility.HtmlAttributeEncode(dataRow("allocation_id").ToString) _
                , HttpUtility.HtmlEncode(conditionField) _
                , HttpUtility.HtmlEncode(conditionFunction) _
                , HttpUtility.HtmlEncode(conditionValue) _
                , IIf(dataRow("contact_id").ToString = String.Empty, "", "_"))

        End If
    End Sub

    ''' <summary>
    ''' The button appears only when PageAsFileDirectory is non-blank and not "0", and
    ''' PageDirectorySearchModifyActive is exactly "1". Clicking it opens File_Directory_Search.aspx
    ''' rooted at the current page in a popup.
    ''' </summary>
    Private Sub setupSearchDirectoryButton()

        If ((Me.CUPage.Properties("PageAsFileDirectory").Value.Trim.Length > 0 And _
            Not Me.CUPage.Properties("PageAsFileDirectory").Value.Equals("0")) And _
            Me.CUPage.Properties("PageDirectorySearchModifyActive").Value.Equals("1")) Then
            Me.btnSearchDirectory.Visible = True

            Me.btnSearchDirectory.Value = CULabelling.getString("SearchDirectoryButton")
            Me.btnSearchDirectory.Attributes("onclick") = "javascript:window.open('File_Directory_Search.aspx?rootId=" & Me.CUPage.Id & "','messageWindow1','scrollbars=no,resizable=yes,width=1124,height=700')"
        End If

    End Sub

    ''' <summary>
    ''' The entry id is the last dash-separated segment, so "12-34-56" gives 56, and a non-numeric
    ''' segment gives 0. A detail page id is returned only when Utility.isPublishSingleEntry accepts
    ''' the entry; otherwise the result is 0.
    ''' </summary>
    Private Function getDetailEntry(ByVal strPath As String) As Integer

        Dim detailEntryID As Integer = 0
        Dim entryID As Integer = 0
        Dim nodesArray() As String = Split(strPath, "-")

        Integer.TryParse(nodesArray(nodesArray.Length - 1), entryID)
        If Utility.isPublishSingleEntry(entryID) Then
            detailEntryID = Utility.GetDetailPageID(entryID)
        End If

        Return detailEntryID

    End Function

    ''' <summary>
    ''' Returns 0 when GetEntryId finds no list entry.
    ''' </summary>
    Private Function getDetailPageID(ByVal strPath As String) As Integer
        Dim entryID As Integer = GetEntryId(strPath)
        If entryID > 0 Then
            Return Utility.GetDetailPageID(entryID)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Returns an empty list, never Nothing, when GetEntryId finds no list entry.
    ''' </summary>
    Private Function getDetailPageIdList(ByVal strPath As String) As List(Of Integer)
        Dim entryID As Integer = GetEntryId(strPath)
        If entryID > 0 Then
            Return Utility.GetDetailPageIdList(entryID)
        End If
        Return New List(Of Integer)
    End Function

    ''' <summary>
    ''' Needs at least two cleaned nodes: the last is the entry and the one before it is its parent.
    ''' Nodes are converted to Integer implicitly. For nodes 5, 20, 33 the result is 33 if object 20
    ''' is a list, and 0 if it is not.
    ''' </summary>
    Private Function GetEntryId(ByVal strPath As String) As Integer
        Dim nodes As String() = Utility.CleanupPath(strPath)

        If nodes.Length < 2 Then
            Return 0
        End If

        Dim entryID As Integer = nodes(nodes.Length - 1)
        Dim parentClassObjectID As Integer = nodes(nodes.Length - 2)

        Dim parentClassObject As New Obj(parentClassObjectID)
        Dim parentIsList As Boolean = parentClassObject.IsList

        If parentIsList Then
            Return entryID
        End If
        Return 0
    End Function

    Public Sub btnShowHistory_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowPartHistoryPanel()
    End Sub

    Public Sub btnShow_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Does nothing until a timestamp is chosen. Path carries strPath, or the selected
        ' container's id when strPath is empty, and previous carries the current URL
        ' Base64-encoded.
        If Not String.IsNullOrEmpty(Me.HistoryTimestampsDropDown.SelectedValue) Then
            Dim containerObects = Me.GetSeletedContainer()
            Dim containerID As Integer = containerObects.Id
            Dim previousPage As String = Utility.Base64Encode(Me.Request.Url.AbsoluteUri)
            Dim pagePath As String = String.Empty

            If Not String.IsNullOrEmpty(Me.strPath) Then
                pagePath = Me.strPath
            Else
                pagePath = containerID
            End If

            Dim destinationAddress = String.Format("PartHistory.aspx?page_id={0}&timestampId={1}&previous={2}&lang={3}&Path={4}", _
                                                   Me.Request.QueryString("page_id").ToString, Me.HistoryTimestampsDropDown.SelectedValue, previousPage, Me.intLanguageID, pagePath)

            Me.Response.Redirect(destinationAddress)
        End If
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Titles the panel with the selected container's caption through the labelled format string,
    ''' then makes the panel visible.
    ''' </summary>
    Private Sub ShowPartHistoryPanel()
        Dim container As New Container()
        container = Me.GetSeletedContainer()
        Me.ShowHistoryTitle.InnerText = String.Format(Me.CULabelling.getString("ShowPartHistoryTitle"), container.Caption)
        Me.PartHistoryPanel.Visible = True
    End Sub

    ''' <summary>
    ''' With strPath set, the last cleaned node is loaded as the returned container; without it,
    ''' MaskContainer1's container is used.
    ''' </summary>
    Private Function GetSeletedContainer() As Container
        Dim currentContainer = New Container

        Dim parentContainer = New Container

        If Not String.IsNullOrEmpty(Me.strPath) Then
            Dim containerID As Integer = 0
            Dim pathNodes As String() = Utility.CleanupPath(Me.strPath)
            containerID = pathNodes(pathNodes.Length - 1)
            currentContainer.Load(containerID)
            If pathNodes.Length > 1 Then
                parentContainer.Load(pathNodes(pathNodes.Length - 2))
            End If
        Else
            currentContainer = Me.MaskContainer1.Container
        End If

        Return currentContainer
    End Function

    Private Sub BindToTimestamp()
        BindToTimestamp(Me.GetSeletedContainer())
    End Sub

    ''' <summary>
    ''' Timestamps are read for the parent container id that UtilHistory derives from the given
    ''' container. The list is cleared first so that rebinding does not duplicate entries. Each item
    ''' shows "timestamp by user", using "by" when ByLabel is empty, and carries
    ''' obj_hist_timestamp_id, which btnShow_Click forwards as timestampId.
    ''' </summary>
    Private Sub BindToTimestamp(container As Container)
        Dim timestampDataSource = UtilHistory.GetTimestampHistory(UtilHistory.GetParentContainerId(container))
        Dim labelUserName As String = "by"
        If Not String.IsNullOrEmpty(Me.CULabelling.getString("ByLabel")) Then
            labelUserName = Me.CULabelling.getString("ByLabel")
        End If
        Me.HistoryTimestampsDropDown.Items.Clear()
        For Each timestampRow As DataRow In timestampDataSource.Rows
            Me.HistoryTimestampsDropDown.Items.Add(New ListItem(String.Format("{0} {1} {2}", timestampRow("timestamp").ToString(), labelUserName, timestampRow("username").ToString()), timestampRow("obj_hist_timestamp_id").ToString()))
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Deletes the current user's votes on the current entry itself, passing isPageObject False.
    ''' </summary>
    Public Sub btnDeleteAgendaItemVotes_Click(sender As Object, e As EventArgs)
        Dim entryID = GetCurrentEntryID()
        DeleteVotes(entryID, False)
    End Sub

    ''' <summary>
    ''' Resolves the Page-class parent of the current entry and deletes the user's votes on that
    ''' page, passing isPageObject True.
    ''' </summary>
    Public Sub btnDeleteVotingPageVotes_Click(sender As Object, e As EventArgs)
        Dim entryID = GetCurrentEntryID()
        Dim votingPageID As Integer = Utility.ParentClassObjectId(CUClass.Page, entryID)
        DeleteVotes(votingPageID, True)
    End Sub

    Private Sub DeleteVotes(objId As Integer, isPageObject As Boolean)
        Dim params(2) As System.Data.SqlClient.SqlParameter
        params(0) = New System.Data.SqlClient.SqlParameter("@contactId", SqlDbType.Int)
        params(0).Value = userID
        params(1) = New System.Data.SqlClient.SqlParameter("@objId", SqlDbType.Int)
        params(1).Value = objId
        params(2) = New System.Data.SqlClient.SqlParameter("@isPageObject", SqlDbType.Bit)
        params(2).Value = isPageObject
        Utility.ExecNonQuery(CommandType.StoredProcedure, "udsp_VOTE_DeleteVotesByObject", params, 150)
    End Sub

End Class
