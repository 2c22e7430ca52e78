' A web user control that builds a page-navigation bar from a record count and a page size, both
' kept in ViewState. On every Load it clears and rebuilds its child controls with one of two
' layouts, picked by RenderMethod. Refresh emits Back and Next LinkButtons, a window of page
' numbers and page-size choices. Refresh2 emits an HTML table of anchors in blocks of ten, and
' each anchor posts back the argument "Paging_n". LinkButton clicks are handled by the click
' handlers, and anchor postbacks are parsed at PreRender. Each path stores the new zero-based
' page, or the new page size, and then raises onPageIndexChanged.
Imports Renmenex.Labelling
Imports System.Web.UI.WebControls
Imports System.Web.UI

Public Class Paginator
    Inherits UserControl

    ''' <summary>
    ''' Returned by _PageSize until a size has been stored in ViewState.
    ''' </summary>
    Private defaultPageSize As Integer = 10
    ''' <summary>
    ''' Block size for Refresh2: fewer pages than this are all listed, and otherwise pages are shown
    ''' ten at a time with "..." links between blocks.
    ''' </summary>
    Private group As Integer = 10
    ''' <summary>
    ''' "Refresh2" selects the table layout at Load; any other value, including the empty default,
    ''' selects Refresh.
    ''' </summary>
    Public Property RenderMethod As String = ""
    ''' <summary>
    ''' Kept in ViewState so it survives postbacks; reads as "ASC" until set.
    ''' </summary>
    Public Property _SortDirection() As String
        Get
            If Me.ViewState("_SortDirection") Is Nothing Then
                Return "ASC"
            Else
                Return Me.ViewState("_SortDirection").ToString()
            End If
        End Get
        Set(ByVal Value As String)
            Me.ViewState("_SortDirection") = Value
        End Set
    End Property
    Public Property _SortField() As String
        Get
            If Me.ViewState("_SortField") Is Nothing Then
                Return ""
            Else
                Return Me.ViewState("_SortField").ToString()
            End If
        End Get
        Set(ByVal Value As String)
            Me.ViewState("_SortField") = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised after the new page index or page size has already been stored, so handlers can read
    ''' the updated properties.
    ''' </summary>
    Public Event onPageIndexChanged As EventHandler
    ''' <summary>
    ''' Zero-based page index; the numbers shown to the user are this value plus one.
    ''' </summary>
    Public Property _CurrentPage() As Integer
        Get
            If Me.ViewState("_CurrentPage") Is Nothing Then
                Return 0
            Else
                Return CInt(Me.ViewState("_CurrentPage"))
            End If
        End Get
        Set(ByVal Value As Integer)
            Me.ViewState("_CurrentPage") = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed rather than read from ViewState, by ceiling division: 25 records at size 10 give 25
    ''' \ 10 = 2, and the remainder 5 adds one, so 3 pages.
    ''' </summary>
    Public Property _TotalPage() As Integer
        Get
            Dim iTotalPage As Integer = _TotalRecord \ _PageSize
            If _TotalRecord Mod _PageSize > 0 Then iTotalPage += 1
            Return iTotalPage
        End Get
        Set(ByVal Value As Integer)
            Me.ViewState("totalPage") = Value
        End Set
    End Property
    Public Property _PageSize() As Integer
        Get
            If Me.ViewState("pageSize") Is Nothing Then
                Return defaultPageSize
            Else
                Return CInt(Me.ViewState("pageSize"))
            End If
        End Get
        Set(ByVal Value As Integer)
            Me.ViewState("pageSize") = Value
        End Set
    End Property
    Public Property _TotalRecord() As Integer
        Get
            If Me.ViewState("totalRecord") Is Nothing Then
                Return 0
            Else
                Return CInt(Me.ViewState("totalRecord"))
            End If
        End Get
        Set(ByVal Value As Integer)
            Me.ViewState("totalRecord") = Value
        End Set
    End Property


    Public Sub New()
    End Sub
    ''' <summary>
    ''' The values go straight into ViewState through the property setters.
    ''' </summary>
    Public Sub New(ByVal current As Integer, ByVal total As Integer, ByVal size As Integer)
        _CurrentPage = current
        _TotalRecord = total
        _PageSize = size
    End Sub

    ''' <summary>
    ''' Clears all child controls first, so calling it again, at Load and after a page change, never
    ''' duplicates links. With zero records the control stays empty.
    ''' </summary>
    Public Sub Refresh(ByVal currentPage As Integer)
        _CurrentPage = currentPage
        Me.Controls.Clear()
        Dim languageId As Integer = Identity.UILanguageId
        Dim labelling As Labelling.Labelling = New Labelling.Labelling(languageId)
        Dim lnkbtn As LinkButton

        If _TotalRecord > 0 Then
            'last page
            If _TotalPage <= 1 Then
                ' With one page the index is forced to 0. An index past the end, for example 5
                ' with 3 pages, becomes the last page, 2.
                _CurrentPage = 0
            ElseIf (_TotalPage <= _CurrentPage) Then
                _CurrentPage = _TotalPage - 1
            End If

            'dont show back on first page
            If _CurrentPage > 0 And _TotalPage > 1 Then
                ' The controls were just cleared, so AddAt(0) and AddAt(1) put the Back link and
                ' its separator at the start.
                lnkbtn = New LinkButton
                lnkbtn.Text = String.Format("{0} <", labelling.getString("BackLabel"))
                ' CommandName carries the target zero-based page index, which Button_Click parses
                ' back into _CurrentPage.
                lnkbtn.CommandName = (_CurrentPage - 1).ToString
                AddHandler lnkbtn.Click, AddressOf Button_Click
                Controls.AddAt(0, lnkbtn)

                Dim litblank As Literal = New Literal
                litblank.Text = " | "
                Me.Controls.AddAt(1, litblank)
            End If

            'all pages
            If _TotalPage <= 6 Then
                ' Up to six pages are all listed. The current page is plain text followed by two
                ' non-breaking spaces, and every other page is a link followed by a space.
                Dim litblank As Literal
                For i As Integer = 0 To (_TotalPage - 1)
                    If i = _CurrentPage Then
                        litblank = New Literal
                        litblank.Text = (i + 1).ToString & ChrW(160) & ChrW(160)
                        Me.Controls.Add(litblank)
                    Else
                        lnkbtn = New LinkButton
                        lnkbtn.Text = (i + 1).ToString
                        lnkbtn.CommandName = i.ToString
                        AddHandler lnkbtn.Click, AddressOf Button_Click
                        Me.Controls.Add(lnkbtn)

                        litblank = New Literal
                        litblank.Text = " "
                        Me.Controls.Add(litblank)
                    End If
                Next

            Else
                'first page
                Dim litblank As Literal
                ' More than six pages: the first and last pages always appear, with a short window
                ' around the current page between them.
                If _CurrentPage = 0 Then
                    litblank = New Literal
                    litblank.Text = "1" & ChrW(160) & ChrW(160)
                    Me.Controls.Add(litblank)
                Else
                    lnkbtn = New LinkButton
                    lnkbtn.Text = "1"
                    lnkbtn.CommandName = "0"
                    AddHandler lnkbtn.Click, AddressOf Button_Click
                    Me.Controls.Add(lnkbtn)

                    litblank = New Literal
                    litblank.Text = " "
                    Me.Controls.Add(litblank)
                End If

                '-------get pages to display
                Dim startIndex As Integer = 0
                Dim endIndex As Integer = 0
                ' Window indices for 10 pages (0 to 9): current 0 gives 1 to 3; current 1 or 2
                ' gives 1 to 4; current 7 or 8 gives 5 to 8; current 9 gives 6 to 8; current 5
                ' gives 4 to 6.
                If _CurrentPage = 0 Then
                    startIndex = 1
                    endIndex = 3

                ElseIf _CurrentPage = 1 OrElse _CurrentPage = 2 Then
                    startIndex = 1
                    endIndex = startIndex + 3

                ElseIf _CurrentPage = (_TotalPage - 2) OrElse _CurrentPage = (_TotalPage - 3) Then
                    startIndex = _TotalPage - 5
                    endIndex = startIndex + 3

                ElseIf _CurrentPage = (_TotalPage - 1) Then
                    startIndex = _TotalPage - 4
                    endIndex = startIndex + 2
                Else
                    startIndex = _CurrentPage - 1
                    endIndex = startIndex + 3

                End If
                '-------------end

                'omitted sign
                If startIndex > 1 Then
                    litblank = New Literal
                    litblank.Text = "..." & ChrW(160) & ChrW(160)
                    Me.Controls.Add(litblank)
                End If

                For i As Integer = startIndex To endIndex
                    If i = _CurrentPage Then
                        litblank = New Literal
                        litblank.Text = (i + 1).ToString & ChrW(160) & ChrW(160)
                        Me.Controls.Add(litblank)
                    Else
                        lnkbtn = New LinkButton
                        lnkbtn.Text = (i + 1).ToString
                        lnkbtn.CommandName = i.ToString
                        AddHandler lnkbtn.Click, AddressOf Button_Click
                        Me.Controls.Add(lnkbtn)

                        litblank = New Literal
                        litblank.Text = " "
                        Me.Controls.Add(litblank)
                    End If
                Next

                'omitted sign
                If endIndex < _TotalPage - 2 Then
                    litblank = New Literal
                    litblank.Text = "..." & ChrW(160) & ChrW(160)
                    Me.Controls.Add(litblank)
                End If

                'last page
                If _CurrentPage = _TotalPage - 1 Then
                    litblank = New Literal
                    litblank.Text = _TotalPage & ChrW(160) & ChrW(160)
                    Me.Controls.Add(litblank)
                Else
                    lnkbtn = New LinkButton
                    lnkbtn.Text = _TotalPage.ToString
                    lnkbtn.CommandName = (_TotalPage - 1).ToString
                    AddHandler lnkbtn.Click, AddressOf Button_Click
                    Me.Controls.Add(lnkbtn)

                    litblank = New Literal
                    litblank.Text = " "
                    Me.Controls.Add(litblank)
                End If

            End If

            'dont show next on last page
            If _CurrentPage < _TotalPage - 1 Then
                ' The Next link and its leading separator are added only when a later page exists.
                Dim litblank As Literal = New Literal
                litblank.Text = " | "
                Me.Controls.Add(litblank)

                lnkbtn = New LinkButton
                lnkbtn.Text = String.Format("> {0}", labelling.getString("NextLabel"))
                lnkbtn.CommandName = (_CurrentPage + 1).ToString
                AddHandler lnkbtn.Click, AddressOf Button_Click
                Me.Controls.Add(lnkbtn)
            End If

            'show 10, 20, 50, 100
            Dim litblank3 As Literal = New Literal
            litblank3.Text = String.Format("    {0}  ", labelling.getString("DisplayLabel"))
            Me.Controls.Add(litblank3)

            ' Fixed size choices. The active size is plain text. If _PageSize holds any other
            ' value, for example 15 from the constructor, all four appear as links.
            For Each size As Integer In New Integer() {10, 20, 50, 100}
                If size = _PageSize Then
                    litblank3 = New Literal
                    litblank3.Text = size.ToString() & " "
                    Me.Controls.Add(litblank3)
                Else
                    lnkbtn = New LinkButton
                    lnkbtn.Text = size.ToString
                    lnkbtn.CommandName = size.ToString
                    ' Page-size links use a separate handler, which stores the size instead of a
                    ' page index.
                    AddHandler lnkbtn.Click, AddressOf PageSizeChanged_Click
                    Me.Controls.Add(lnkbtn)

                    litblank3 = New Literal
                    litblank3.Text = " "
                    Me.Controls.Add(litblank3)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Wraps an HtmlAnchor in literal &lt;td&gt; tags. The anchor is added to Controls before its
    ''' ClientID is read for the href, so the ID is computed inside this control. Its "Paging_n"
    ''' argument is handled in control_Prerender, not by an anchor event.
    ''' </summary>
    Private Sub CreateLink(ByVal text As String, ByVal page As Integer)

        Dim link As HtmlControls.HtmlAnchor = New HtmlControls.HtmlAnchor()
        link.InnerText = text
        Dim container As Literal = New Literal()
        container.Text = "<td>"
        Me.Controls.Add(container)
        Me.Controls.Add(link)
        link.Attributes.Add("href", String.Format("javascript:__doPostBack('{0}','Paging_{1}')", link.ClientID, page))
        container = New Literal()
        container.Text = "</td>"
        Me.Controls.Add(container)

    End Sub
    ''' <summary>
    ''' Table layout: builds a row of cells between opening and closing table literals. Out-of-range
    ''' page indices are clamped the same way as in Refresh.
    ''' </summary>
    Public Sub Refresh2(ByVal currentPage As Integer)
        Me._CurrentPage = currentPage
        Me.Controls.Clear()

        Dim languageId As Integer = Identity.UILanguageId
        Dim labelling As Labelling.Labelling = New Labelling.Labelling(languageId)


        If Me._TotalRecord > 0 Then
            'last page
            If Me._TotalPage <= 1 Then
                Me._CurrentPage = 0
            ElseIf Me._TotalPage <= Me._CurrentPage Then
                Me._CurrentPage = Me._TotalPage - 1
            End If

            If Me._TotalPage >= 1 Then
                Dim litblank As Literal = New Literal
                litblank.Text = "<table border='0' cellspacing='2' cellpadding='2'><tr class='paging'>"
                Me.Controls.AddAt(0, litblank)
            End If

            If Me._CurrentPage >= Me.group Then
                ' This link goes back to the last page of the previous block. Current 23 gives 23
                ' - 3 - 1 = 19, shown as 20.
                Me.CreateLink("...", Me._CurrentPage - (Me._CurrentPage Mod Me.group) - 1)
            End If

            If Me._TotalPage < Me.group Then
                For i As Integer = 0 To (Me._TotalPage - 1)
                    If i = Me._CurrentPage Then
                        Dim litblank As Literal = New Literal
                        litblank.Text = "<td>" & (i + 1).ToString & "</td>"
                        Me.Controls.Add(litblank)
                    Else
                        CreateLink((i + 1).ToString, i)
                    End If
                Next
            Else
                Dim startIndex As Integer = 0
                Dim endIndex As Integer = 0

                ' The block start is the current index rounded down to a multiple of ten. For 25
                ' pages and current 23: start 20, and 30 exceeds 25, so end = 20 + (25 - 20 - 1) =
                ' 24.
                If Me._CurrentPage < Me.group Then
                    startIndex = 0
                    endIndex = Me.group - 1
                Else
                    startIndex = Me._CurrentPage - (Me._CurrentPage Mod Me.group)
                    If startIndex + Me.group <= Me._TotalPage Then
                        endIndex = startIndex + Me.group - 1
                    Else
                        endIndex = startIndex + (Me._TotalPage - startIndex - 1)
                    End If
                End If

                If endIndex >= Me._TotalPage Then
                    endIndex = Me._TotalPage - 1
                End If

                For i As Integer = startIndex To endIndex
                    If i = Me._CurrentPage Then
                        Dim litblank As Literal = New Literal
                        litblank.Text = "<td>" & (i + 1).ToString & "</td>"
                        Me.Controls.Add(litblank)
                    Else
                        CreateLink((i + 1).ToString, i)
                    End If
                Next

                ' A forward "..." link opens the first page of the next block. For 25 pages
                ' showing 10 to 19, 20 < 25, so it links to index 20.
                If startIndex + Me.group < Me._TotalPage Then
                    CreateLink("...", endIndex + 1)
                End If
            End If

            If Me._TotalPage >= 1 Then
                Dim litblank As Literal = New Literal
                litblank.Text = "</tr></table>"
                Me.Controls.Add(litblank)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only stores the index and raises the event; the links already rendered at Load are not
    ''' rebuilt here.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rtn As LinkButton = CType(sender, LinkButton)
        _CurrentPage = Integer.Parse(rtn.CommandName)
        RaiseEvent onPageIndexChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The current page index is left unchanged; the next Refresh clamps it if the larger page size
    ''' leaves fewer pages.
    ''' </summary>
    Private Sub PageSizeChanged_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rtn As LinkButton = CType(sender, LinkButton)
        _PageSize = Integer.Parse(rtn.CommandName)
        RaiseEvent onPageIndexChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Despite its name, this runs on Load. Rebuilding on every load, postbacks included, recreates
    ''' the dynamic LinkButtons before postback events are dispatched, so their Click handlers can
    ''' fire.
    ''' </summary>
    Protected Sub Control_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If RenderMethod = "Refresh2" Then
            Refresh2(Me._CurrentPage)
        Else
            Refresh(Me._CurrentPage)
        End If
    End Sub

    ''' <summary>
    ''' Reads the argument sent by the __doPostBack anchors from CreateLink. For example, "Paging_7"
    ''' sets page 7. Other arguments are ignored, and a non-numeric suffix makes Integer.Parse
    ''' throw.
    ''' </summary>
    Protected Sub control_Prerender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim [event] As String = Me.Request.Form("__EVENTARGUMENT")
        ' In VB a string compared with Nothing using <> treats null and "" alike, so both skip the
        ' parsing.
        If [event] <> Nothing Then
            Dim s As String() = [event].Split("_"c)
            If (s.Length = 2) AndAlso (s(0) = "Paging") Then
                _CurrentPage = Integer.Parse(s(1))
                RaiseEvent onPageIndexChanged(Me, e)
            End If
        End If
    End Sub
End Class
