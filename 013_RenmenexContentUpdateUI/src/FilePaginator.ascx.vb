Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' A paging user control that keeps its page index, page size and record count in ViewState and
''' rebuilds its child controls from them. On Load, RenderMethod picks one of two renderers: Refresh
''' draws LinkButtons with back/next links and page-size choices, and Refresh2 draws a table of
''' anchors that post back "Paging_n". A click updates the state and raises onPageIndexChanged.
''' </summary>
Public Class FilePaginator
	Inherits System.Web.UI.UserControl

    ' Property used for displaying specific Render Method (Refresh/Refresh2)
    ' Default Render Method: Refresh
    Private _renderMethod As String = ""
    Public Property RenderMethod As String
        Get
            Return _renderMethod
        End Get
        Set(ByVal value As String)
            _renderMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState so it survives postbacks. It reads "ASC" until it is set.
    ''' </summary>
    Public Property _SortDirection() As String
        Get
            If ViewState("_SortDirection") Is Nothing Then
                Return "ASC"
            Else
                Return ViewState("_SortDirection").ToString()
            End If
        End Get
        Set(ByVal value As String)
            ViewState("_SortDirection") = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState. It reads as an empty string until it is set.
    ''' </summary>
    Public Property _SortField() As String
        Get
            If ViewState("_SortField") Is Nothing Then
                Return ""
            Else
                Return ViewState("_SortField").ToString()
            End If
        End Get
        Set(ByVal value As String)
            ViewState("_SortField") = value
        End Set
    End Property

    ''' <summary>
    ''' Used by _PageSize while ViewState holds no "pageSize".
    ''' </summary>
    Private defaultPageSize As Integer = 10
    ''' <summary>
    ''' Raised with the control as sender, after _CurrentPage or _PageSize has already been updated
    ''' from a click or from a Paging_ postback argument.
    ''' </summary>
    Public Event onPageIndexChanged As EventHandler


    ''' <summary>
    ''' Zero-based page index, so the page labelled 1 is index 0.
    ''' </summary>
    Public Property _CurrentPage() As Integer
        Get
            If ViewState("_CurrentPage") Is Nothing Then
                Return 0
            Else
                Return CInt(ViewState("_CurrentPage"))
            End If
        End Get
        Set(ByVal value As Integer)
            ViewState("_CurrentPage") = value
        End Set
    End Property


    Public Property _TotalPage() As Integer
        Get
            ' Ceiling division of records by page size. For example, 25 records at size 10 give 25
            ' \ 10 = 2, and the remainder 5 adds one page, making 3.
            Dim page As Integer = _TotalRecord \ _PageSize
            If _TotalRecord Mod _PageSize > 0 Then
                page = page + 1
            End If
            Return page
        End Get
        Set(ByVal value As Integer)
            ViewState("totalPage") = value
        End Set
    End Property

    Public Property _PageSize() As Integer
        Get
            If ViewState("pageSize") Is Nothing Then
                Return defaultPageSize
            Else
                Return CInt(ViewState("pageSize"))
            End If
        End Get
        Set(ByVal value As Integer)
            ViewState("pageSize") = value
        End Set
    End Property

    Public Property _TotalRecord() As Integer
        Get
            If ViewState("totalRecord") Is Nothing Then
                Return 0
            Else
                Return CInt(ViewState("totalRecord"))
            End If
        End Get
        Set(ByVal value As Integer)
            ViewState("totalRecord") = value
        End Set
    End Property

    ''' <summary>
    ''' Number of page links Refresh2 shows per block. It also sets the point where Refresh2
    ''' switches from listing every page to showing blocks.
    ''' </summary>
    Private group As Integer = 10

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Seeds the ViewState-backed properties so the first render has state without a postback.
    ''' </summary>
    Public Sub New(ByVal current As Integer, ByVal total As Integer, ByVal size As Integer)
        _CurrentPage = current
        _TotalRecord = total
        _PageSize = size
    End Sub

	Public Sub Refresh(ByVal currentPage As Integer)
		_CurrentPage = currentPage
		' Clearing first means a second call in the same request, for example after a click
		' handler, replaces the links instead of adding duplicates.
		Me.Controls.Clear()

		' Labelling for Pagelist
		Dim iUiLangId As Integer = Identity.UILanguageId
		' Supplies the Back, Next and Display captions in the user's UI language.
		Dim objLabelling As New Labelling.Labelling(iUiLangId)

		'*** Pagelist is only displayed if there are records
		If _TotalRecord > 0 Then
			'*** Validating Data
			If _TotalPage <= 1 Then
				' Clamps the index into range. With 3 pages and a requested index of 5, the index
				' becomes 2.
				_CurrentPage = 0
			ElseIf _TotalPage <= _CurrentPage Then
				_CurrentPage = _TotalPage - 1
			End If

			Dim linkClick As LinkButton
			Dim lit As Literal
			'*** Created Back Word
			If _CurrentPage > 0 And _TotalPage > 1 Then
				' The Back link targets the previous index and is inserted at position 0 so it
				' sits before the page numbers.
				linkClick = New LinkButton()
				linkClick.Text = String.Format("{0} <", objLabelling.getString("BackLabel"))
				linkClick.CommandName = (_CurrentPage - 1).ToString()
				AddHandler linkClick.Click, AddressOf button_Click
				Me.Controls.AddAt(0, linkClick)

				'*** Created Space
				lit = New Literal()
				lit.Text = " | "
				Me.Controls.AddAt(1, lit)
			End If
			'*** Generate List of Page and <, >
			If _TotalPage <= 6 Then
				' With six or fewer pages every number is listed. The link text is one-based while
				' CommandName carries the zero-based index, and the current page is plain text.
				For i As Integer = 0 To _TotalPage - 1
					If i = _CurrentPage Then
						lit = New Literal()
						' ChrW(160) is a non-breaking space, so the spacing is not collapsed by
						' HTML.
						lit.Text = (i + 1).ToString() & ChrW(160) & ChrW(160)
						Me.Controls.Add(lit)
					Else
						linkClick = New LinkButton()
						linkClick.Text = (i + 1).ToString()
						linkClick.CommandName = i.ToString()
						AddHandler linkClick.Click, AddressOf button_Click
						Me.Controls.Add(linkClick)
						lit = New Literal()
						lit.Text = " "
						Me.Controls.Add(lit)
					End If
				Next
			Else
				'*** First link
				If _CurrentPage = 0 Then
					lit = New Literal()
					lit.Text = "1" & ChrW(160) & ChrW(160)
					Me.Controls.Add(lit)

				Else
					linkClick = New LinkButton()
					linkClick.Text = "1"
					linkClick.CommandName = "0"
					AddHandler linkClick.Click, AddressOf button_Click
					Me.Controls.Add(linkClick)
					lit = New Literal()
					lit.Text = " "
					Me.Controls.Add(lit)
				End If

				'*** Locate the Page Index
				Dim idxFrom As Integer = 0
				Dim idxTo As Integer = 0
				' Window indexes with 10 pages: current 0 gives 1 to 3; current 1 or 2 gives 1 to
				' 4; current 7 or 8 gives 5 to 8; current 9 gives 6 to 8; any other current, such
				' as 5, gives 4 to 7.
				If _CurrentPage = 0 Then
					idxFrom = 1
					idxTo = 3
				ElseIf _CurrentPage = 1 OrElse _CurrentPage = 2 Then
					idxFrom = 1
					idxTo = idxFrom + 3
				ElseIf _CurrentPage = _TotalPage - 2 OrElse _CurrentPage = _TotalPage - 3 Then
					idxFrom = (_TotalPage - 5)
					idxTo = idxFrom + 3
				ElseIf _CurrentPage = _TotalPage - 1 Then
					idxFrom = (_TotalPage - 4)
					idxTo = idxFrom + 2
				Else
					idxFrom = _CurrentPage - 1
					idxTo = idxFrom + 3
				End If
				' A leading ellipsis appears only when pages are skipped between the first page
				' (index 0) and the window.
				If idxFrom > 1 Then
					lit = New Literal()
					lit.Text = "..." & ChrW(160) & ChrW(160)
					Me.Controls.Add(lit)
				End If
				For i As Integer = idxFrom To idxTo
					If i = _CurrentPage Then
						lit = New Literal()
						lit.Text = (i + 1).ToString() & ChrW(160) & ChrW(160)
						Me.Controls.Add(lit)
					Else
						linkClick = New LinkButton()
						linkClick.Text = (i + 1).ToString()
						linkClick.CommandName = i.ToString()
						AddHandler linkClick.Click, AddressOf button_Click
						Me.Controls.Add(linkClick)
						lit = New Literal()
						lit.Text = " "
						Me.Controls.Add(lit)
					End If
				Next
				' A trailing ellipsis appears when the window ends before index _TotalPage - 2.
				' With 10 pages, a window ending at 4 shows it, and one ending at 8 does not.
				If (idxTo < (_TotalPage - 2)) Then
					lit = New Literal()
					lit.Text = "..." & ChrW(160) & ChrW(160)
					Me.Controls.Add(lit)
				End If
				'*** Last link
				If _CurrentPage = _TotalPage - 1 Then
					lit = New Literal()
					lit.Text = _TotalPage & ChrW(160) & ChrW(160)
					Me.Controls.Add(lit)
				Else
					linkClick = New LinkButton()
					linkClick.Text = _TotalPage.ToString()
					linkClick.CommandName = (_TotalPage - 1).ToString()
					AddHandler linkClick.Click, AddressOf button_Click
					Me.Controls.Add(linkClick)
					lit = New Literal()
					lit.Text = " "
					Me.Controls.Add(lit)
				End If
			End If
			' The Next link is added only when a later page exists. It targets the index after the
			' current one.
			If _CurrentPage < _TotalPage - 1 Then
				'*** Created Space
				lit = New Literal()
				lit.Text = " | "
				Me.Controls.Add(lit)
				linkClick = New LinkButton()
				linkClick.Text = String.Format("> {0}", objLabelling.getString("NextLabel"))
				linkClick.CommandName = (_CurrentPage + 1).ToString()
				AddHandler linkClick.Click, AddressOf button_Click
				Me.Controls.Add(linkClick)
			End If
			'*** Created Display Label
			lit = New Literal()
			lit.Text = String.Format("    {0}  ", objLabelling.getString("DisplayLabel"))
			Me.Controls.Add(lit)

			'*** Generate List of Page Size option
			Dim items() As Integer = New Integer() {10, 20, 50, 100}
			For Each item As Integer In items
				If item = _PageSize Then
					lit = New Literal()
					lit.Text = item.ToString() & " "
					Me.Controls.Add(lit)
				Else
					linkClick = New LinkButton()
					linkClick.Text = item.ToString()
					linkClick.CommandName = item.ToString()
					AddHandler linkClick.Click, AddressOf PageSizeChanged_Click
					Me.Controls.Add(linkClick)
					lit = New Literal()
					lit.Text = " "
					Me.Controls.Add(lit)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' The anchor is added to Controls before its ClientID is read, so the ID includes the naming
	''' container. Its postback argument "Paging_n" is parsed by control_Prerender.
	''' </summary>
	Private Sub CreateLink(ByVal text As String, ByVal page As Integer)
		Dim link As New HtmlControls.HtmlAnchor()
		link.InnerText = text
		Dim lit As New Literal()
		lit.Text = "<td>"
		Me.Controls.Add(lit)
		Me.Controls.Add(link)
		link.Attributes.Add("href", String.Format("javascript:__doPostBack('{0}','Paging_{1}')", link.ClientID, page))
		lit = New Literal()
		lit.Text = "</td>"
		Me.Controls.Add(lit)
	End Sub

	''' <summary>
	''' Shows pages in blocks of group (10) inside an HTML table, with "..." links that jump to the
	''' neighbouring block.
	''' </summary>
	Public Sub Refresh2(ByVal currentPage As Integer)
		_CurrentPage = currentPage
		Me.Controls.Clear()

		' Labelling for Pagelist
		Dim iUiLangId As Integer = Identity.UILanguageId
		Dim objLabelling As New Labelling.Labelling(iUiLangId)

		'*** Pagelist is only displayed if there are records
		If _TotalRecord > 0 Then
			'*** Validating Data
			If _TotalPage <= 1 Then
				_CurrentPage = 0
			ElseIf _TotalPage <= _CurrentPage Then
				_CurrentPage = _TotalPage - 1
			End If

			Dim lit As Literal
			If _TotalPage >= 1 Then
				lit = New Literal()
				lit.Text = "<table border='0' cellspacing='2' cellpadding='2'><tr class='paging'>"
				Me.Controls.AddAt(0, lit)
			End If
			If _CurrentPage >= group Then
				' This link goes to the last page of the previous block. For current index 23: 23
				' - (23 Mod 10) - 1 = 19.
				CreateLink("...", (_CurrentPage - (_CurrentPage Mod group)) - 1)
			End If

			' With fewer than group pages there is only one block, so every page is listed.
			If _TotalPage < group Then
				For i As Integer = 0 To _TotalPage - 1
					If i = _CurrentPage Then
						lit = New Literal()
						lit.Text = "<td>" & (i + 1).ToString() & "</td>"
						Me.Controls.Add(lit)
					Else
						CreateLink((i + 1).ToString(), i)
					End If
				Next
			Else
				Dim from As Integer = 0
				Dim _to As Integer = 0
				If _CurrentPage < group Then
					from = 0
					_to = group - 1
				Else
					' The block start is rounded down to a multiple of group; current 23 gives
					' from = 20. With 25 pages the block exceeds the total, so _to becomes 20 +
					' (25 - 20 - 1) = 24.
					from = _CurrentPage - (_CurrentPage Mod group)
					If (from + group) <= _TotalPage Then
						_to = (from + group) - 1
					Else
						_to = from + (_TotalPage - from - 1)
					End If
				End If
				If _to >= _TotalPage Then
					_to = _TotalPage - 1
				End If
				For i As Integer = from To _to
					If i = _CurrentPage Then
						lit = New Literal()
						lit.Text = "<td>" & (i + 1).ToString() & "</td>"
						Me.Controls.Add(lit)
					Else
						CreateLink((i + 1).ToString(), i)
					End If
				Next
				' This link goes to the first page of the next block. With 25 pages and from = 0,
				' _to is 9, so the link targets index 10.
				If (from + group) < _TotalPage Then
					CreateLink("...", (_to + 1))
				End If
			End If
			If _TotalPage >= 1 Then
				lit = New Literal()
				lit.Text = "</tr></table>"
				Me.Controls.Add(lit)
			End If
		End If
	End Sub

	''' <summary>
	''' CommandName holds the zero-based target index. Load has already rendered the old page,
	''' because postback events fire after Load, so the links stay stale unless Refresh is called
	''' again.
	''' </summary>
	Private Sub button_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim linkClick As LinkButton
		linkClick = DirectCast(sender, LinkButton)
		_CurrentPage = Integer.Parse(linkClick.CommandName)
		RaiseEvent onPageIndexChanged(Me, e)
	End Sub

	''' <summary>
	''' CommandName holds the new size. _CurrentPage is left unchanged, and the next Refresh clamps
	''' it if it now falls past the last page.
	''' </summary>
	Private Sub PageSizeChanged_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim linkClick As LinkButton
		linkClick = DirectCast(sender, LinkButton)
		_PageSize = Integer.Parse(linkClick.CommandName)
		RaiseEvent onPageIndexChanged(Me, e)
	End Sub

    ' Using Render Method of dualpanel or list alternative
    ' Without or Null: Dualpanel
    Protected Sub Control_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Runs on Load, despite its name. Rebuilding the dynamic LinkButtons on every request is
        ' what lets their Click events fire on postback.
        If (RenderMethod = "Refresh2") Then
            Refresh2(_CurrentPage)
        Else
            Refresh(_CurrentPage)
        End If
    End Sub

	Protected Sub control_Prerender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
		' Refresh2 anchors post "Paging_n" in __EVENTARGUMENT. For example, "Paging_19" sets the
		' index to 19. This happens in PreRender, after Load has already rendered.
		Dim eventArg As String = Request.Form("__EVENTARGUMENT")
        ' In VB, comparing a String with Nothing treats Nothing as empty, so both a missing and an
        ' empty argument skip parsing.
        If (eventArg <> Nothing) Then
            Dim args() As String = eventArg.Split("_"c)
            If args.Length = 2 Then
                If args(0) = "Paging" Then
                    _CurrentPage = Integer.Parse(args(1))
                    RaiseEvent onPageIndexChanged(Me, e)
                End If
            End If
        End If
    End Sub
    End Class
