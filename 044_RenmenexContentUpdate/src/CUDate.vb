' A web control that renders one date field, resolved on every render from the nearest enclosing
' content container or loaded directly. Depending on its settings, it renders the field as an edit
' mask box, as one of the field's properties, or as formatted date and time text, optionally
' wrapped in a tag. Render calls getParentContainer first, so Name must be set beforehand, and
' ancestor containers must already have resolved during load. The text format is chosen in this
' order: a custom Format string, then the DateTimeFormat mode, then the explicit DateFormat and
' DateCulture, and finally the field's own DateFormat and DateFieldType properties.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Renmenex.ContactManagement.Utility
Imports Renmenex.Utility
Public Class CUDate
    Inherits WebControl

    Private mDateField As DateField
    ''' <summary>
    ''' mTag names the optional wrapper element, and mProperty selects a single field property to
    ''' render instead of the date.
    ''' </summary>
    Private mTag, mName, mHtmlID, mProperty As String
    Private mTagClass As String = ""
    Private mEdit As Boolean
    Private mFormat As String = ""
    Private webId As Integer = 0

    ''' <summary>
    ''' Default culture, also restored in Render whenever DateCulture has been set blank.
    ''' </summary>
    Private mDateCulture As String = "de-CH"
    ''' <summary>
    ''' An explicit pattern that takes precedence over the field's own DateFormat code.
    ''' </summary>
    Private mDateFormat As String = ""
    Private mDateTimeFormat As String = ""

    Public Property Web() As String

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Takes the date field from the nearest CUContainer, CUControl or CUObjectSet item; in a repeater item a
    ''' non-numeric name with no match keeps walking up. If nothing usable is found (Nothing or
    ''' empty ObjName), it is loaded directly by id or name.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Me.Web)

        Dim pc As Control = Me.Parent
        ' With an empty Name, lookup is skipped and whatever was assigned through the DateField
        ' property is rendered.
        If mName <> "" Then
            Do While pc IsNot Nothing
                Dim pr As CUControl
                Dim dfs As DateFields
                If TypeOf pc Is CUContainer Then
                    Dim prt As CUContainer = CType(pc, CUContainer)
                    dfs = prt.Container.DateFields
                    If dfs IsNot Nothing Then
                        ' Numeric names use the collection's integer indexer; every other name
                        ' uses its string indexer.
                        If IsNumeric(mName) Then
                            mDateField = dfs(CInt(mName))
                        Else
                            mDateField = dfs(mName)
                        End If
                    End If
                    Exit Do
                ElseIf TypeOf pc Is CUControl Then
                    pr = CType(pc, CUControl)
                    If pr.Container IsNot Nothing Then
                        dfs = pr.Container.DateFields
                        If dfs IsNot Nothing Then
                            If IsNumeric(mName) Then
                                mDateField = dfs(CInt(mName))
                            Else
                                mDateField = dfs(mName)
                            End If
                        End If
                    End If
                    Exit Do
                ElseIf TypeOf pc Is RepeaterItem Then
                    Dim rip As RepeaterItem = CType(pc, RepeaterItem)
                    If TypeOf rip.Parent Is CUObjectSet Then
                        If rip.ItemType = ListItemType.Header Or rip.ItemType = ListItemType.Footer Then
                            ' Header and footer items take their fields from the object set's
                            ' master.
                            dfs = CType(rip.Parent, CUObjectSet).ObjectSet.GetMaster.DateFields
                        Else
                            ' Data items read one past the zero-based ItemIndex, matching the
                            ' container lookup.
                            dfs = CType(rip.Parent, CUObjectSet).Containers(rip.ItemIndex + 1).DateFields
                        End If
                        If dfs IsNot Nothing Then
                            ' A numeric lookup ends the walk even when it finds nothing usable; a
                            ' name lookup ends it only on a match with Id above 0.
                            If IsNumeric(mName) Then
                                mDateField = dfs(CInt(mName))
                                Exit Do
                            Else
                                mDateField = dfs(mName)
                                If mDateField.Id > 0 Then
                                    Exit Do
                                End If
                            End If
                        End If
                    End If
                End If
                pc = pc.Parent
            Loop
            If mDateField Is Nothing OrElse mDateField.ObjName = "" Then
                Dim dateId As Integer = -1
                mDateField = New DateField
                ' Integer.TryParse is stricter than IsNumeric: "12.5" counts as numeric in the
                ' walk (CInt gives 12), but here it is loaded by name.
                If Integer.TryParse(mName, dateId) Then
                    mDateField.Load(dateId)
                Else
                    mDateField.LoadByName(mName)
                End If
            End If
        End If
    End Sub

    Public Property DateField() As DateField
        Get
            Return mDateField
        End Get
        Set(ByVal value As DateField)
            mDateField = value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return mFormat
        End Get
        Set(ByVal value As String)
            mFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the designer's property grid; rendering takes the class attribute from TagClass
    ''' instead.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal value As String)
            MyBase.CssClass = value
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal value As String)
            mTag = value.ToLower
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

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal value As String)
            mProperty = value
        End Set
    End Property

    Public Property Edit() As Boolean
        Get
            Return mEdit
        End Get
        Set(ByVal value As Boolean)
            mEdit = value
        End Set
    End Property

    Public Property TagClass() As String
        Get
            Return mTagClass
        End Get
        Set(ByVal value As String)
            mTagClass = value
        End Set
    End Property

    Public Property DateFormat() As String
        Get
            Return mDateFormat
        End Get
        Set(ByVal value As String)
            mDateFormat = value
        End Set
    End Property

    Public Property DateTimeFormat() As String
        Get
            Return mDateTimeFormat
        End Get
        Set(ByVal value As String)
            ' Lowercased so that the mode comparisons in Render ignore case.
            mDateTimeFormat = value.ToLower 'date, time, datetime
        End Set
    End Property

    Public Property DateCulture() As String
        Get
            Return mDateCulture
        End Get
        Set(ByVal value As String)
            mDateCulture = value
        End Set
    End Property

    ''' <summary>
    ''' Render is overridden without calling the base, so no outer element of the WebControl is
    ''' written; only the markup below is produced.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        getParentContainer()
        If mDateField IsNot Nothing Then
            If mDateCulture = "" Then
                mDateCulture = "de-CH"
            End If

            ' Edit mode delegates all markup to the field's mask box and ignores Tag and HtmlID.
            If mEdit Then
                writer.Write(mDateField.MaskBox(mName, mTagClass, mFormat))
            Else
                If mProperty <> "" Then
                    ' An empty property value writes nothing at all, not even the wrapper tag.
                    If GetPropertyValue() <> "" Then
                        If mTag <> "" Then
                            ' WriteBeginTag leaves the element open, so attributes can follow
                            ' before the closing ">" is written by hand.
                            writer.WriteBeginTag(mTag)
                            If mTagClass <> "" Then
                                ' The class may be computed from a field property; see
                                ' ParseCssClass.
                                writer.WriteAttribute("class", ParseCssClass(mTagClass))
                            End If
                            If mHtmlID <> "" Then
                                writer.WriteAttribute("id", mHtmlID)
                            End If
                            writer.Write(">")
                        End If
                        writer.Write(GetPropertyValue())
                        If mTag <> "" Then
                            writer.WriteEndTag(mTag)
                        End If
                    End If
                Else
                    ' An empty stored value suppresses all output, including the wrapper.
                    If mDateField.Value <> "" Then
                        If mTag <> "" Then
                            writer.WriteBeginTag(mTag)
                            If mTagClass <> "" Then
                                writer.WriteAttribute("class", ParseCssClass(mTagClass))
                            End If
                            If mHtmlID <> "" Then
                                writer.WriteAttribute("id", mHtmlID)
                            End If
                            writer.Write(">")
                        End If

                        ' A custom Format takes priority over every other setting; the value is
                        ' parsed with the current thread culture, and text that cannot be parsed
                        ' raises a FormatException.
                        If mFormat <> "" Then
                            Dim dFormat As DateTime = DateTime.Parse(mDateField.Value)
                            writer.Write(dFormat.ToString(mFormat))
                        Else
                            Dim df As DateField
                            ' Date mode writes only a date and never a time.
                            If DateTimeFormat = "date" Then
                                ' Values that contain "0001", such as a DateTime.MinValue year,
                                ' write nothing; any other occurrence of that substring also
                                ' suppresses output.
                                If mDateField.Value.IndexOf("0001") = -1 Then
                                    ' Fields of type "2" write nothing in date mode.
                                    If mDateField.Properties("DateFieldType").Value <> "2" Then
                                        df = New DateField
                                        ' An explicit DateFormat is combined with DateCulture and
                                        ' overrides the field's own format code.
                                        If mDateFormat <> "" Then
                                            writer.Write(df.ConvertDateCulture(mDateField.Value, mDateFormat, mDateCulture))
                                        Else
                                            If mDateField.Properties("DateFormat").Value <> "" Then
                                                ' Codes 1 to 4 select the standard short ("d") or
                                                ' long ("D") date pattern in de-CH or en-US and
                                                ' ignore DateCulture; any other code is used as the
                                                ' pattern itself with DateCulture.
                                                Select Case mDateField.Properties("DateFormat").Value
                                                    Case "1"
                                                        writer.Write(df.ConvertDateCulture(mDateField.Value, "d", "de-CH"))
                                                    Case "2"
                                                        writer.Write(df.ConvertDateCulture(mDateField.Value, "D", "de-CH"))
                                                    Case "3"
                                                        writer.Write(df.ConvertDateCulture(mDateField.Value, "d", "en-US"))
                                                    Case "4"
                                                        writer.Write(df.ConvertDateCulture(mDateField.Value, "D", "en-US"))
                                                    Case Else
                                                        writer.Write(df.ConvertDateCulture(mDateField.Value, mDateField.Properties("DateFormat").Value, mDateCulture))
                                                End Select
                                            Else
                                                ' Reached only when mDateFormat is empty, so an
                                                ' empty pattern is passed on.
                                                writer.Write(df.ConvertDateCulture(mDateField.Value, mDateFormat, mDateCulture))
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf DateTimeFormat = "time" Then
                                ' Time mode writes nothing for type "1", writes the raw stored
                                ' value for type "2", and parses the value for every other type.
                                If mDateField.Properties("DateFieldType").Value <> "1" Then
                                    Dim dfType As String = mDateField.Properties("DateFieldType").Value
                                    If dfType.Equals("2") Then
                                        writer.Write(mDateField.Properties("Value").Value)
                                    Else
                                        Dim dt As DateTime
                                        ' Leading and trailing z or Z characters are trimmed
                                        ' before parsing; a time of exactly 00:00 writes nothing,
                                        ' and 14:05 is passed unpadded as "14:5" with a leading
                                        ' space.
                                        If DateTime.TryParse(mDateField.Properties("Value").Value.Trim("zZ".ToCharArray), dt) AndAlso (dt.Hour > 0 Or dt.Minute > 0) Then
                                            writer.Write(" " & ToHourMinute(String.Format("{0}:{1}", dt.Hour, dt.Minute)))
                                        End If
                                    End If
                                End If
                            Else
                                ' Any mode other than date or time renders date and time together,
                                ' according to the field type.
                                Dim dft As String = mDateField.Properties("DateFieldType").Value
                                df = New DateField
                                If mDateFormat <> "" Then
                                    ' An explicit DateFormat formats the trimmed stored value with
                                    ' DateCulture and skips the type-based handling.
                                    writer.Write(df.ConvertDateCulture(mDateField.Properties("Value").Value.Trim("zZ".ToCharArray), mDateFormat, mDateCulture))
                                Else
                                    Dim date1 As DateTime
                                    ' Type "1" writes only the date; unlike date mode, codes
                                    ' outside 1 to 4 write nothing here.
                                    If dft = "1" Then
                                        If mDateField.Value.IndexOf("0001") = -1 Then
                                            Select Case mDateField.Properties("DateFormat").Value
                                                Case "1"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "d", "de-CH"))
                                                Case "2"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "D", "de-CH"))
                                                Case "3"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "d", "en-US"))
                                                Case "4"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "D", "en-US"))
                                                Case Else
                                            End Select
                                        End If
                                    ElseIf dft = "2" Then
                                        If DateTime.TryParse(mDateField.Properties("Value").Value.Trim("zZ".ToCharArray), date1) AndAlso (date1.Hour > 0 Or date1.Minute > 0) Then
                                            writer.Write(" " & ToHourMinute(String.Format("{0}:{1}", date1.Hour, date1.Minute)))
                                        End If
                                    Else
                                        ' Other types write the date, then append the time after a
                                        ' space if it is not midnight.
                                        If mDateField.Value.IndexOf("0001") = -1 Then
                                            Select Case mDateField.Properties("DateFormat").Value
                                                Case "1"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "d", "de-CH"))
                                                Case "2"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "D", "de-CH"))
                                                Case "3"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "d", "en-US"))
                                                Case "4"
                                                    writer.Write(df.ConvertDateCulture(mDateField.Value, "D", "en-US"))
                                                Case Else
                                            End Select
                                        End If
                                        If DateTime.TryParse(mDateField.Properties("Value").Value.Trim("zZ".ToCharArray), date1) AndAlso (date1.Hour > 0 Or date1.Minute > 0) Then
                                            writer.Write(" " & ToHourMinute(String.Format("{0}:{1}", date1.Hour, date1.Minute)))
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Closed only when a tag was opened above.
                        If mTag <> "" Then
                            writer.WriteEndTag(mTag)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Class values of the form "property.Name:suffix" resolve to that field property's value plus
    ''' the suffix: "property.Color:-box" yields the Color value followed by "-box". Without a
    ''' colon, the whole remainder names the property.
    ''' </summary>
    Private Function ParseCssClass(ByVal cl As String) As String
        If cl.ToLower.StartsWith("property.") Then
            If cl.ToLower.IndexOf(":") > -1 Then
                ' The 9 skips the "property." prefix, which is matched case-insensitively.
                Dim prp As String = cl.Substring(9, cl.IndexOf(":") - 9)
                Dim val As String = cl.Substring(cl.IndexOf(":") + 1)
                Return mDateField.Properties(prp).Value & val
            Else
                Return mDateField.Properties(cl.Substring(9)).Value
            End If
        Else
            Return cl
        End If
    End Function

    ''' <summary>
    ''' Evaluated twice in Render, once to test for emptiness and once to write.
    ''' </summary>
    Private Function GetPropertyValue() As String
        Return mDateField.Properties(mProperty).Value
    End Function
End Class
