' Renders one stored link, either as a single property value or as an anchor element, optionally
' wrapped in an outer tag. At render time getParentContainer walks up the control tree to the
' nearest CUContainer, CUControl or object-set repeater row and picks the link from that owner's
' Links by number or name. If that yields nothing usable, it loads the link directly, by numeric
' id or by name scoped to the configured web. Render then applies any explicit Preview and builds
' the class, title and anchor text from the link's members and properties. ParseCssClass lets a
' class value pull text from a link property.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class CULink
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Used only for its AmpReplace on text written to the output.
    ''' </summary>
    Private CUField As New CUField
    ''' <summary>
    ''' When Name is empty, getParentContainer leaves this untouched, so a link assigned through the
    ''' Link property is rendered as given.
    ''' </summary>
    Private mLink As Link
    Private mClass As String
    Private mTagClass As String
    Private mCSSStyle As String
    Private mName As String
    Private mProperty As String
    Private mTag As String
    Private mHtmlID As String
    Private mPreview As Boolean
    Private mTitle As String
    ''' <summary>
    ''' Set only by the Preview setter, so Render overrides the link's own Preview only after the
    ''' page has explicitly assigned Preview.
    ''' </summary>
    Private isPropertySet As Boolean

    ''' <summary>
    ''' Numeric id resolved from Web; used only when loading a link by name, and ignored unless
    ''' positive.
    ''' </summary>
    Private webId As Integer = 0
    Public Property Web As String

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Starts at the immediate parent, skips unrelated controls and stops at the first CUContainer,
    ''' CUControl, or RepeaterItem whose parent is a CUObjectSet. Does nothing when Name is empty.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Me.Web)
        Dim ParentControl As System.Web.UI.Control
        Dim CUControl As CUControl
        Dim Links As New Links
        ' -1 means no CUControl was reached, so a directly loaded link keeps its own language.
        Dim LanguageCode As Integer = -1
        Dim Preview As Boolean = False

        ParentControl = Me.Parent

        If mName <> "" Then
            Do While Not ParentControl Is Nothing
                If TypeOf ParentControl Is CUContainer Then
                    Dim CUContainer As CUContainer
                    CUContainer = ParentControl
                    Links = CUContainer.Container.Links
                    Preview = CUContainer.Container.Preview
                    Exit Do
                ElseIf TypeOf ParentControl Is CUControl Then
                    CUControl = ParentControl
                    ' Only the CUControl branch supplies a language, and it is applied only to a
                    ' link loaded directly further down.
                    LanguageCode = CUControl.CUPage.LanguageCode
                    ' A CUControl without a container ends the walk with an empty Links, which
                    ' forces the direct load below.
                    If Not CUControl.Container Is Nothing Then
                        Links = CUControl.Container.Links
                        Preview = CUControl.Container.Preview
                    End If
                    Exit Do
                ElseIf TypeOf ParentControl Is System.Web.UI.WebControls.RepeaterItem Then
                    Dim RepeaterItem As System.Web.UI.WebControls.RepeaterItem

                    RepeaterItem = ParentControl
                    If TypeOf RepeaterItem.Parent Is CUObjectSet Then
                        ' Header and footer rows belong to no single container, so they use the
                        ' links of the object set's master.
                        If RepeaterItem.ItemType = ListItemType.Header Or RepeaterItem.ItemType = ListItemType.Footer Then
                            Links = CType(RepeaterItem.Parent, CUObjectSet).ObjectSet.GetMaster.Links
                        Else
                            ' The +1 maps the zero-based ItemIndex onto Containers as this code
                            ' indexes it, so row 0 reads Containers(1).
                            Links = CType(RepeaterItem.Parent, CUObjectSet).Containers(RepeaterItem.ItemIndex + 1).Links
                        End If
                        Exit Do
                    End If
                Else
                End If
                ParentControl = ParentControl.Parent
            Loop

            ' A numeric Name uses the integer overload of the collection and any other Name the
            ' name overload; e.g. Name "3" reads Links(3).
            If Links.Count > 0 Then
                If IsNumeric(mName) Then
                    mLink = Links(CInt(mName))
                Else
                    mLink = Links(mName)
                End If
            End If
            ' Falls back to storage when the owner had no link, or when the match has an empty
            ' ObjName.
            If mLink Is Nothing OrElse mLink.ObjName = "" Then
                Dim LinkId As Integer = -1
                mLink = New Link
                ' TryParse accepts only plain integers, while IsNumeric above also accepts text
                ' such as "3.0", so such a name is loaded here with LoadByName.
                If Int32.TryParse(mName, LinkId) Then
                    mLink.Load(LinkId)
                Else
                    ' The web scope applies only to name lookups; loading by id ignores it.
                    If webId > 0 Then
                        mLink.WebId = webId
                    End If
                    mLink.LoadByName(Me.mName)
                End If
                If LanguageCode > -1 Then
                    mLink.LanguageCode = LanguageCode
                End If
            End If
        End If
    End Sub

    Public Property Link() As Link
        Get
            Return mLink
        End Get
        Set(ByVal _Value As Link)
            mLink = _Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal _Value As String)
            mTitle = _Value
        End Set
    End Property

    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal _Value As String)
            mHtmlID = _Value
        End Set
    End Property


    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal _Value As String)
            mName = _Value
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal _Value As String)
            ' Stored lower-cased, so Tag "DIV" renders matching <div> and </div>.
            mTag = _Value.ToLower
        End Set
    End Property

    Public Property TagClass() As String
        Get
            Return mTagClass
        End Get
        Set(ByVal _Value As String)
            mTagClass = _Value
        End Set
    End Property

    Public Property CSSStyle() As String
        Get
            Return mCSSStyle
        End Get
        Set(ByVal _Value As String)
            mCSSStyle = _Value
        End Set
    End Property

    Public Property [Class]() As String
        Get
            Return mClass
        End Get
        Set(ByVal _Value As String)
            mClass = _Value
        End Set
    End Property

    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal _Value As String)
            mProperty = _Value
        End Set
    End Property

    Public Property Preview() As Boolean
        Get
            Return mPreview
        End Get
        Set(ByVal _Value As Boolean)
            Me.isPropertySet = True
            mPreview = _Value
        End Set
    End Property

    ''' <summary>
    ''' Resolution runs on every render. With Property set, only that value is written, inside Tag
    ''' when given, and an empty value writes nothing. Otherwise an anchor is written.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        getParentContainer()

        If Not mLink Is Nothing Then
            If isPropertySet = True Then
                mLink.Preview = mPreview
            End If
            If Me.mProperty <> "" Then
                ' GetPropertyValue is evaluated twice, once for this emptiness test and once for
                ' the output.
                If Me.GetPropertyValue <> "" Then
                    If Me.mTag <> "" Then
                        writer.WriteBeginTag(mTag)
                        If Me.mTagClass <> "" Then
                            writer.WriteAttribute("class", Me.ParseCssClass(Me.mTagClass))
                        End If
                        writer.Write(HtmlTextWriter.TagRightChar)
                    End If
                    writer.Write(UtilWysiwyg.EditorEmailEncrypt(Me.CUField.AmpReplace(Me.GetPropertyValue), False, True))
                    If Me.mTag <> "" Then
                        writer.WriteEndTag(mTag)
                    End If
                End If
            ElseIf (mLink.Url <> "" And mLink.Url <> "http://") Then
                If mLink.Url <> "" Then

                    If Me.mTag <> "" Then
                        writer.WriteBeginTag(mTag)

                        If Me.mTagClass <> "" Then
                            writer.WriteAttribute("class", Me.ParseCssClass(Me.mTagClass))
                        End If

                        If Me.mCSSStyle <> "" Then
                            writer.WriteAttribute("style", Me.mCSSStyle)
                        End If

                        writer.Write(HtmlTextWriter.TagRightChar)

                    End If
                    writer.WriteBeginTag("a")

                    ' Style goes on the outer tag when there is one, otherwise on the anchor
                    ' itself, so it is never written twice.
                    If String.IsNullOrEmpty(Me.mTag) AndAlso Not String.IsNullOrEmpty(Me.mCSSStyle) Then
                        writer.WriteAttribute("style", Me.mCSSStyle)
                    End If

                    writer.WriteAttribute("href", UtilWysiwyg.EditorEmailEncrypt(Me.CUField.AmpReplace(mLink.Url), True, True), False)

                    'class
                    Dim classValue As String = UtilCommon.FormatClassNameForLinks(Me.mClass, mLink.Type)
                    classValue = Me.ParseCssClass(classValue).Trim
                    If Not String.IsNullOrEmpty(classValue) Then
                        writer.WriteAttribute("class", classValue)
                    End If
                    If Me.mHtmlID <> "" Then
                        writer.WriteAttribute("id", mHtmlID)
                    End If
                    If (mLink.Properties("Target").Value <> "") Then
                        writer.WriteAttribute("target", mLink.Properties("Target").Value)
                    End If
                    If mTitle <> "" Then
                        writer.WriteAttribute("title", mTitle)
                    Else
                        If (mLink.Properties("Description").Value <> "") Then
                            writer.WriteAttribute("title", UtilWysiwyg.EditorEmailEncrypt(mLink.Properties("Description").Value, False, True), False)
                        Else
                            If (mLink.Intern And mLink.Caption <> "") Then
                                writer.WriteAttribute("title", UtilWysiwyg.EditorEmailEncrypt(mLink.Caption, False, True), False)
                            Else
                                Dim tmpUrl As String = mLink.Url.Replace("http://", "").Replace("https://", "").Replace("mailto:", "").Replace("tel:", "")
                                writer.WriteAttribute("title", UtilWysiwyg.EditorEmailEncrypt(tmpUrl, False, True), False)
                            End If
                        End If
                    End If

                    writer.Write(HtmlTextWriter.TagRightChar)
                    writer.Flush()
                    ' Child controls or literal content become the anchor text. Only a control
                    ' without them falls back to text chosen like the title, minus the explicit
                    ' Title step.
                    If Me.IsLiteralContent OrElse Me.HasControls Then
                        RenderContents(writer)
                    Else
                        Dim tmp As String = String.Empty
                        If (mLink.Properties("Description").Value <> "") Then
                            tmp = UtilWysiwyg.EditorEmailEncrypt(mLink.Properties("Description").Value, True, True)
                        Else
                            If (mLink.Intern And mLink.Caption <> "") Then
                                tmp = UtilWysiwyg.EditorEmailEncrypt(mLink.Caption, False, True)
                            Else
                                tmp = UtilWysiwyg.EditorEmailEncrypt(mLink.Url.Replace("http://", "").Replace("https://", "").Replace("mailto:", "").Replace("tel:", ""), False, True)
                            End If
                        End If
                        writer.Write(tmp)
                    End If
                    writer.WriteEndTag("a")
                    If Me.mTag <> "" Then
                        writer.WriteEndTag(mTag)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A value starting with "property." (any case) is replaced by that link property's value, with
    ''' any text after the first colon appended. E.g. "property.Color:-box" with Color "red" gives
    ''' "red-box", and "property.Color" gives "red". Other values are returned unchanged. It reads
    ''' mLink, so it is called only after a link is resolved.
    ''' </summary>
    Private Function ParseCssClass(ByVal cl As String) As String
        Dim propName As String
        Dim idx As Integer
        Dim newClassName As String
        If cl.ToLower.StartsWith("property.") Then
            idx = cl.ToLower.IndexOf(":")
            If idx > -1 Then
                ' 9 is the length of "property.", so the property name runs from there up to the
                ' colon.
                propName = cl.Substring(9, cl.IndexOf(":") - 9)
                newClassName = cl.Substring(cl.IndexOf(":") + 1)
                Return mLink.Properties(propName).Value & newClassName
            End If
            Return mLink.Properties(cl.Substring(9)).Value
        End If
        Return cl
    End Function

    ''' <summary>
    ''' "url", "id", "objname"/"name" and "intern" (any case) map to Link members, with Intern
    ''' written as "True" or "False". Any other name reads the entry in the link's Properties keyed
    ''' by Property exactly as given.
    ''' </summary>
    Private Function GetPropertyValue() As String
        Select Case Me.mProperty.ToLower
            Case "url"
                Return Me.mLink.Url
            Case "id"
                Return Me.mLink.Id
            Case "objname", "name"
                Return Me.mLink.ObjName
            Case "intern"
                Return Me.mLink.Intern.ToString
            Case Else
                Return Me.mLink.Properties(Me.mProperty).Value
        End Select
    End Function

End Class
