' Renders a page-number bar and sortable column-header links for one of several paged lists shown
' on the same page. All paging and sort state for every list travels in a single pager query
' value. Render picks the current PagerParameter by CurrentCuListID and then draws the bar. Each
' link's pager value starts with the current list's segment, then '|' and the segments of every
' other list in the collection, followed by all non-pager query pairs of
' PagerParameterCollection.Url. Each segment has the form
' CuListID-pageIndex-encodedSortField-encodedSortDirection. MakeSortLink reads the current
' parameter and the query strings cached during Render, so it must be called after Render has
' found a parameter.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate

Imports Renmenex.Labelling
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpUtility

''' <summary>
''' All inputs come from PagerParameters, CurrentCuListID and IsAsync, which must be set before
''' rendering.
''' </summary>
<ToolboxData("<{0}:ObjectSetEditor runat=server></{0}:ObjectSetEditor>")> _
Public Class PagerEditor
    Inherits WebControl

#Region "Members"

    ''' <summary>
    ''' Shared by every list on the page; its Url is the base of every generated link and its items
    ''' supply the other lists' segments.
    ''' </summary>
    Private mPagerParameters As PagerParameterCollection

    Private mCurrentCuListID As Integer

    ''' <summary>
    ''' Resolved in Render from CurrentCuListID; while it is Nothing, TotalRows, PageSize and
    ''' PageIndex report 0.
    ''' </summary>
    Private mCurrentPagerParameter As PagerParameter

    ''' <summary>
    ''' Query pairs of Url with any pager pair removed, cached by InnerHtml for reuse in every page
    ''' and sort link.
    ''' </summary>
    Private mQueryOfPage As String

    ''' <summary>
    ''' Segments of all other lists joined with '|', cached by InnerHtml; empty when the collection
    ''' holds only the current list.
    ''' </summary>
    Private mOthersQueryParameter As String

    ''' <summary>
    ''' When True, page links go through MakeAsyncLink and the async handler instead of plain hrefs.
    ''' </summary>
    Public IsAsync As Boolean

#End Region

#Region "Properties"


    Public Property PagerParameters() As PagerParameterCollection
        Get
            Return mPagerParameters
        End Get
        Set(ByVal value As PagerParameterCollection)
            mPagerParameters = value
        End Set
    End Property

    Public Property CurrentCuListID() As Integer
        Get
            Return mCurrentCuListID
        End Get
        Set(ByVal value As Integer)
            mCurrentCuListID = value
        End Set
    End Property

    Private ReadOnly Property TotalRows() As Integer
        Get
            If mCurrentPagerParameter Is Nothing Then
                Return 0
            End If

            Return mCurrentPagerParameter.TotalRows
        End Get
    End Property

    Private ReadOnly Property [PageSize]() As Integer
        Get
            If mCurrentPagerParameter Is Nothing Then
                Return 0
            End If

            Return mCurrentPagerParameter.[PageSize]
        End Get
    End Property

    ''' <summary>
    ''' Rounds up to whole pages and never returns less than 1. For 25 rows and page size 10, 25 Mod
    ''' 10 = 5, so (25 - 5) / 10 + 1 = 3; for 20 rows the remainder is 0 and the result is 20 / 10 =
    ''' 2; 0 rows, or a page size of 0 or less, give 1.
    ''' </summary>
    Private ReadOnly Property PageCount() As Integer
        Get
            If TotalRows <= [PageSize] Then
                Return 1
            End If

            If [PageSize] <= 0 Then
                Return 1
            End If

            Dim totalCount As Integer = (TotalRows Mod [PageSize])
            If 0 = totalCount Then
                ' The remainder is zero here, so the division yields an exact whole number before
                ' it is converted back to Integer.
                Return TotalRows / [PageSize]
            End If

            Return (TotalRows - totalCount) / [PageSize] + 1
        End Get
    End Property

    ''' <summary>
    ''' Clamps the stored zero-based index into 0..PageCount-1, so an out-of-range value still marks
    ''' a real page; with 3 pages a stored 7 becomes 2 and -1 becomes 0.
    ''' </summary>
    Private ReadOnly Property PageIndex() As Integer
        Get
            If mCurrentPagerParameter Is Nothing Then
                Return 0
            End If

            Dim currentPageIndex As Integer = mCurrentPagerParameter.PageIndex

            If currentPageIndex >= PageCount Then
                currentPageIndex = PageCount - 1
            End If
            If currentPageIndex < 0 Then
                currentPageIndex = 0
            End If
            Return currentPageIndex
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Both page checks read the clamped PageIndex of mCurrentPagerParameter.
    ''' </summary>
    Private Function IsFirstPage(ByVal para As PagerParameter) As Boolean
        Return (PageIndex + 1) = 1
    End Function

    Private Function IsLastPage(ByVal para As PagerParameter) As Boolean
        Return (PageIndex + 1) >= PageCount
    End Function

    ''' <summary>
    ''' 获取当前参数之外的其他查询的参数（外部的页面查询参数，例如一个页面上显示多个对象集，每个对象集有自己的查询和分页参数，我们将它们叫做Pager参数)。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetQueryOfPage() As String
        ' Url must be set or this throws. Every '?' is stripped, not just the leading one, and the
        ' rest is split on '&'.
        Dim query As String = PagerParameters.Url.Query.Replace("?", "")
        Dim pairs As String() = query.Split("&")
        Dim result As String = String.Empty
        For Each s As String In pairs
            ' Drops any pair whose key or value contains "pager" in any case, so the old pager
            ' value is not repeated; for "?a=1&Pager=2-0-x-y&b=2" the result is "a=1&b=2".
            If s.IndexOf("pager", StringComparison.OrdinalIgnoreCase) < 0 Then
                If result = String.Empty Then
                    result = s
                Else
                    result &= ("&" & s)
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' 根据当前CuListID和PageIndex生成查询参数
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeCurrentQueryParameter(ByVal index As Integer) As String
        ' index is the 1-based number shown in the bar, so the stored page is index - 1; for list
        ' 7 and link 3 the segment starts "7-2-". Sort field and direction pass through
        ' Utility.Base64Encode before joining with '-'.
        Return String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, index - 1, Utility.Base64Encode(mCurrentPagerParameter.SortField), Utility.Base64Encode(mCurrentPagerParameter.SortDirection))
    End Function

    ''' <summary>
    ''' 生成其他对象集的分页查询参数。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeOthersQueryParameter() As String
        Dim result As String = String.Empty
        Dim para As String = String.Empty
        ' Other lists keep their own stored page and sort, unclamped, so paging this list leaves
        ' them as they are.
        For Each p As PagerParameter In PagerParameters
            ' Same key Render used to pick mCurrentPagerParameter, so the current list is not
            ' written twice.
            If CurrentCuListID = p.CuListID Then
                Continue For
            End If

            para = String.Format("{0}-{1}-{2}-{3}", p.CuListID, p.PageIndex, Utility.Base64Encode(p.SortField), Utility.Base64Encode(p.SortDirection))

            If result = String.Empty Then
                result = para
            Else
                ' '|' separates list segments; once the caller prepends the current one the value
                ' reads current|other1|other2.
                result &= ("|" & para)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' 制作分页链接。
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Private Sub MakeLink(ByVal writer As HtmlTextWriter, ByVal index As Integer, ByVal queryOfPage As String, ByVal othersQueryParameter As String)
        ' The page being shown is written as bold text instead of a link.
        If PageIndex = (index - 1) Then
            writer.Write(String.Format("<b>{0}</b>", index))
        Else
            Dim mc = MakeCurrentQueryParameter(index)
            If Not String.IsNullOrEmpty(othersQueryParameter) Then
                mc &= "|" & othersQueryParameter
            End If
            Dim uri As Uri = PagerParameters.Url
            ' The new pager pair comes first and the kept pairs follow; when queryOfPage is empty
            ' the query ends with a bare '&'.
            Dim rawQuery As String = String.Format("pager={0}&{1}", mc, queryOfPage)
            ' Only host, port and path are taken from Url; its scheme is not carried into the
            ' link.
            Dim url As String = String.Format("http://{0}{1}?{2}", uri.Authority, uri.AbsolutePath, rawQuery)
            ' HtmlAttributeEncode keeps '&' and quotes in the URL from breaking out of the href
            ' attribute.
            writer.Write(String.Format("<a href=""{0}"">{1}</a>", HtmlAttributeEncode(url), index))
        End If
    End Sub

    Private Sub InnerHtml(ByVal writer As HtmlTextWriter)
        Dim pages As Integer = PageCount

        ' The cached query strings are filled before the early return so MakeSortLink can use them
        ' even when the list fits on one page and no bar is drawn.
        mQueryOfPage = GetQueryOfPage()
        mOthersQueryParameter = MakeOthersQueryParameter()

        ' A single page writes no markup at all.
        If pages <= 1 Then
            Return
        End If

        ' WriteBeginTag leaves the tag open so the class attribute can be added before
        ' TagRightChar closes it.
        writer.WriteBeginTag("table")
        writer.WriteAttribute("class", "pager")
        writer.WriteLine(HtmlTextWriter.TagRightChar)

        writer.WriteBeginTag("tr")
        writer.WriteLine(HtmlTextWriter.TagRightChar)

        ' One cell per page, numbered from 1, each holding either a link or the bold current
        ' number.
        For i As Integer = 1 To PageCount
            writer.WriteBeginTag("td")
            writer.WriteAttribute("align", "left")
            writer.WriteLine(HtmlTextWriter.TagRightChar)

            If Me.IsAsync Then
                Me.MakeAsyncLink(writer, i, mQueryOfPage, mOthersQueryParameter)
            Else
                MakeLink(writer, i, mQueryOfPage, mOthersQueryParameter)
            End If
            writer.WriteEndTag("td")
        Next

        writer.WriteEndTag("tr")
        writer.WriteEndTag("table")


    End Sub

    ''' <summary>
    ''' 生成排序参数
    ''' </summary>
    ''' <param name="headerName"></param>
    ''' <param name="sField"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeSortLink(ByVal headerName As String, ByVal sField As String) As String
        ' Reads mCurrentPagerParameter, which Render sets; before that, or if Render found no
        ' parameter, the member access below throws a NullReferenceException.
        Dim sortPara As String = String.Empty
        Dim arrow As String = ""
        ' Clicking the column already sorted flips its direction and shows an arrow for the
        ' current one; any other column starts at ASC with no arrow. The page index is taken as
        ' stored, not clamped.
        If sField.Equals(Me.mCurrentPagerParameter.SortField, StringComparison.CurrentCultureIgnoreCase) Then
            If mCurrentPagerParameter.SortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                arrow = "<span class=""sortarrow"" id=""asc"" sortdir=""down"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
                sortPara = String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, mCurrentPagerParameter.PageIndex, Utility.Base64Encode(sField), Utility.Base64Encode("DESC"))
            Else
                arrow = "<span class=""sortarrow"" id=""desc"" sortdir=""up"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
                sortPara = String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, mCurrentPagerParameter.PageIndex, Utility.Base64Encode(sField), Utility.Base64Encode("ASC"))
            End If
        Else
            sortPara = String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, mCurrentPagerParameter.PageIndex, Utility.Base64Encode(sField), Utility.Base64Encode("ASC"))
        End If

        ' Other lists' segments are appended so they keep their page and sort after this re-sort.
        If Not String.IsNullOrEmpty(mOthersQueryParameter) Then
            sortPara &= "|" & mOthersQueryParameter
        End If

        Dim uri As Uri = PagerParameters.Url
        Dim rawQuery As String = String.Format("pager={0}&{1}", sortPara, mQueryOfPage)
        Dim url As String = String.Format("http://{0}{1}?{2}", uri.Authority, uri.AbsolutePath, rawQuery)

        ' The header text is HTML-encoded, while the arrow markup is written as is.
        Return String.Format("<a href=""{0}"">{1}{2}</a>", HtmlAttributeEncode(url), HtmlEncode(headerName), arrow)

    End Function

    ' iwm 2010-09-14 方法有二个重载方法，其中多余的参数仅限用于iwn过扩展实现的 in-page editing
    Public Function MakeSortLink(ByVal headerName As String, ByVal sField As String, ByVal objSetID As Integer, ByVal position As Integer) As String
        ' Builds the same pager URL as the two-argument overload, but hands it to script handlers
        ' instead of the href.
        Dim sortPara As String = String.Empty
        Dim arrow As String = ""
        If sField.Equals(Me.mCurrentPagerParameter.SortField, StringComparison.CurrentCultureIgnoreCase) Then
            If mCurrentPagerParameter.SortDirection.Equals("ASC", StringComparison.CurrentCultureIgnoreCase) Then
                arrow = "<span class=""sortarrow"" id=""asc"" sortdir=""down"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
                sortPara = String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, mCurrentPagerParameter.PageIndex, Utility.Base64Encode(sField), Utility.Base64Encode("DESC"))
            Else
                arrow = "<span class=""sortarrow"" id=""desc"" sortdir=""up"">&nbsp;&nbsp;&nbsp;&nbsp;</span>"
                sortPara = String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, mCurrentPagerParameter.PageIndex, Utility.Base64Encode(sField), Utility.Base64Encode("ASC"))
            End If
        Else
            sortPara = String.Format("{0}-{1}-{2}-{3}", mCurrentPagerParameter.CuListID, mCurrentPagerParameter.PageIndex, Utility.Base64Encode(sField), Utility.Base64Encode("ASC"))
        End If

        If Not String.IsNullOrEmpty(mOthersQueryParameter) Then
            sortPara &= "|" & mOthersQueryParameter
        End If

        Dim uri As Uri = PagerParameters.Url
        Dim rawQuery As String = String.Format("pager={0}&{1}", sortPara, mQueryOfPage)
        Dim url As String = String.Format("http://{0}{1}?{2}", uri.Authority, uri.AbsolutePath, rawQuery)

        ' Double-click passes objSetID, position and the header joined by '§' to sendClick; the
        ' header is script-escaped, then attribute-encoded, because it sits in a quoted JavaScript
        ' string inside an HTML attribute.
        Dim newWindowAttr As String = String.Format("ondblclick=""sendClick('{0}§{1}§{2}');"" ", objSetID, position, HtmlAttributeEncode(JavaScriptStringEncode(headerName)))

        Dim onclickAttr As String = ""
        ' The async case points the URL at ObjectSetEditorAsync.ashx instead of page.aspx and
        ' passes objSetID both as a number and as a quoted string.
        If Me.IsAsync Then
            onclickAttr = String.Format("onclick=""delaySortAsync({1}, '{0}', '{1}'); return false;"" ", HtmlAttributeEncode(JavaScriptStringEncode(url.Replace("page.aspx", "ObjectSetEditorAsync.ashx"))), objSetID, "")
        Else
            onclickAttr = String.Format("onclick=""delaySort('{0}'); return false;"" ", HtmlAttributeEncode(JavaScriptStringEncode(url)))
        End If


        ' href is "#" and each handler returns false, so navigation happens only through the
        ' script.
        Return String.Format("<a href=""#"" {0} {3}>{1}{2}</a>", onclickAttr, HtmlEncode(headerName), arrow, newWindowAttr)

    End Function


    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' GetItem matches on CuListID as text, so CurrentCuListID must equal some item's CuListID.
        mCurrentPagerParameter = CType(Me.PagerParameters.GetItem(Me.CurrentCuListID.ToString()), PagerParameter)

        ' With no matching parameter nothing is written and the cached query fields are not
        ' refreshed.
        If mCurrentPagerParameter Is Nothing Then
            Return
        End If

        InnerHtml(writer)
    End Sub

    ''' <summary>
    ''' Async make async link.
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <param name="index"></param>
    ''' <param name="queryOfPage"></param>
    ''' <param name="othersQueryParameter"></param>
    Private Sub MakeAsyncLink(ByVal writer As HtmlTextWriter, ByVal index As Integer, ByVal queryOfPage As String, ByVal othersQueryParameter As String)
        ' As in MakeLink, the page being shown is plain bold text.
        If PageIndex = (index - 1) Then
            writer.Write(String.Format("<b>{0}</b>", index))
        Else
            Dim mc = MakeCurrentQueryParameter(index)
            If Not String.IsNullOrEmpty(othersQueryParameter) Then
                mc &= "|" & othersQueryParameter
            End If
            Dim uri As Uri = PagerParameters.Url
            Dim rawQuery As String = String.Format("pager={0}&{1}", mc, queryOfPage)
            ' ObjectSetId is added only when no kept pair already contains that text in any case,
            ' so the page query's own value is not repeated.
            If rawQuery.IndexOf("objectsetid", StringComparison.CurrentCultureIgnoreCase) < 0 Then
                rawQuery &= "&ObjectSetId=" & mCurrentPagerParameter.CuListID
            End If
            Dim url As String = String.Format("http://{0}{1}?{2}", uri.Authority, uri.AbsolutePath, rawQuery)
            ' Swaps the page for the async handler and renames a Path pair to OpenPath; rawQuery
            ' starts with pager=, so every kept pair follows '&' and a Path pair anywhere in the
            ' page query is caught. Both replacements are case-sensitive.
            url = url.Replace("page.aspx", "ObjectSetEditorAsync.ashx").Replace("&Path=", "&OpenPath=")

            ' 将async的url放入data属性中, 避免 iPad, iPhone 不能识别一些特殊字符(如: {) 的BUG
            writer.Write(String.Format("<a href=""#"" onclick=""pagingAsync(this); return false;"" data-href=""{0}"" data-objset-id=""{2}"">{1}</a>",
                                       HtmlAttributeEncode(url), index, Me.mCurrentPagerParameter.CuListID))
        End If
    End Sub

