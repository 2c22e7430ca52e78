' Renders a link to a content page, optionally wrapped in a tag, or just one of that page's
' properties. When Name is set, getParentContainer finds the page by walking up the control tree
' to the nearest container, template control, navigation item or object-set item. It picks the
' page there by index or name, and otherwise loads it by id or name. Render then resolves a
' RedirectPage property to another page, a navigation entry or an external address. It writes the
' anchor with classes chosen by the active state through ParseCssClass, and a title built by
' BuildLinkTitle. Child content, if any, becomes the link text.
Imports System.Web.UI
Imports Renmenex.ContentUpdate.Utility
Imports System.Text.RegularExpressions
Imports System.Web
Imports Renmenex.utility
Imports System.Web.UI.WebControls
Imports System.Resources
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports Renmenex.Labelling
Imports Renmenex.Contact
Imports System.Threading.Thread

Public Class CUPageLink
    Inherits Panel

    ''' <summary>
    ''' Target page; set through PageLink, and when Name is non-empty it may be replaced by
    ''' getParentContainer on each render.
    ''' </summary>
    Private mPagelink As Page
    ''' <summary>
    ''' Page resolved from a RedirectPage value given as [n] or as a number; when set, its Link
    ''' becomes the href.
    ''' </summary>
    Private mRedirectedPagelink As Page
    Private mClass As String
    Private mActiveClass As String
    Private mTagClass As String
    Private mActiveTagClass As String
    Private mName As String
    Private mProperty As String
    Private mTag As String
    Private mHtmlID As String
    Private mParentpage As Boolean
    Private mTitle As String
    ''' <summary>
    ''' Set by SetActive; switches the link class and the wrapper class to their Active variants
    ''' when those are non-empty.
    ''' </summary>
    Private IsActive As Boolean = False
    ''' <summary>
    ''' Id resolved from the Web property on each lookup; used only to scope a lookup of the page by
    ''' name.
    ''' </summary>
    Private webId As Integer = 0
    Public Property Web As String
    ''' <summary>
    ''' Style sheet (CCS) class for active link
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ActiveClass() As String
        Get
            Return mActiveClass
        End Get
        Set(ByVal Value As String)
            mActiveClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Style sheet (CCS) class for parent tag of active link
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ActiveTagClass() As String
        Get
            Return mActiveTagClass
        End Get
        Set(ByVal Value As String)
            mActiveTagClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Link to webpage
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PageLink() As Page
        Get
            Return mPagelink
        End Get

        Set(ByVal Value As Page)
            mPagelink = Value
        End Set
    End Property
    ''' <summary>
    ''' Tag surrounding property value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal Value As String)
            ' Stored lower-cased, so the wrapper tag is always written in lower case.
            mTag = Value.ToLower
        End Set
    End Property
    ''' <summary>
    ''' Html Title Attribute
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal Value As String)
            mTitle = Value
        End Set
    End Property


    ''' <summary>
    ''' Name of webpage
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    ''' <summary>
    ''' Name of webpages property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal Value As String)
            mProperty = Value
        End Set
    End Property
    ''' <summary>
    ''' Is page link parent page
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ParentPage() As Boolean
        Get
            Return mParentpage
        End Get
        Set(ByVal Value As Boolean)
            mParentpage = Value
        End Set
    End Property
    ''' <summary>
    ''' Style sheet (CCS) class for link
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Bindable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue("")> _
    Public Property [Class]() As String
        Get
            Return mClass
        End Get
        Set(ByVal Value As String)
            mClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Style sheet (CCS) class for parent tag of link
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TagClass() As String
        Get
            Return mTagClass
        End Get
        Set(ByVal Value As String)
            mTagClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Html ID Attribute
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal Value As String)
            mHtmlID = Value
        End Set
    End Property
    ''' <summary>
    ''' CssClass overridden by class property 
    ''' </summary>
    ''' <value></value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
        Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = Value
        End Set
    End Property
    ''' <summary>
    ''' OnInit loads page
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    Public Sub SetActive()
        IsActive = True
    End Sub

    ''' <summary>
    ''' get pageLink from parent ContentUpdate container
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub getParentContainer()
        ' Web is resolved on every call, before the Name check, and only matters for the by-name
        ' fallback below.
        webId = UtilCommon.GetObjIdByNameOrId(Web)

        Dim mControl As System.Web.UI.Control
        Dim mCUControl As CUControl
        Dim mPages As New Pages
        'seek for parent ContentUpdate container
        mControl = Parent

        ' With an empty Name nothing is looked up, and the page given through PageLink is rendered
        ' as it is.
        If mName <> "" Then

            ' Walks up from the direct parent; the first ancestor matching one of these cases ends
            ' the walk, while a RepeaterItem outside a CUObjectSet does not.
            While Not mControl Is Nothing
                If TypeOf mControl Is CUContainer Then 'get parent container
                    Dim mCUContainer As CUContainer = mControl
                    ' ParentPage chooses the container's ParentPages over its Pages; the same
                    ' choice applies in the template-control and object-set cases.
                    If mParentpage Then
                        mPages = mCUContainer.Container.ParentPages
                    Else
                        mPages = mCUContainer.Container.Pages
                    End If
                    Exit While
                ElseIf TypeOf mControl Is CUControl Then
                    mCUControl = mControl
                    If Not mCUControl.Container Is Nothing Then
                        If mParentpage Then
                            mPages = mCUControl.Container.ParentPages
                        Else
                            mPages = mCUControl.Container.Pages
                        End If
                    End If
                    Exit While
                ElseIf TypeOf mControl.Parent Is CUNavigation Then
                    Dim mNavigationChild As RepeaterItem = mControl
                    Dim mNavigation As CUNavigation = mNavigationChild.Parent
                    If Not mNavigation.NaviPages Is Nothing Then
                        mPagelink = mNavigation.NaviPages(mNavigationChild.ItemIndex)
                    ElseIf Not mNavigation.Objects Is Nothing Then
                        mPagelink = New Page
                        mPagelink.Load(mNavigation.Objects(mNavigationChild.ItemIndex).Id)
                    End If
                    Exit While
                ElseIf TypeOf mControl Is RepeaterItem Then
                    Dim mRepeaterItem As RepeaterItem = mControl
                    If TypeOf mRepeaterItem.Parent Is CUObjectSet Then
                        If mParentpage Then
                            ' ItemIndex starts at 0 while Containers is indexed from 1, so item 0
                            ' reads Containers(1).
                            mPages = CType(mRepeaterItem.Parent, CUObjectSet).Containers(mRepeaterItem.ItemIndex + 1).ParentPages
                        Else
                            mPages = CType(mRepeaterItem.Parent, CUObjectSet).Containers(mRepeaterItem.ItemIndex + 1).Pages
                        End If
                        Exit While
                    End If
                End If
                mControl = mControl.Parent
            End While

            If mPages.Count > 0 Then 'get pageLink
                ' A numeric Name is used as an index only when it is smaller than Count, e.g. Name
                ' "2" with 3 pages picks mPages(2), while with 2 pages it is looked up as a name.
                If IsNumeric(mName) AndAlso mPages.Count > CInt(mName) Then
                    mPagelink = mPages(CInt(mName))
                Else
                    mPagelink = mPages(mName)
                End If
            End If

            ' Fallback when no page was found, or the found page has no ObjName. An integer Name
            ' loads that page id. Any other Name loads by name, within the resolved web when its
            ' id is positive.
            If mPagelink Is Nothing OrElse mPagelink.ObjName = "" Then

                Dim tmpInt = -1
                mPagelink = New Page
                If Integer.TryParse(mName, tmpInt) = True Then
                    mPagelink.Load(tmpInt)
                Else
                    If webId > 0 Then
                        mPagelink.WebId = webId
                    End If
                    mPagelink.LoadByName(mName)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' renders the page link for web site
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        getParentContainer()
        Dim redirectURL As String = ""

        If Not mPagelink Is Nothing Then
            ' RedirectPage takes three forms. "[n]" takes a navigation page at index n-1, so [1]
            ' is NaviPages(0). A number loads that page id. A value containing http is used as an
            ' external address. Other values are ignored, and the page's own link is used.
            If mPagelink.Properties("RedirectPage").Value <> "" Then
                Dim redirectPage As String = mPagelink.Properties("RedirectPage").Value
                ' Cleared first so that a redirect resolved in an earlier render does not carry
                ' into this one.
                mRedirectedPagelink = Nothing
                If redirectPage.IndexOf("[") > -1 Then
                    redirectPage = redirectPage.Replace("[", "").Replace("]", "")
                    mRedirectedPagelink = mPagelink.Pages.NaviPages(CInt(redirectPage) - 1)
                Else
                    If IsNumeric(redirectPage) Then
                        mRedirectedPagelink = New Page
                        mRedirectedPagelink.Load(CInt(redirectPage))
                    ElseIf redirectPage.IndexOf("http") > -1 Then
                        redirectURL = redirectPage
                    End If
                End If

            End If
            ' Nothing is written, not even the wrapper, unless the page has a link and a positive
            ' id.
            If mPagelink.Link <> "" AndAlso mPagelink.Id > 0 Then
                If mTag <> Nothing Then
                    writer.WriteBeginTag(mTag)
                    ' The active class wins over the normal class only when SetActive was called
                    ' and the active class is non-empty; both values go through ParseCssClass.
                    If IsActive AndAlso mActiveTagClass <> "" Then
                        writer.WriteAttribute("class", ParseCssClass(mActiveTagClass))
                    ElseIf mTagClass <> "" Then
                        writer.WriteAttribute("class", ParseCssClass(mTagClass))
                    End If
                    writer.Write(HtmlTextWriter.TagRightChar)
                End If
                If mProperty <> "" Then
                    ' Property mode writes the caption, the id or a named page property inside the
                    ' wrapper, without an anchor.
                    Select Case mProperty.ToLower
                        Case "caption"
                            writer.Write(mPagelink.Caption)
                        Case "id"
                            writer.Write(mPagelink.Id)
                        Case Else
                            writer.Write(mPagelink.Properties(mProperty).Value)
                    End Select

                Else

                    writer.WriteBeginTag("a")

                    ' href priority: external address first, then the redirected page's link, then
                    ' the page's own link.
                    If redirectURL = "" Then
                        If Not mRedirectedPagelink Is Nothing Then
                            writer.WriteAttribute("href", mRedirectedPagelink.Link)
                        Else
                            writer.WriteAttribute("href", mPagelink.Link)
                        End If

                    Else
                        ' An external value containing a space splits into address and target,
                        ' e.g. an address followed by " _self" gives target _self; without a space
                        ' the target is _blank. Any text after a second space is dropped.
                        If redirectURL.Split(" ").Length > 1 Then
                            writer.WriteAttribute("href", redirectURL.Split(" ")(0))
                            writer.WriteAttribute("target", redirectURL.Split(" ")(1))
                        Else
                            writer.WriteAttribute("href", redirectURL)
                            writer.WriteAttribute("target", "_blank")
                        End If
                    End If

                    If mHtmlID <> "" Then
                        writer.WriteAttribute("id", mHtmlID)
                    End If
                    If IsActive AndAlso mActiveClass <> "" Then
                        writer.WriteAttribute("class", ParseCssClass(mActiveClass))
                    ElseIf mClass <> "" Then
                        writer.WriteAttribute("class", ParseCssClass(mClass))
                    End If
                    ' The title comes from BuildLinkTitle, which strips Default tags from the page
                    ' caption and fills in Obj tags.
                    Dim title As String = BuildLinkTitle(mPagelink)
                    writer.WriteAttribute("title", title)
                    writer.Write(HtmlTextWriter.TagRightChar)
                    writer.Flush()
                    ' Child controls or literal content become the link text; otherwise the raw
                    ' page caption is written.
                    If IsLiteralContent() OrElse HasControls() Then
                        RenderContents(writer)
                    Else
                        writer.Write(mPagelink.Caption)
                    End If
                    writer.WriteEndTag("a")
                End If
                If mTag <> Nothing Then
                    writer.WriteEndTag(mTag)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' A class value starting with property. (in any case) is read from the page: property.Color
    ''' gives the page's Color value, and property.Color:-on appends -on to it. Other values pass
    ''' through unchanged. The 9 characters skipped are the prefix property. itself.
    ''' </summary>
    Private Function ParseCssClass(cl As String) As String
        If cl.ToLower.StartsWith("property.") Then
            If cl.ToLower.IndexOf(":") > -1 Then
                Dim mProp As String = cl.Substring(9, cl.IndexOf(":") - 9)
                Dim mAppend As String = cl.Substring(cl.IndexOf(":") + 1)

                Return mPageLink.Properties(mProp).Value + mAppend
            Else
                Return mPageLink.Properties(cl.Substring(9)).Value
            End If

        Else
            Return cl
        End If
    End Function

    ''' <summary>
    ''' Build a title tag that contains the default anchor and replces all obj tags with the proper value: beispiel: "[Default:Page Title] [obj:Page Subtitle]"
    ''' Der 'Default' Teil wird immer als 'Else' Fall beim Nicht Vorhandensein des 'Obj' Wertes verwendet.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BuildLinkTitle(pageLink As Renmenex.ContentUpdate.Page) As String
        ' Works on the trimmed caption. Each bracketed tag named Default sets the fallback text
        ' and is removed. Each tag named Obj is replaced by the Value of the Field object of that
        ' name under the page's item-1 container, or by empty text if no such object exists.
        Dim linkTxt = pageLink.Caption.Trim
        Dim resultText As String = linkTxt
        Dim defaultText As String = ""
        Dim regex As New Regex("\[([^\]]*)\]", RegexOptions.IgnoreCase)

        ' Any exception during replacement is swallowed, leaving the text as far as it was
        ' replaced when the exception occurred.
        Try
            For Each m As Match In regex.Matches(linkTxt)
                Dim tag = m.Value
                ' Only the text before a second colon is used, e.g. [Obj:a:b] looks up a; tags
                ' with other names, or without a colon, stay in the text.
                Dim parts = tag.Replace("[", "").Replace("]", "").Split(":")
                Dim name = parts(0).Trim
                If Not parts Is Nothing AndAlso parts.Length > 1 Then
                    If name.Equals("Default", StringComparison.OrdinalIgnoreCase) Then
                        defaultText = parts(1).Trim
                        resultText = resultText.Replace(tag, "")
                    ElseIf name.Equals("Obj", StringComparison.OrdinalIgnoreCase) Then
                        Dim oname = parts(1).Trim
                        Dim value As String = ""
                        Dim obj As Renmenex.ContentUpdate.Obj = Utility.GetObjectByParentAndName(pageLink.Containers(1).Id, oname, CUClass.Field)
                        If Not obj Is Nothing Then
                            value = obj.Properties("Value").Value.Trim
                        End If
                        resultText = resultText.Replace(tag, value)
                    End If
                End If
            Next
        Catch ex As Exception
            'no log now
        End Try

        ' Example: caption "[Default:Home][Obj:Sub]" with no Sub field gives "Home", but a space
        ' left between the two tags keeps the result non-empty. Either text then goes through
        ' EditorReplaceUmlaut.
        If String.IsNullOrEmpty(resultText) Then
            'wenn nach obj Ersetzung der Text leer ist, wird der Default ausgeben
            resultText = Utility.EditorReplaceUmlaut(defaultText)
        Else
            resultText = Utility.EditorReplaceUmlaut(resultText)
        End If
        Return resultText
    End Function

End Class
