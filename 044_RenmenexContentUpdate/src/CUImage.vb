' Renders one content image, or one of its properties, on a page, working out the image from the
' controls that enclose it. At render time getParentContainer takes the image collection of the
' nearest container, content control or object-set repeater item and picks the image by index or
' by name. It falls back to loading the image by id or by name. Render then writes either the
' requested property text or an img element. The img may sit inside a popup link and a wrapper
' tag, and it uses this control's Width, Height and class settings.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class CUImage
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Set when the image comes from the object set's master in a header or footer item.
    ''' </summary>
    Private IsMasterContainer As Boolean = False

    ''' <summary>
    ''' Name or id of the web. It is resolved on each lookup and, when positive, limits loading by
    ''' name to that web.
    ''' </summary>
    Public Property Web As String
    Private webId As Integer = 0

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Runs only when Name is non-empty. objImages starts as an empty collection, so the count
    ''' check below needs no null test when no ancestor supplies images.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Web)
        Dim objCtl As Control = Me.Parent
        Dim objCUControl As CUControl
        Dim objImages As New Images
        ' This local shadows the field of the same name, so the preview flag gathered in the walk
        ' goes only to a freshly loaded image and never changes the Preview property.
        Dim mPreview As Boolean = False
        Dim cuPageAsParent As Boolean = False
        ' Default language, replaced only when a content control without its own container is met.
        Dim langCode As Integer = UtilCommon.GetDefaultLanguage()
        If mName <> "" Then
            While Not objCtl Is Nothing 'check for CUImage  nested in CUControl
                If TypeOf objCtl Is CUContainer Then
                    Dim objContainer As CUContainer = objCtl
                    objImages = objContainer.Container.Images
                    mPreview = objContainer.Container.Preview
                    Exit While
                ElseIf TypeOf objCtl Is CUControl Then
                    objCUControl = objCtl
                    If Not objCUControl.Container Is Nothing Then
                        objImages = objCUControl.Container.Images
                        mPreview = objCUControl.CUPage.Preview
                    Else
                        mPreview = objCUControl.CUPage.Preview
                        langCode = objCUControl.CUPage.LanguageCode
                        cuPageAsParent = True
                    End If
                    Exit While
                ElseIf TypeOf objCtl Is RepeaterItem Then 'check for CUImage nested into a repeater for objects
                    Dim objItem As RepeaterItem = objCtl
                    ' A repeater item under an object set ends the walk. Header and footer use the
                    ' master object; item n uses Containers(n + 1).
                    If TypeOf objItem.Parent Is CUObjectSet Then
                        If objItem.ItemType = ListItemType.Header Or objItem.ItemType = ListItemType.Footer Then
                            objImages = CType(CType(objItem.Parent, CUObjectSet).ObjectSet.GetMaster, Obj).Images
                            IsMasterContainer = True
                        Else
                            objImages = CType(CType(objItem.Parent, CUObjectSet).Containers(objItem.ItemIndex + 1), Obj).Images
                        End If
                        Exit While
                    End If
                End If
                objCtl = objCtl.Parent
            End While

            ' Lookup runs only when the collection has items. A numeric name is used as an index,
            ' with no comparison against Count; any other string is used as a name.
            If objImages.Count > 0 Then
                If IsNumeric(Name) Then
                    mImage = objImages(CType(Name, Integer))
                Else
                    mImage = objImages(Name) 'case-insensitive
                End If
            End If

            ' Fallback when nothing usable was found. A numeric name loads that image id and
            ' copies the preview flag; other names load by name, within the web when webId is
            ' positive.
            If (mImage Is Nothing OrElse mImage.ObjName = "") Then ' Load Image from DB
                Dim nImageId As Integer = -1
                mImage = New Image()
                If (Int32.TryParse(mName, nImageId)) Then
                    mImage.Load(nImageId)
                    mImage.Preview = mPreview
                Else
                    If webId > 0 Then
                        mImage.WebId = webId
                    End If
                    mImage.LoadByName(Name)
                End If

                ' Only a page-level source overrides preview and language on the fallback image.
                If cuPageAsParent = True Then
                    mImage.Preview = mPreview
                    mImage.LanguageCode = langCode
                End If
            End If
        End If
    End Sub


    'Properties
