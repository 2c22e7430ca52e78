' Shows a searchable, sortable, paged archive of newsletter entries under a content page, and
' opens an entry's page when its row is clicked. Page_Load takes the language, web id, link
' language and page id from the query string, or uses defaults, then loads the page object and the
' label provider. On the first request it sets the labels, fills the folder and date lists and
' binds the grid. Each search, page change or sort rebinds the grid through GetNewsletterArchive,
' which sends the chosen folder, caption filter, date range and sort to a stored procedure. The
' sort state is carried between postbacks in ViewState: InitGrid writes it and RestoreSort reads
' it back.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports Renmenex.Labelling

Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class ArchiveNewsletter
    Inherits System.Web.UI.Page

    Private CULabelling As Labelling.Labelling
    Private ObjID As Integer
    Private Obj As Obj

    Private WebID As String
    Private MaskLanguage As String
    Private LinkLanguage As String

    ''' <summary>
    ''' These initial values give the default sort: grid column 1 (the Created header), by
    ''' CreateDate, newest first. They are reset on every request, so postback handlers must restore
    ''' them from ViewState.
    ''' </summary>
    Private sortIndex As Integer = 1
    Private sortExpression As String = "CreateDate"
    Private sortDirection As String = "DESC"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      MaskLanguage = "0"
      ' If reading the UI language throws, the mask language stays "0".
      Try
        MaskLanguage = CStr(Identity.UILanguageId)
      Catch
      End Try

      WebID = "97"
      If Request.QueryString("WebID") <> "" Then
        WebID = Request.QueryString("WebID")
      End If

      LinkLanguage = UtilCommon.GetDefaultLanguage().ToString
      If Request.QueryString("Lang") <> "" Then
        LinkLanguage = Request.QueryString("Lang")
      End If

      ObjID = 142
      If Request.QueryString("page_id") <> "" Then
        ' A page_id that is not numeric makes this conversion throw.
        ObjID = CType(Request.QueryString("page_id"), Integer)
      End If

      Obj = New Obj
      Obj.Load(ObjID)
      Obj.LanguageCode = Convert.ToInt32(MaskLanguage)
      Obj.WebId = CInt(WebID)

      CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

      ' The labels, lists and grid are built only on the first request; on postbacks the controls
      ' keep their state through view state.
      If Not Page.IsPostBack Then
        Labelling()
        InitList()
        InitGrid()
      End If

    End Sub

    Private Sub Labelling()
      Page.Title = CULabelling.getString("RenmenexDeliveryLabel")
      ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexDeliveryLabel")

      TitleLabel.InnerText = Obj.Caption
      TabLabel.Text = Obj.Caption

      TitlePartLabel.InnerText = CULabelling.getString("NewsletterLabel")

      FolderLabel.Text = CULabelling.getString("FolderLabel")
      FolderDropDownList.ToolTip = CULabelling.getString("FolderLabel")

      FileNameLabel.Text = CULabelling.getString("FilenameLabel")
      FileNameTextBox.ToolTip = CULabelling.getString("FilenameLabel")

      DateLabel.Text = CULabelling.getString("DateLabel")
      DateFromDropDownList.ToolTip = DateLabel.Text + " " + CULabelling.getString("FromLabel")
      DateToDropDownList.ToolTip = DateLabel.Text + " " + CULabelling.getString("ToLabel")

      SearchButton.Text = CULabelling.getString("SearchButton")
      SearchButton.ToolTip = CULabelling.getString("SearchButton")

      ResultTextLiteral.Text = CULabelling.getString("ResultGridLabel") + " "
      NewsletterGrid.Columns(0).HeaderText = CULabelling.getString("NewsletterLabel")
      NewsletterGrid.Columns(1).HeaderText = CULabelling.getString("CreatedLabel")
    End Sub

    Private Sub InitList()
      Dim rubricObj As New Obj(Me.Obj.Id)

      'add folder
      FolderDropDownList.AppendDataBoundItems = True
      ' Because AppendDataBoundItems is set, this placeholder stays ahead of the bound rubrics.
      ' Its value is the current page's own id, so a search with no folder chosen uses the current
      ' object as the rubric.
      FolderDropDownList.Items.Add(New ListItem(CULabelling.getString("SelectFolderLabel"), CStr(Me.Obj.Id)))
      FolderDropDownList.DataSource = rubricObj.Rubrics.NaviRubrics
      FolderDropDownList.DataTextField = "ObjName"
      FolderDropDownList.DataValueField = "id"
      FolderDropDownList.DataBind()

      ' A count of one or less means there is only the placeholder and no sub-rubrics, so the
      ' folder row is hidden.
      If FolderDropDownList.Items.Count <= 1 Then
        FolderEntry.Visible = False
      End If

      Dim i As Integer = 0
      Dim dt1 As Date
      Dim dt2 As Date

      ' dt1 is the first day of the current month, with the current time of day. For example, on
      ' 15 March it is 1 March.
      dt1 = DateAdd(DateInterval.Day, -(Date.Now.Day - 1), Date.Now)
      DateFromDropDownList.Items.Insert(0, CULabelling.getString("FromLabel"))
      ' With this value, the unselected "from" entry sets no practical lower bound.
      DateFromDropDownList.Items(0).Value = "01.01.1900"
      ' Items 1 to 12 are the first days of the previous twelve months. For example, on 15 March,
      ' item 1 is labelled February and has the value 1 February.
      For i = 1 To 12
        DateFromDropDownList.Items.Insert(i, CULabelling.getString("Month" + DateAdd(DateInterval.Month, -i, dt1).Month.ToString + "Label") + " " + DateAdd(DateInterval.Month, -i, dt1).Year.ToString)
        DateFromDropDownList.Items(i).Value = DateAdd(DateInterval.Month, -i, dt1).ToShortDateString
      Next

      dt2 = DateAdd(DateInterval.Day, -(Date.Now.Day - 1), Date.Now)
      DateToDropDownList.Items.Insert(0, CULabelling.getString("ToLabel"))
      ' The unselected "to" entry is tomorrow, so entries created today fall inside the range.
      DateToDropDownList.Items(0).Value = Date.Now.AddDays(1).ToShortDateString
      ' Each item is labelled with the month i months back, but its value is the first day of the
      ' month after it. For example, on 15 March, item 1 is labelled February and has the value 1
      ' March.
      For i = 1 To 12
        DateToDropDownList.Items.Insert(i, CULabelling.getString("Month" + DateAdd(DateInterval.Month, -i, dt1).Month.ToString + "Label") + " " + DateAdd(DateInterval.Month, -i, dt1).Year.ToString)
        DateToDropDownList.Items(i).Value = DateAdd(DateInterval.Month, -(i - 1), dt1).ToShortDateString
      Next
    End Sub

    Private Sub InitGrid()

      ' The sort is saved before binding so that the next postback's RestoreSort and Sorting can
      ' read it.
      ViewState("_sortExpression_") = sortExpression
      ViewState("_sortDirection_") = sortDirection
      ViewState("_sortIndex_") = sortIndex

      Dim nlaView As DataView = GetNewsletterArchive()
      NewsletterGrid.PageSize = 25
      NewsletterGrid.DataSource = nlaView
      NewsletterGrid.DataBind()

      ' This is the total number of rows found, not the number of rows on the current grid page.
      ResultValueLiteral.Text = nlaView.Count.ToString()
    End Sub

    Protected Sub SearchButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SearchButton.Click
      RestoreSort()
      InitGrid()
    End Sub

    ''' <summary>
    ''' This must run before InitGrid on postbacks; otherwise the sort falls back to the field
    ''' defaults.
    ''' </summary>
    Private Sub RestoreSort()
      If ViewState("_sortExpression_") IsNot Nothing Then
        sortExpression = ViewState("_sortExpression_").ToString
        sortDirection = ViewState("_sortDirection_").ToString
      End If
      If ViewState("_sortIndex_") IsNot Nothing Then
        sortIndex = CInt(ViewState("_sortIndex_"))
      End If
    End Sub

    Protected Sub NewsletterGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles NewsletterGrid.RowDataBound

      If e.Row.RowType = DataControlRowType.DataRow Then
        Dim drv As DataRowView = CType(e.Row.DataItem, DataRowView)

        e.Row.Cells(0).Text = CType(drv("Caption"), String)
        e.Row.Cells(1).Text = Convert.ToDateTime(drv("CreateDate")).ToShortDateString
        ' The third cell holds the entry id, which NewsletterGrid_SelectedIndexChanging reads
        ' back.
        e.Row.Cells(2).Text = CType(drv("objID"), String)

        ' A click anywhere on the row posts back "Select$" plus the row index, which raises
        ' SelectedIndexChanging.
        e.Row.Attributes("onclick") = Page.ClientScript.GetPostBackClientHyperlink(NewsletterGrid, "Select$" + e.Row.RowIndex.ToString)
      End If

    End Sub

    Protected Sub NewsletterGrid_SelectedIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSelectEventArgs) Handles NewsletterGrid.SelectedIndexChanging
      ' Controls(2) is the third cell of the row, which RowDataBound filled with objID.
      Dim field As DataControlFieldCell = (CType(NewsletterGrid.Rows(e.NewSelectedIndex).Controls(2), DataControlFieldCell))
      Response.Redirect("page.aspx?parent_id=" + Obj.Id.ToString + "&page_id=" + field.Text + "&lang=" + LinkLanguage + "&WebID=" + Obj.WebId.ToString)
    End Sub

    Protected Sub NewsletterGrid_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles NewsletterGrid.RowCreated
      If e.Row.RowType = DataControlRowType.Header Then
        If String.Empty <> sortExpression Then
          ' The header cell of the sorted column gets the CSS class "ASC" or "DESC".
          e.Row.Cells(sortIndex).CssClass = sortDirection
        End If
      End If
    End Sub

    Protected Sub NewsletterGrid_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles NewsletterGrid.PageIndexChanging
      NewsletterGrid.PageIndex = e.NewPageIndex

      ' The sort is restored so that changing the page keeps the current order.
      RestoreSort()
      InitGrid()
    End Sub

    Protected Sub NewsletterGrid_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles NewsletterGrid.Sorting
      ' The sort expression must have the form "index field". For example, "1 CreateDate" gives
      ' index 1 and field CreateDate. Without a space, the Split returns one element and index 1
      ' throws.
      sortIndex = Convert.ToInt32(e.SortExpression.Split(" "c)(0))
      sortExpression = e.SortExpression.Split(" "c)(1)

      If e.SortExpression <> String.Empty Then
        ' Clicking the same field again reverses its saved direction, so CreateDate DESC becomes
        ' ASC. A different field keeps the default DESC, because RestoreSort is not called here.
        If sortExpression = ViewState("_sortExpression_").ToString Then
          If ViewState("_sortDirection_").ToString = "DESC" Then
            sortDirection = "ASC"
          Else
            sortDirection = "DESC"
          End If
        End If
      End If

      InitGrid()
    End Sub

    Private Function GetNewsletterArchive() As DataView
      ' The array bound of 5 gives six parameters, indexes 0 to 5.
      Dim prm(5) As SqlParameter

      prm(0) = New SqlParameter("@RubricID", FolderDropDownList.SelectedValue)

      If FileNameTextBox.Text.Trim = "" Then
        ' An empty filter is sent as DBNull rather than as an empty string.
        prm(1) = New SqlParameter("@caption", Convert.DBNull)
      Else
        prm(1) = New SqlParameter("@caption", FileNameTextBox.Text.Trim)
      End If
      prm(2) = New SqlParameter("@fromDate", Convert.ToDateTime(DateFromDropDownList.SelectedValue))
      prm(3) = New SqlParameter("@toDate", Convert.ToDateTime(DateToDropDownList.SelectedValue))
      prm(4) = New SqlParameter("@sortExpression", sortExpression)
      prm(5) = New SqlParameter("@sortDirection", sortDirection)

      Dim ds As DataSet
      ds = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_GetNewsletterArchive", prm)

      ' The procedure's first result table is returned as its default view for binding.
      Return ds.Tables(0).DefaultView
    End Function

End Class
