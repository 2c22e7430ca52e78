Imports Renmenex.Contact
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel

Public Class CUTime
    Inherits System.Web.UI.WebControls.WebControl
    ''' <summary>
    ''' Render resolves this from Name each time. With an empty Name, a value set through DateField
    ''' is used unchanged.
    ''' </summary>
    Private mDateField As DateField
    Private mTag As String
    Private mTagClass As String = ""
    Private mName As String
    Private mHtmlID As String
    Private mEdit As Boolean
    Private mProperty As String
    Private mFormat As String = ""
    Public Property Web As String
    ''' <summary>
    ''' 0 means no web is applied when a date field is loaded by name.
    ''' </summary>
    Private webId As Integer = 0
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub
    ''' <summary>
    ''' Resolves mDateField from Name by walking up the parent chain. The first CUContainer or
    ''' CUControl ends the walk with its container's date fields. A RepeaterItem in a CUObjectSet
    ''' ends it for a numeric Name, or for a named field only when its Id is above zero; otherwise
    ''' the walk goes on upward.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Web)
        Dim p As Control = Parent
        Dim oControl As CUControl
        ' Web is resolved before this check, but with an empty Name the lookup stops and
        ' mDateField is left as it was.
        If mName = "" Then Exit Sub
        Do While Not p Is Nothing
            If TypeOf p Is CUContainer Then
                Dim oCUContainer As CUContainer
                oCUContainer = CType(p, CUContainer)
                Dim o As DateFields
                o = oCUContainer.Container.DateFields
                If Not o Is Nothing Then
                    ' A numeric Name selects by index, any other by name.
                    If IsNumeric(mName) Then
                        mDateField = o.Item(CInt(mName))
                    Else
                        mDateField = o.Item(mName)
                    End If
                End If
                Exit Do
            ElseIf TypeOf p Is CUControl Then
                oControl = CType(p, CUControl)
                If Not oControl.Container Is Nothing Then
                    Dim o As DateFields
                    o = oControl.Container.DateFields
                    If Not o Is Nothing Then
                        If IsNumeric(mName) Then
                            mDateField = o.Item(CInt(mName))
                        Else
                            mDateField = o.Item(mName)
                        End If
                    End If
                End If
                Exit Do
            ElseIf TypeOf p Is RepeaterItem Then
                Dim itm As RepeaterItem
                Dim rep As CUObjectSet
                itm = CType(p, RepeaterItem)
                If TypeOf itm.Parent Is CUObjectSet Then
                    Dim o As DateFields
                    rep = CType(itm.Parent, CUObjectSet)
                    ' Header and footer rows read the master object's date fields. Data row n
                    ' reads container n + 1, so Containers is indexed from one.
                    If itm.ItemType = ListItemType.Header Or itm.ItemType = ListItemType.Footer Then
                        o = rep.ObjectSet.GetMaster.DateFields
                    Else
                        o = rep.Containers.Item(itm.ItemIndex + 1).DateFields
                    End If
                    If Not o Is Nothing Then
                        If IsNumeric(mName) Then
                            mDateField = o.Item(CInt(mName))
                            Exit Do
                        Else
                            mDateField = o.Item(mName)
                            If mDateField.Id > 0 Then
                                Exit Do
                            End If
                        End If
                    End If
                End If
            End If
            p = p.Parent
        Loop
        ' Fallback when no parent supplied a named field: a numeric Name loads by id, otherwise by
        ' name, restricted to the web when webId is positive.
        If mDateField Is Nothing OrElse mDateField.ObjName = "" Then
            Dim mId As Integer = -1
            mDateField = New DateField
            If Integer.TryParse(mName, mId) Then
                mDateField.Load(mId)
            Else
                If webId > 0 Then
                    mDateField.WebID = webId
                End If
                mDateField.LoadByName(mName)
            End If
        End If
    End Sub
    Public Property DateField() As DateField
        Get
            Return mDateField
        End Get
        Set(ByVal Value As DateField)
            mDateField = Value
        End Set
    End Property
    Public Property Format() As String
        Get
            Return mFormat
        End Get
        Set(ByVal Value As String)
            mFormat = Value
        End Set
    End Property
    ''' <summary>
    ''' Render writes no class from this property. The inner tag takes its class from TagClass.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = Value
        End Set
    End Property
    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal Value As String)
            ' Stored in lower case, so the written begin and end tags are lower case.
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
    Public Property TagClass() As String
        Get
            Return mTagClass
        End Get
        Set(ByVal Value As String)
            mTagClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Each render repeats the lookup, then writes one of three forms: an edit mask box, a single
    ''' property of the field, or its value as a time. The last two are wrapped in Tag when one is
    ''' set and skipped entirely when empty.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        getParentContainer()
        If Not mDateField Is Nothing Then
            If mEdit = True Then
                writer.Write(mDateField.MaskBox(mName, mTagClass, mFormat))
            Else
                If mProperty <> "" Then
                    If GetPropertyValue() <> "" Then
                        If mTag <> "" Then
                            writer.WriteBeginTag(mTag)
                            If mTagClass <> "" Then writer.WriteAttribute("class", ParseCssClass(mTagClass))
                            If mHtmlID <> "" Then writer.WriteAttribute("id", mHtmlID)
                            writer.Write(HtmlTextWriter.TagRightChar)
                        End If
                        writer.Write(GetPropertyValue)
                        If mTag <> "" Then
                            writer.WriteEndTag(mTag)
                        End If
                    End If
                Else
                    If mDateField.Value <> "" Then
                        If mTag <> "" Then
                            writer.WriteBeginTag(mTag)
                            If mTagClass <> "" Then writer.WriteAttribute("class", ParseCssClass(mTagClass))
                            If mHtmlID <> "" Then writer.WriteAttribute("id", mHtmlID)
                            writer.Write(HtmlTextWriter.TagRightChar)
                        End If
                        ' DateFieldType 2 writes the stored Value unchanged. Any other type parses
                        ' it as a date and writes only hour and minute.
                        Dim s As String = mDateField.Properties("DateFieldType").Value
                        If s.Equals("2") Then
                            writer.Write(mDateField.Properties("Value").Value)
                        Else
                            Dim d As DateTime
                            ' Leading or trailing Z is trimmed before parsing, and the parts are
                            ' not zero-padded, so "14:05Z" gives "14:5" to Utility.ToHourMinute.
                            ' An unparseable value writes only the wrapping tag.
                            If DateTime.TryParse(mDateField.Properties("Value").Value.Trim("Z"c, "z"c), d) Then
                                writer.Write(Utility.ToHourMinute(String.Format("{0}:{1}", d.Hour, d.Minute)))
                            End If

                        End If
                        If mTag <> "" Then
                            writer.WriteEndTag(mTag)
                        End If
                    End If

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Resolves a class from the field itself: "property.Color" yields the Color property's value,
    ''' and "property.Color:-box" appends the text after the colon, giving that value plus "-box". 9
    ''' is the length of "property.", and other text is returned unchanged.
    ''' </summary>
    Private Function ParseCssClass(ByVal cl As String) As String
        If cl.ToLower.StartsWith("property.") Then
            If cl.ToLower.IndexOf(":") > -1 Then
                Dim propName As String = cl.Substring(9, cl.IndexOf(":") - 9)
                Dim suffix As String = cl.Substring(cl.IndexOf(":") + 1)
                Return mDateField.Properties(propName).Value & suffix
            Else
                Return mDateField.Properties(cl.Substring(9)).Value
            End If
        Else
            Return cl
        End If
    End Function

    Private Function GetPropertyValue() As String
        Return mDateField.Properties(mProperty).Value
    End Function
End Class