#Region "Properties"
    ''' <summary>
    ''' Can be set directly, but Render reruns the lookup, which may replace it whenever Name is
    ''' non-empty.
    ''' </summary>
    Public Property Image() As Image
        Get
            Return mImage
        End Get
        Set(ByVal Value As Image)
            mImage = Value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = value
        End Set
    End Property

    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal value As String)
            mHtmlID = value
        End Set
    End Property

    ''' <summary>
    ''' Turns on preview output in Render; with Thumbnail also set, the image is forced to 90 by 70.
    ''' </summary>
    Public Property Preview As Boolean
        Get
            Return mPreview
        End Get
        Set(ByVal Value As Boolean)
            mPreview = Value
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal Value As String)
            mTag = Value.ToLower
        End Set
    End Property

    ''' <summary>
    ''' Wraps the img in a link to the alternative source, shaped by PopupMode.
    ''' </summary>
    Public Property Popup() As Boolean
        Get
            Return mPopup
        End Get
        Set(ByVal value As Boolean)
            mPopup = value
        End Set
    End Property

    Public Property PopupMode() As ImagePopupMode
        Get
            Return mPopupMode
        End Get
        Set(ByVal value As ImagePopupMode)
            mPopupMode = value
        End Set
    End Property

    Public Property Border() As String
        Get
            Return mBorder
        End Get
        Set(ByVal Value As String)
            mBorder = Value
        End Set
    End Property

    Public Property Thumbnail() As Boolean
        Get
            Return mThumbnail
        End Get
        Set(ByVal Value As Boolean)
            mThumbnail = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    ''' <summary>
    ''' Switches src and filename output to the alternative source and the processed alternative
    ''' file name.
    ''' </summary>
    Public Property Alternative() As Boolean
        Get
            Return mAlternative
        End Get
        Set(ByVal Value As Boolean)
            mAlternative = value
        End Set
    End Property

    ''' <summary>
    ''' Property to print instead of an img element; GetPropertyValue lists the built-in names.
    ''' </summary>
    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal Value As String)
            mProperty = Value
        End Set
    End Property
    ''' <summary>
    ''' Class of the img element itself, expanded by ParseCssClass. TagClass applies to the wrapper
    ''' and LinkClass to the popup anchor.
    ''' </summary>
    <ComponentModel.Bindable(True), _
    ComponentModel.Category("Appearance"), _
    ComponentModel.DefaultValue("")> _
    Public Property [Class]() As String
        Get
            Return mClass
        End Get
        Set(ByVal Value As String)
            mClass = Value
        End Set
    End Property

    Public Property TagClass() As String
        Get
            Return mTagClass
        End Get
        Set(ByVal Value As String)
            mTagClass = Value
        End Set
    End Property

    Public Property LinkClass() As String
        Get
            Return mLinkClass
        End Get
        Set(ByVal Value As String)
            mLinkClass = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Resolves the image afresh on every render, then writes either a property value or the img
    ''' markup, each optionally inside the wrapper tag.
    ''' </summary>
    Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
        Dim activeLanguageId As Integer = Renmenex.ContentUpdate.Identity.UILanguageId
        ' Supplies the fallback alt text in the current UI language.
        Dim labelling As New Renmenex.Labelling.Labelling(activeLanguageId)
        getParentContainer()
        Dim bOpenTag As Boolean = False
        If Not mImage Is Nothing Then
            If mPreview Then
                mImage.Preview = True
                ' The thumbnail size applies only in preview mode.
                If mThumbnail Then
                    mImage.Width = 90
                    mImage.Height = 70
                End If
            End If
            ' The wrapper opens only when it will hold something: a non-empty property value or,
            ' with no property, an image file name. bOpenTag makes the closing tag match.
            If mTag <> "" Then
                If mProperty <> "" Then
                    If GetPropertyValue() <> "" Then
                        bOpenTag = True
                        Writer.WriteBeginTag(mTag)
                        If mTagClass <> "" Then Writer.WriteAttribute("class", ParseCssClass(mTagClass))
                        Writer.Write(HtmlTextWriter.TagRightChar)
                    End If
                ElseIf mImage.FileName <> "" Then
                    bOpenTag = True
                    Writer.WriteBeginTag(mTag)
                    If mTagClass <> "" Then Writer.WriteAttribute("class", ParseCssClass(mTagClass))
                    Writer.Write(HtmlTextWriter.TagRightChar)
                End If
            End If
            If mProperty <> "" Then
                Dim sValue As String = GetPropertyValue()
                ' Legend text is converted to HTML entities; other property values are written as
                ' returned.
                If mProperty.ToLower = "legend" Then
                    sValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(sValue, False)
                End If
                Writer.Write(sValue)
            ElseIf mImage.FileName <> "" Then
                Dim objUImage As New HtmlImage()
                ' Width and Height set on this control override the image's own size. For example,
                ' Width 120px sets mImage.Width to 120.
                If Not Me.Width.IsEmpty Then mImage.Width = Convert.ToInt32(Me.Width.Value)
                If Not Me.Height.IsEmpty Then mImage.Height = Convert.ToInt32(Me.Height.Value)
                If mAlternative Then
                    objUImage.Src = mImage.AlternativeSrc
                Else
                    objUImage.Src = mImage.Src
                End If
                If mHtmlID <> "" Then objUImage.ID = mHtmlID
                If mClass <> "" Then objUImage.Attributes.Add("class", ParseCssClass(mClass))
                If mBorder <> "" Then objUImage.Attributes.Add("border", mBorder)
                ' An empty legend falls back to the labelled default, so the img always carries
                ' alt text.
                If mImage.Legend = "" Then
                    objUImage.Attributes.Add("alt", labelling.getString("DefaultImageTagLabel"))
                Else
                    objUImage.Attributes.Add("alt", mImage.Legend)
                End If

                If mPopup Then
                    Dim objAnchor As New HtmlAnchor()
                    If mLinkClass <> "" Then
                        objAnchor.Attributes.Add("class", mLinkClass)
                    End If

                    ' Classic links to a showImgPupUp script call with the alternative source;
                    ' ScriptCompatibility links straight to that source.
                    Select Case mPopupMode
                        Case ImagePopupMode.Classic
                            objAnchor.HRef = "javascript:showImgPupUp('PopDiv', '" & mImage.AlternativeSrc & "');"
                            objAnchor.Controls.Add(objUImage)
                            objAnchor.RenderControl(Writer)
                        Case ImagePopupMode.ScriptCompatibility
                            objAnchor.HRef = mImage.AlternativeSrc
                            objAnchor.Controls.Add(objUImage)
                            objAnchor.RenderControl(Writer)
                    End Select
                Else
                    objUImage.RenderControl(Writer)
                End If
                Writer.Flush()
                ' Child content of the panel is rendered after the image, and only in the image
                ' branch.
                If Me.IsLiteralContent() OrElse Me.HasControls() Then Me.RenderContents(Writer)
            End If
            If mTag <> "" Then If bOpenTag = True Then Writer.WriteEndTag(mTag)
        End If
    End Sub

    ''' <summary>
    ''' Expands a "property." class name from the image's properties. "property.Size:-img" gives the
    ''' value of Size followed by "-img"; without a colon the rest is the property name. Other
    ''' classes are returned unchanged.
    ''' </summary>
    Private Function ParseCssClass(ByVal cl As String) As String
        If cl.ToLower.StartsWith("property.") Then
            If cl.ToLower.IndexOf(":") > -1 Then
                Dim propName As String = cl.Substring(9, cl.IndexOf(":") - 9)
                Dim sfx As String = cl.Substring(cl.IndexOf(":") + 1)
                Return mImage.Properties(propName).Value & sfx
            Else
                Return mImage.Properties(cl.Substring(9)).Value
            End If
        Else
            Return cl
        End If
    End Function

    ''' <summary>
    ''' Maps src, id, objname or name, filename and path (in any case) to the image's own members,
    ''' honouring Alternative for src and filename. Any other name is read from the image's property
    ''' collection.
    ''' </summary>
    Private Function GetPropertyValue() As String
        Select Case mProperty.ToLower
            Case "src"
                If mAlternative Then
                    Return mImage.AlternativeSrc
                Else
                    Return mImage.Src
                End If
            Case "id"
                Return mImage.Id.ToString
            Case "objname", "name"
                Return mImage.ObjName
            Case "filename"
                If mAlternative Then
                    Return mImage.AlternativeProcessedFileName
                Else
                    Return mImage.FileName
                End If
            Case "path"
                Return mImage.Path
            Case Else
                Return mImage.Properties(mProperty).Value
        End Select
    End Function

#Region "Variables"
    Private mImage As Image
    Private mTag As String
    Private mClass As String
    Private mTagClass As String
    Private mName As String
    Private mProperty As String
    Private mAlternative As Boolean
    Private mPopup As Boolean
    ''' <summary>
    ''' Classic popup unless PopupMode is set.
    ''' </summary>
    Private mPopupMode As ImagePopupMode = ImagePopupMode.Classic
    Private mBorder As String
    Private mHtmlID As String
    Private mPreview As Boolean
    Private mThumbnail As Boolean
    ''' <summary>
    ''' Empty by default, so the popup anchor gets no class attribute.
    ''' </summary>
    Private mLinkClass As String = ""
#End Region

End Class