#End Region

End Class

#Region "Pager parameters"

''' <summary>
''' Paging and sort state for one list, keyed by CuListID; the parameterless constructor gives page
''' 0, page size 0, sort by "position" ASC.
''' </summary>
Public Class PagerParameter

#Region "Ctor"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' sortDirection is stored as given, without the check the SortDirection setter applies.
    ''' </summary>
    Public Sub New(ByVal cuListID As Integer, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortField As String, ByVal sortDirection As String)
        mCuListID = cuListID
        mPageIndex = pageIndex
        mPageSize = pageSize
        mSortField = sortField
        mSortDirection = sortDirection
    End Sub

#End Region

#Region "Members"
    Private mCuListID As Integer = 0

    Private mPageIndex As Integer = 0

    ''' <summary>
    ''' A page size of 0 makes PagerEditor treat the whole list as one page.
    ''' </summary>
    Private mPageSize As Integer = 0

    Private mSortField As String = "position"

    Private mSortDirection As String = "ASC"

    ''' <summary>
    ''' Starts at 0 until the caller assigns the row count, which PagerEditor needs to compute
    ''' PageCount.
    ''' </summary>
    Private mTotalRows As Integer

#End Region

#Region "Properties"

    Public Property CuListID() As Integer
        Get
            Return mCuListID
        End Get
        Set(ByVal value As Integer)
            mCuListID = value
        End Set
    End Property
    Public Property PageIndex() As Integer
        Get
            Return mPageIndex
        End Get
        Set(ByVal value As Integer)
            mPageIndex = value
        End Set
    End Property
    Public Property [PageSize]() As Integer
        Get
            Return mPageSize
        End Get
        Set(ByVal value As Integer)
            mPageSize = value
        End Set
    End Property
    Public Property SortField() As String
        Get
            Return mSortField
        End Get
        Set(ByVal value As String)
            mSortField = value
        End Set
    End Property
    ''' <summary>
    ''' 只能为ASC或者DESC，且不区分大小写。其他将抛异常.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortDirection() As String
        Get
            Return mSortDirection
        End Get
        Set(ByVal value As String)
            ' Anything other than asc or desc, in any case, is stored as "ASC"; a valid value
            ' keeps its casing, so "Desc" stays "Desc". A Nothing value throws because Equals is
            ' called on it.
            If Not value.Equals("asc", StringComparison.CurrentCultureIgnoreCase) And Not value.Equals("desc", StringComparison.CurrentCultureIgnoreCase) Then
                mSortDirection = "ASC"
            Else
                mSortDirection = value
            End If
        End Set
    End Property
    Public Property TotalRows() As Integer
        Get
            Return mTotalRows
        End Get
        Set(ByVal value As Integer)
            mTotalRows = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' List wrapper over a List(Of PagerParameter) that also carries the page Url used to build all
