#Region " Namespaces "

Imports Renmenex.ContentUpdate.UI.CUControls
Imports Renmenex.ContentUpdate
Imports System.Web.UI.WebControls

#End Region


''' <summary>
''' Serves an admin page for a survey's subpages, editing the survey caption, end URL, campaign,
''' subpage visibility and subpage order. Page_Load reads page_id, SubPageID and surveypos from the
''' query string, applies a requested reorder through a Relation, fills controls only on the first
''' request, and always rebuilds the order diagram through PageOrder. The diagram's arrow links call
''' the page back with a new surveypos. The event handlers write edited values onto the shared
''' CUPage field.
''' </summary>
Public Class SurveyAdmins
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Dim CUPage As Page
    Dim strLanguage As String
    Dim intLanguageID, intPageID, intSubPageID As Integer
    Dim rela As Relation
    Dim pos As Integer = 0
    Dim CampaignListID As Integer = 0

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CUPage = New Page

        ' Assigning query strings to Integer fields converts them implicitly; a missing parameter
        ' gives 0 and a non-numeric one raises an exception.
        intPageID = Request.QueryString("page_id")
        intSubPageID = Request.QueryString("SubPageID")


        ' IMPORTANT: If you want to change popup positions you have
        ' to move the item you want to move down to the last position and
        ' up again to the position you want to see it in. Always from the Last item !!!
        If Not Request.QueryString("surveypos") = "" AndAlso Not Request.QueryString("surveypos") = "NextPos" Then
            ' surveypos holds either a position from an arrow link or the literal NextPos that
            ' PageOrder can leave in a down link; empty and NextPos both leave pos at 0, so no
            ' reorder happens.
            pos = CInt(Request.QueryString("surveypos"))
        End If

        ' The campaign controls appear only when the Campaignlistid setting is non-empty, and CInt
        ' raises an exception if that setting is not numeric.
        If (Utility.GetSettingValue("Campaignlistid") <> "") Then
            CampaignDropDown.Visible = True
            CampaignLabel.Visible = True
            CampaignListID = CInt(Utility.GetSettingValue("Campaignlistid"))
        Else
            CampaignDropDown.Visible = False
            CampaignLabel.Visible = False
        End If

        ' Filled only on the first request so posted edits are not overwritten before
        ' Button1_Click reads them.
        If Not CUPage.Caption = "" AndAlso Not Me.Page.IsPostBack Then
            CaptionTextBox.Text = CUPage.Caption
            CaptionTextBox.Enabled = True
        End If

        If Not CUPage.Properties("EndURL").Value = "" AndAlso Not Me.Page.IsPostBack Then
            EndUrlTextBox.Text = CUPage.Properties("EndURL").Value
            EndUrlTextBox.Enabled = True
        End If


        ' A positive pos loads the relation between the survey as parent and the clicked subpage
        ' as child, and assigns it the requested position.
        If pos > 0 Then
            rela = New Relation
            rela.ChildId = intSubPageID
            rela.ParentId = intPageID
            rela.Load()
            rela.Position = pos

        End If


        If Not Me.Page.IsPostBack Then
            PageVisible(CUPage)
            LoadCampaignList()
        End If

        PageOrderLiteral.Text = PageOrder(CUPage)

    End Sub

    Public Sub LoadCampaignList()
        Dim CampaignList As New ObjectSet
        Dim CampaignContainer As Container
        Dim CampaignListItem As ListItem

        If CampaignListID > 0 Then
            CampaignList.Load(CampaignListID)
            For Each CampaignContainer In CampaignList.Containers
                CampaignListItem = New ListItem(CampaignContainer.Fields("Name").Value, CampaignContainer.Id)
                ' Preselects the campaign whose container Id matches the page's CampaignID
                ' property.
                If CampaignContainer.Id = CUPage.Properties("CampaignID").Value Then CampaignListItem.Selected = True
                CampaignDropDown.Items.Add(CampaignListItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds one checkbox per subpage, with the HTML-encoded caption as text, checked when the
    ''' subpage is visible.
    ''' </summary>
    Public Sub PageVisible(ByVal CUPage As Page)
        'Get the Subpages of the survey, so you can edit them with them View-Header field
        'Checked Subpages has to be visible
        Dim i, Count As Integer
        Dim CUPopupPage As Page
        Dim SubPageListItem As ListItem

        Count = CUPage.Pages.Count
        For i = 1 To Count
            CUPopupPage = CUPage.Pages(i)
            SubPageListItem = New ListItem(Server.HtmlEncode(CUPopupPage.Caption), CUPopupPage.Caption)
            SubPageListItem.Selected = CUPopupPage.Visible
            VisibleCheckBoxList.Items.Add(SubPageListItem)
        Next
    End Sub

    ''' <summary>
    ''' Builds an HTML table of a Start row, one row per visible subpage with up and down arrows,
    ''' and an End row. Up links carry the previous visible subpage's position, and down links carry
    ''' a NextPos placeholder. For example, visible positions 3, 5 and 8 give the second row
    ''' surveypos=3, and the first row's down link becomes surveypos=5.
    ''' </summary>
    Public Function PageOrder(ByVal Page As Page) As String

        Dim Text As String
        Dim CUPopupPage As Page
        Dim intCount, i As Integer
        Dim strSelect As String
        Dim preOrder As Integer = 1


        Text = "<table><tr><td height=56 width=158 background=img/wfstart.gif align=center><br>Start</td></tr>"


        intCount = Page.Pages.Count
        For i = 1 To intCount
            CUPopupPage = Page.Pages(i)
            If CUPopupPage.Visible Then
                ' Fills the previous visible row's pending NextPos with this subpage's position;
                ' if no visible subpage follows, NextPos stays literal and Page_Load ignores it.
                Text = Text.Replace("NextPos", CUPopupPage.Position)

                strSelect = "?page_id=" & Page.Id & "&SubPageID=" & CUPopupPage.Id & "&surveypos="
                Text = Text & "<tr><td height=56 width=158 background=img/wftask.gif align=center>"
                Text = Text & "<table width='85%' ><tr><td width=20>"
                ' If the first subpage in the collection is hidden, the first visible one links up
                ' with the initial preOrder of 1.
                If Not i <= 1 Then
                    Text = Text & "<a href=" & strSelect & preOrder & " ><img src=img/arrowup.gif border=0 ></a>"
                Else
                    Text = Text & "<img src=img/arrowup.gif border=0 >"
                End If
                Text = Text & "&nbsp;</td><td align=center>"
                Text = Text & Server.HtmlEncode(CUPopupPage.Caption)
                Text = Text & "&nbsp;</td><td width=20>"
                If i < intCount Then
                    Text = Text & "<a href=" & strSelect & "NextPos ><img src=img/arrowdown.gif border=0 ></a>"
                Else
                    Text = Text & "<img src=img/arrowdown.gif border=0 >"
                End If
                Text = Text & "</td></tr></table>"
                Text = Text & "</td></tr>"

                preOrder = CUPopupPage.Position
            End If

        Next

        Text = Text & "<tr><td height=56 width=158 background=img/wfend.gif align=center><br>End</td>"

        CaptionLiteral.Text = Server.HtmlEncode(CUPage.Caption)

        Return Text & "</tr></table>"

    End Function

    ''' <summary>
    ''' Subpages are matched by comparing the encoded caption with the item text, so subpages
    ''' sharing a caption get the same visibility.
    ''' </summary>
    Public Sub VisibleCheckBoxList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CUPopupPage As Page
        Dim VisibleCheckBox As ListItem

        For Each CUPopupPage In CUPage.Pages
            For Each VisibleCheckBox In VisibleCheckBoxList.Items
                If Server.HtmlEncode(CUPopupPage.Caption) = VisibleCheckBox.Text Then
                    If VisibleCheckBox.Selected = True Then
                        CUPopupPage.Visible = True
                    Else
                        CUPopupPage.Visible = False
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' CampaignID is written only while the dropdown is shown, so without the setting it keeps its
    ''' value.
    ''' </summary>
    Public Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If CampaignDropDown.Visible Then CUPage.Properties("CampaignID").Value = CampaignDropDown.SelectedValue
        CUPage.Properties("EndURL").Value = EndUrlTextBox.Text
        CUPage.Caption = CaptionTextBox.Text
    End Sub

End Class
