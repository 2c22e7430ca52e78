' Renders one content field on a page, working out which field to show from the controls that
' enclose it. At render time getParentContainer walks up the parent chain to a container, a
' content control or an object-set repeater item. Along the way it picks up the page language,
' mail flag, page id, URL and parse flag. If no ancestor yields a usable field, it loads the field
' by id or by name. Render then writes the field in one mode (plain text, an edit mask box, a
' named property, or the field value), optionally inside a wrapper tag and passed through email
' encoding and tag parsing.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class CUField
    Inherits System.Web.UI.WebControls.WebControl
    ''' <summary>
    ''' Name or id of the web. It is resolved to webId on each lookup and, when positive, limits
    ''' loading by name to that web.
    ''' </summary>
    Public Property Web As String
    Private webId As Integer = 0

    Private mField As Field
    Private mTag As String
    Private mTagClass As String
    Private mName As String
    Private mHtmlID As String
    Private mEdit As Boolean
    Private mProperty As String
    Private mPlainText As Boolean
    Private mContainer As String
    Private mAssociatedControlID As String
    ''' <summary>
    ''' Page and object details gathered during the lookup and in Render, then passed to
    ''' ParseTagWhiteList together with the field description.
    ''' </summary>
    Private _mPageId As Integer = 0
    Private _mPageUrl As String = String.Empty
    ''' <summary>
    ''' Stays "false" when no content control is met, so tag parsing then depends only on the
    ''' ParseTag setting.
    ''' </summary>
    Private _mPageWysiwygParse As String = "false"
    Private _mObjectId As Integer = 0
    Private _mUserId As String = String.Empty
    ''' <summary>
    ''' Sets mField from the nearest suitable ancestor, then falls back to loading it. Nothing runs
    ''' when Name is empty or unset, so a Field assigned through the property is then rendered as it
    ''' is.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Web)
        Dim objCtl As Control = Me.Parent
        Dim objCUControl As CUControl
        Dim objFields As Fields
        Dim languageId As Integer = -1
        Dim cuPageAsParent As Boolean = False
        If mName <> "" Then
            While Not objCtl Is Nothing 'check for CUField nested in CUControl
                If TypeOf objCtl Is CUContainer Then
                    Dim objContainer As CUContainer = objCtl
                    ' A CUContainer ancestor ends the walk with the field of that name on its
                    ' container. If the lookup gives nothing or a field with an empty ObjName, the
                    ' fallback below loads it instead.
                    mField = objContainer.Container.Fields(mName) 'case-insensitive is ok
                    Exit While
                ElseIf TypeOf objCtl Is CUControl Then
                    objCUControl = objCtl
                    ' Language, mail flag, page id, page URL and parse flag come from the page of
                    ' the content control that was met.
                    languageId = objCUControl.CUPage.LanguageCode
                    cuPageAsParent = objCUControl.CUPage.IsMail
                    _mPageId = objCUControl.CUPage.Id
                    _mPageUrl = objCUControl.CUPage.Web.TemplateServer & objCUControl.CUPage.Link
                    _mPageWysiwygParse = objCUControl.CUPage.Properties("WysiwygParsed").Value
                    ' With a named sub-container the walk does not stop here, so outer ancestors
                    ' are still visited and can replace the field or these page values.
                    If mContainer <> "" Then
                        mField = CType(objCUControl.Container.Containers(mContainer), Obj).Fields(mName)
                    Else
                        If Not objCUControl.Container Is Nothing Then
                            objFields = objCUControl.Container.Fields
                            If Not objFields Is Nothing Then
                                ' A numeric name is used as an index only when Count reaches it,
                                ' so "3" needs at least three fields. Otherwise mField stays unset
                                ' and the fallback loads field id 3.
                                If IsNumeric(mName) Then
                                    If objFields.Count >= CType(mName, Integer) Then
                                        mField = objFields(CType(mName, Integer))
                                    End If
                                Else
                                    mField = objFields(mName)
                                End If
                            End If
                        End If
                        ' Without a named sub-container, the content control ends the walk whether
                        ' or not a field was found.
                        Exit While
                    End If
                ElseIf TypeOf objCtl Is RepeaterItem Then 'check for CUField nested into a repeater for objects
                    Dim objItem As RepeaterItem = objCtl
                    If TypeOf objItem.Parent Is CUObjectSet Then
                        ' Header and footer items read the object set's master object; other items
                        ' read Containers(ItemIndex + 1), so item 0 reads container 1.
                        If objItem.ItemType = ListItemType.Header Or objItem.ItemType = ListItemType.Footer Then
                            objFields = CType(CType(objItem.Parent, CUObjectSet).ObjectSet.GetMaster, Obj).Fields
                        Else
                            objFields = CType(CType(objItem.Parent, CUObjectSet).Containers(objItem.ItemIndex + 1), Obj).Fields
                        End If
                        If Not objFields Is Nothing Then
                            If IsNumeric(mName) Then
                                If objFields.Count >= CType(mName, Integer) Then
                                    mField = objFields(CType(mName, Integer))
                                End If
                            Else
                                mField = objFields(mName)
                            End If
                            ' Only a found field with a positive Id stops the walk; otherwise the
                            ' search goes on to outer ancestors.
                            If mField IsNot Nothing AndAlso mField.Id > 0 Then Exit While
                        End If
                    End If
                End If
                ' Reached also after the branches above when they did not exit. A CUPage ends the
                ' walk, supplying only language and mail flag.
                If TypeOf objCtl Is CUPage Then
                    Dim objCUpage As CUPage = objCtl
                    languageId = objCUpage.MyCUPage.LanguageCode
                    cuPageAsParent = objCUpage.MyCUPage.IsMail
                    Exit While
                End If

                objCtl = objCtl.Parent
            End While

            ' Fallback when no ancestor gave a field, or gave one with an empty ObjName. A numeric
            ' name is loaded as a field id; any other name is loaded by name, within the web when
            ' webId is positive.
            If mField Is Nothing OrElse mField.ObjName = "" Then
                Dim nFieldId As Integer = -1
                mField = New Field()
                If (Int32.TryParse(mName, nFieldId)) Then
                    mField.Load(nFieldId)
                Else
                    If webId > 0 Then
                        mField.WebId = webId
                    End If
                    mField.LoadByName(Name)
                End If
                ' -1 means no page or content control supplied a language, so the loaded field
                ' keeps its own.
                If languageId > -1 Then
                    mField.LanguageCode = languageId
                End If
                ' The mail flag is only raised here, never cleared.
                If cuPageAsParent = True Then
                    mField.IsMail = cuPageAsParent
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Can be set directly, but Render reruns the lookup, which may replace it whenever Name is
    ''' non-empty.
    ''' </summary>
    Public Property Field() As Field
        Get
            Return mField
        End Get
        Set(ByVal Value As Field)
            mField = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored lower-cased as the element name of the optional wrapper; empty means no wrapper is
    ''' written.
    ''' </summary>
    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal Value As String)
            mTag = Value.ToLower
        End Set
    End Property
    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal Value As String)
            mHtmlID = Value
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
    ''' Field property to output instead of the field value. "id" in any case writes the field Id.
    ''' </summary>
    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal Value As String)
            mProperty = Value
        End Set
    End Property
    Public Property Edit() As Boolean
        Get
            Return mEdit
        End Get
        Set(ByVal Value As Boolean)
            mEdit = Value
        End Set
    End Property
    Public Property PlainText() As Boolean
        Get
            Return mPlainText
        End Get
        Set(ByVal Value As Boolean)
            mPlainText = Value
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
    ''' <summary>
    ''' Names a sub-container of the enclosing content control's container in which the field is
    ''' looked up.
    ''' </summary>
    Public Property Container() As String
        Get
            Return mContainer
        End Get
        Set(ByVal Value As String)
            mContainer = Value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the designer and passed straight to the base control; Render never writes it,
    ''' using TagClass for the wrapper.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = value
        End Set
    End Property
    ''' <summary>
    ''' Written as a for attribute on the wrapper tag, and only when the field value is rendered
    ''' rather than a property.
    ''' </summary>
    Public Property AssociatedControlID As String
        Get
            Return mAssociatedControlID
        End Get
        Set(value As String)
            mAssociatedControlID = value
        End Set
    End Property
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
    End Sub


    ''' <summary>
    ''' Resolves the field afresh on every render, then takes one output mode in priority order:
    ''' PlainText, then Edit, then Property, then the value.
    ''' </summary>
    Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
        Dim tmpAux As String = String.Empty

        getParentContainer()

        If Not mField Is Nothing Then
            ' tmpAux describes the field (caption, parent id, class id) for ParseTagWhiteList. It
            ' stays empty when no field was found.
            tmpAux = "Caption: " & mField.Caption
            tmpAux &= " ~ ParentId: " & mField.ParentId.ToString
            tmpAux &= " ~ ClassId: " & mField.ClassId
            _mObjectId = mField.Id
            _mUserId = mField.UserId
        End If

        If Not mField Is Nothing Then
            If mPlainText Then
                ' Plain-text output turns encoded ampersands back into plain ones and writes no
                ' wrapper.
                Writer.Write(mField.Plaintext.Replace("&amp;", "&"))
            ElseIf mEdit Then
                ' Edit mode writes the mask box keyed by this control's Name, with no wrapper tag.
                Writer.Write(mField.MaskBox(mName))
            Else
                If mProperty <> "" Then
                    If mTag <> "" Then
                        Writer.WriteBeginTag(mTag)
                        If mTagClass <> "" Then Writer.WriteAttribute("class", ParseCssClass(mTagClass))
                        If mHtmlID <> "" Then Writer.WriteAttribute("id", mHtmlID)
                        Writer.Write(HtmlTextWriter.TagRightChar)
                    End If

                    ' The id case skips encoding and parsing entirely.
                    If mProperty.ToLower = "id" Then
                        Writer.Write(mField.Id)
                    Else
                        ' Parsing runs when the page's WysiwygParsed property is "1" or the
                        ' ParseTag setting is "true". Or evaluates both sides, so the setting is
                        ' read on every render.
                        If _mPageWysiwygParse.ToLower.Equals("1") Or Utility.GetSettingValue("ParseTag").ToLower.Equals("true") Then
                            ' Mail fields skip EditorEmailEncrypt; other fields are encoded first
                            ' and then parsed.
                            If mField.IsMail Then
                                Writer.Write(Renmenex.ContentUpdate.Utility.ParseTagWhiteList(mField.Properties(mProperty).Value, tmpAux, _mObjectId, _mPageId, _mPageUrl, _mUserId))
                            Else
                                Writer.Write(Renmenex.ContentUpdate.Utility.ParseTagWhiteList(UtilWysiwyg.EditorEmailEncrypt(mField.Properties(mProperty).Value, False, True), tmpAux, _mObjectId, _mPageId, _mPageUrl, _mUserId))
                            End If
                        Else
                            If mField.IsMail Then
                                Writer.Write(mField.Properties(mProperty).Value)
                            Else
                                Writer.Write(UtilWysiwyg.EditorEmailEncrypt(mField.Properties(mProperty).Value, False, True))
                            End If
                        End If
                    End If

                    If mTag <> "" Then Writer.WriteEndTag(mTag)
                Else
                    ' An empty value writes nothing, not even the wrapper tag.
                    If Not mField.Value = "" Then 'Case CheckBox
                        If mTag <> "" Then
                            Writer.WriteBeginTag(mTag)
                            If Not mTagClass = "" Then Writer.WriteAttribute("class", ParseCssClass(mTagClass))
                            If mHtmlID <> "" Then Writer.WriteAttribute("id", mHtmlID)
                            If mAssociatedControlID <> "" Then Writer.WriteAttribute("for", mAssociatedControlID)
                            Writer.Write(HtmlTextWriter.TagRightChar)
                        End If
                        If _mPageWysiwygParse.ToLower.Equals("1") Or Utility.GetSettingValue("ParseTag").ToLower.Equals("true") Then
                            If mField.IsMail Then
                                Writer.Write(Renmenex.ContentUpdate.Utility.ParseTagWhiteList(mField.Value, tmpAux, _mObjectId, _mPageId, _mPageUrl, _mUserId))
                            Else
                                Writer.Write(Renmenex.ContentUpdate.Utility.ParseTagWhiteList(UtilWysiwyg.EditorEmailEncrypt(mField.Value, False, True), tmpAux, _mObjectId, _mPageId, _mPageUrl, _mUserId))
                            End If
                        Else
                            If mField.IsMail Then
                                Writer.Write(mField.Value)
                            Else
                                ' When HTMLTextPossible is "1", the value is written as it is,
                                ' with no encoding.
                                If mField.Properties("HTMLTextPossible").Value.Equals("1") Then
                                    Writer.Write(mField.Value)
                                Else
                                    '5 teletext
                                    '6 shorttext
                                    Writer.Write(UtilWysiwyg.EditorEmailEncrypt(mField.Value, False, (mField.Properties("wysiwyg").Value = "5" Or mField.Properties("wysiwyg").Value = "6")))
                                End If
                            End If
                        End If

                        If mTag <> "" Then Writer.WriteEndTag(mTag)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expands a "property." class name from the field's properties. "property.Color:-box" splits
    ''' at the colon into name "Color" (from index 9) and suffix "-box", giving that property's
    ''' value followed by "-box". Without a colon the whole rest is the property name; any other
    ''' class is returned unchanged.
    ''' </summary>
    Private Function ParseCssClass(ByVal cl As String) As String
        If cl.ToLower.StartsWith("property.") Then
            If cl.ToLower.IndexOf(":") > -1 Then
                Dim propName As String = cl.Substring(9, cl.IndexOf(":") - 9)
                Dim sfx As String = cl.Substring(cl.IndexOf(":") + 1)
                Return mField.Properties(propName).Value & sfx
            Else
                Return mField.Properties(cl.Substring(9)).Value
            End If
        Else
            Return cl
        End If
    End Function

    Function AmpReplace(ByVal text As String) As String
        Return text
    End Function

End Class