''' links.
''' </summary>
Public Class PagerParameterCollection
    Implements IList(Of PagerParameter)

    Public Sub New()
        _items = New List(Of PagerParameter)
    End Sub

    Private _url As Uri

    Private _items As IList(Of PagerParameter)

    Public Property Url() As Uri
        Get
            Return _url
        End Get
        Set(ByVal value As Uri)
            _url = value
        End Set
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of PagerParameter).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of PagerParameter).Count
        Get
            Return _items.Count
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As PagerParameter Implements System.Collections.Generic.IList(Of PagerParameter).Item
        Get
            Return _items(index)
        End Get
        Set(ByVal value As PagerParameter)
            _items(index) = value
        End Set
    End Property

    Public Function Contains(ByVal item As PagerParameter) As Boolean Implements System.Collections.Generic.ICollection(Of PagerParameter).Contains
        Return _items.Contains(item)
    End Function

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of PagerParameter).Clear
        _items.Clear()
    End Sub

    ''' <summary>
    ''' Skips an item already present; Contains uses default equality and PagerParameter does not
    ''' override Equals, so only the same instance is skipped and two objects with one CuListID can
    ''' both be added.
    ''' </summary>
    Public Sub Add(ByVal item As PagerParameter) Implements System.Collections.Generic.ICollection(Of PagerParameter).Add
        If Not Me.Contains(item) Then
            _items.Add(item)
        End If
    End Sub

    Public Function Remove(ByVal item As PagerParameter) As Boolean Implements System.Collections.Generic.ICollection(Of PagerParameter).Remove
        Return _items.Remove(item)
    End Function

    Public Sub CopyTo(ByVal array() As PagerParameter, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of PagerParameter).CopyTo
        _items.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of PagerParameter) Implements System.Collections.Generic.IEnumerable(Of PagerParameter).GetEnumerator

        Return _items.GetEnumerator()

    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        Return _items.GetEnumerator()

    End Function

    Public Function IndexOf(ByVal item As PagerParameter) As Integer Implements System.Collections.Generic.IList(Of PagerParameter).IndexOf

        Return _items.IndexOf(item)

    End Function

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of PagerParameter).RemoveAt
        _items.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Insert and the indexer setter add without the duplicate check that Add makes.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal item As PagerParameter) Implements System.Collections.Generic.IList(Of PagerParameter).Insert
        _items.Insert(index, item)
    End Sub


    ''' <summary>
    ''' Linear search comparing each CuListID's text with key; returns the first match, or Nothing
    ''' when none matches or key is Nothing. Typed as Object, so callers cast, as Render does.
    ''' </summary>
    Public Function GetItem(ByVal key As String) As Object
        If key Is Nothing Then
            Return Nothing
        End If
        For Each item As PagerParameter In Me
            If item.CuListID.ToString() = key Then
                Return item
            End If
        Next
        Return Nothing
    End Function
End Class

#End Region
