Imports System.Text.RegularExpressions

''' <summary>
''' Represents a single date field on a web page.
''' </summary>
Public Class DateFieldHistory
    Inherits DateField

    Private mvarvalue As String
    Private mCaption As String
    Private Prop As CUPropertyHistory
    Private mProperties As PropertiesHistory


    Public Sub New()
        MyBase.New()
        Prop = New CUPropertyHistory
    End Sub
    ''' <summary>
    ''' Loads a deleted Date Field
    ''' </summary>
    ''' <param name="objectId">Object Id</param>
    ''' <remarks></remarks>
    Public Overloads Sub LoadDeleted(objectId As Integer)
        MyBase.LoadDeleted(objectId)
        ' Assigned after the base load, so Properties returns the deleted object's history
        ' instead of lazily loading the current set.
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)
    End Sub
    ''' <summary>
    ''' Loads a deleted Date Field
    ''' </summary>
    ''' <param name="objectId">Object Id</param>
    ''' <param name="timestampId">Timestamp Id</param>
    ''' <remarks></remarks>
    Public Overloads Sub LoadDeleted(objectId As Integer, timestampId As Integer)
        MyBase.LoadDeleted(objectId, timestampId)
        mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)
    End Sub
    ''' <summary>
    ''' Gets or sets the Caption of the current field.
    ''' </summary>
    Public Property Caption() As String
        Get
            ' Read from Properties on every call, so HTML encoding is applied to the stored
            ' text once and never to an already encoded cache.
            mCaption = Properties("Caption").Value
            If mCaption Is Nothing Then mCaption = ""
            If HtmlEncode Then mCaption = Utility.EncodeToHtml(mCaption)
            Return mCaption
        End Get
        Set(ByVal Value As String)
            Properties("Caption").Value = Value
            mCaption = Value
        End Set
    End Property
    Public Overrides Sub Unload()
        mvarvalue = ""
        MyBase.Unload()
    End Sub
    ''' <summary>
    ''' Gets or sets the content of the current field.
    ''' </summary>
    Public Property Value() As String
        Get
            ' The value is parsed from the stored property on first read, and again after
            ' Unload clears the cache.
            If mvarvalue = "" Then getFieldText()
            Return mvarvalue
        End Get
        Set(ByVal Value As String)
            Dim format As String = Properties("DateFormat").Value
            If Value <> "" Then
                ' "2" marks a time-only field, and only hour and minute are stored.
                If Properties("DateFieldType").Value.Equals("2") Then
                    'a time field
                    Properties("Value").Value = Utility.ToHourMinute(Value)
                Else
                    'a date field
                    If String.IsNullOrEmpty(format) Then 'default, the Utility.ToYearMonDayDate() will convert it to default language (en-US) date.
                        Properties("Value").Value = Utility.ToYearMonDayDate(Value)
                    Else
                        Properties("Value").Value = Utility.ToYearMonDayDate(Value, format)
                    End If
                End If
                mvarvalue = Properties("Value").Value
            Else
                Properties("Value").Value = ""
                mvarvalue = ""
            End If ' If Value <> "" Then
        End Set
    End Property
    ''' <summary>
    ''' Reads the Date Field value from DB, converts it to a string in short-date format (hour and minute for a time-only field) and sets the local Value property with it.
    ''' </summary>
    Private Sub getFieldText()
        Dim d As Date
        Dim s As String = Properties("value").Value
        If s <> "" Then
            ' The trailing Z is removed so the stored clock time is parsed without a
            ' UTC-to-local shift.
            s = s.TrimEnd("zZ".ToCharArray)
            ' Stored values are read with the de-CH culture, while ToShortDateString formats
            ' with the current thread culture. A time-only field keeps its hour and minute.
            Dim c As New Globalization.CultureInfo("de-ch") 'Switzerland culture, has german date format (DD.MM.YYYY)
            d = Convert.ToDateTime(s, c)
            If Properties("DateFieldType").Value.Equals("2") Then mvarvalue = d.ToString("HH:mm") Else mvarvalue = d.ToShortDateString
        End If 'If s <> "" Then
    End Sub

    Public Function MaskBox(ByVal containerId As Integer) As String
        Return MaskBox(containerId, "", "", "")
    End Function
    Public Function MaskBox() As String
        Return MaskBox(0, "", "", "")
    End Function
    Public Function MaskBox(ByVal name As String, ByVal cssClass As String, ByVal dateFormat As String) As String
        Return MaskBox(0, name, cssClass, dateFormat)
    End Function

    Public Function MaskBox(ByVal containerId As Integer, _
    ByVal name As String, _
    ByVal cssClass As String, _
    ByVal dateFormat As String) As String
        Dim s As String
        Dim objectname As String
        Dim readOnlyField As Boolean
        'ID des Containers in dem sich das Datum befindet
        If name <> "" Then
            objectname = name
            readOnlyField = False
        Else
            If containerId = 0 Then
                ' Container 5 and Id 42 give "CT5XId42". The inputs then get the ids
                ' "calendar_CT5XId42" and "calendar_time_CT5XId42".
                objectname = "Id" & Id
            Else
                objectname = "CT" & containerId & "XId" & Id
            End If
            readOnlyField = IsReadOnly
        End If ' If name <> "" Then
        ' The history view always renders its inputs disabled; this overrides the read-only
        ' flag chosen above.
        readOnlyField = True
        s = TextBox(objectname, readOnlyField, cssClass, dateFormat)
        Return s
    End Function

    Private Function TextBox(ByVal textBoxname As String, _
    ByVal disabled As Boolean, _
    ByVal cssClass As String, _
    ByVal dateFormat As String) As String

        Dim s As String
        Dim dateHtml As String = ""
        Dim readOnlyAttribute As String = ""
        Dim timeHtml As String = ""
        Dim t As String = ""
        Dim strValue As String
        Dim n As String
        Dim d As Date ' now but internal representation

        'Output the calendar even if no cultureinfo given
        DevLog.Write("DateField.TextBox()", "dateFormat: " & dateFormat)

        If disabled Then
            readOnlyAttribute = "disabled"
        End If
        If textBoxname <> "" Then
            n = textBoxname
        Else
            n = ObjName
        End If
        strValue = Me.Properties("value").Value
        DevLog.Write("(1) DateField.TextBox()", "strValue: " & strValue)

        If strValue.Trim.Length = 0 Then
            Try
                ' "u" yields "yyyy-MM-dd HH:mm:ssZ", and the Z is trimmed below. Any failure
                ' in the default rules is shown inline in the span instead of being thrown.
                strValue = BuildDefaultDateTime.ToString("u")
            Catch ex As Exception
                s = String.Format("<span id=""calendar_{0}"">{1}</span>", n, ex.Message)
                Return s

            End Try
        End If
        DevLog.Write("(2) DateField.TextBox()", "Properties(""DateFormat"").Value: " & Properties("DateFormat").Value)
        ' The stored DateFormat property always replaces the dateFormat argument, which is
        ' only logged.
        dateFormat = Properties("DateFormat").Value
        Dim cultureCode As String = String.Empty
        Dim legacyFormat As String = String.Empty
        GetCultureFormat(dateFormat, cultureCode, legacyFormat)

        If strValue <> "" Then 'set strValue to empty will not display the default value
            ' --> case: create a new record via the backend
            If strValue.EndsWith("z", StringComparison.OrdinalIgnoreCase) Then
                ' DateTime.Parse treats a trailing Z as UTC and shifts it to local time;
                ' removing the Z keeps the stored clock time.
                strValue = strValue.TrimEnd("zZ".ToCharArray)
            End If
            d = DateTime.Parse(strValue)
            'assume that at least the year is always valid
            If Not d.Year = 1 Then
                If Not dateFormat = "" Then
                    strValue = ConvertDateCulture(strValue, cultureCode, legacyFormat)
                End If
            Else
                strValue = ""
            End If
        Else
            d = Date.Now
            'set strValue to empty will not display the default value
            'the default value is always output in a non time field, or time _and_ date field
            If Not dateFormat = "" Then
                strValue = ConvertDateCulture(d.Date.ToString("u"), cultureCode, legacyFormat)
            End If
        End If 'If strValue <> "" Then

        Dim fieldType As String = Properties("DateFieldType").Value

        If Not fieldType.Equals("2") Then ' it ain't a time field
            ' Date formats "4" and "2" get the extra "large" class.
            If (dateFormat = "4" Or dateFormat = "2") Then
                cssClass += " large"
                cssClass = cssClass.Trim
            End If

            If cssClass.Length > 0 Then
                dateHtml += String.Format("<input type=""text"" name=""{0}"" class=""{1}"" value=""{2}"" id=""calendar_{0}"" {3}/>", n, cssClass, strValue, readOnlyAttribute)
            Else
                dateHtml += String.Format("<input type=""text"" name=""{0}"" value=""{1}"" id=""calendar_{0}"" {2}/>", n, strValue, readOnlyAttribute)
            End If
        End If 'If Not fieldType.Equals("2") Then

        ' "2" is a time-only field and "3" is date and time; any other type gets only the date
        ' input.
        If fieldType.Equals("2") Or fieldType.Equals("3") Then
            Dim languageId As Integer = 0
            Try
                ' Falls back to language 0 when the current identity cannot supply a UI
                ' language.
                languageId = Identity.UILanguageId
            Catch ex As Exception
            End Try
            Dim lang As New Renmenex.Labelling.Labelling(languageId)
            Dim hLabel As String = ""
            ' Midnight, with hour and minute both zero, leaves the time input empty. Otherwise
            ' 9:05 renders as "09:05", within the six-character maxlength.
            Dim t1 As String = CType(IIf(d.Hour = 0 And d.Minute = 0, "", d.Hour.ToString.PadLeft(2, "0"c) & ":"), String)
            Dim t2 As String = CType(IIf(d.Hour = 0 And d.Minute = 0, "", d.Minute.ToString.PadLeft(2, "0"c)), String)


            If cssClass.Length > 0 Then
                timeHtml += String.Format("<input type=""text"" name=""{0}"" class=""{1}"" value=""{2}{3}"" maxlength=""6"" style=""width:32px"" id=""calendar_time_{0}"" {5} /> {4}", _
                n, _
                cssClass, _
                t1, _
                t2, _
                hLabel, _
                readOnlyAttribute)
            Else
                timeHtml += String.Format("<input type=""text"" name=""{0}"" value=""{1}{2}"" maxlength=""6"" style=""width:32px"" id=""calendar_time_{0}"" {4} /> {3}", _
                n, _
                t1, _
                t2, _
                hLabel, _
                readOnlyAttribute)
            End If
        End If 'If fieldType.Equals("2") Or fieldType.Equals("3") Then

        ' Date and time inputs are separated by line breaks; either part is empty when the
        ' field type omits it.
        s = dateHtml + vbCrLf + t + vbCrLf + timeHtml
        Return s
    End Function


    ''' <summary>
    ''' Builds the DefaultDate/DefaultTime properties
    ''' </summary>
    Private Function BuildDefaultDateTime() As DateTime
        Try
            Dim datePortion As DateTime = GetDefaultDate()
            Dim timePortion As TimeSpan = GetDefaultTime()
            Return New DateTime(datePortion.Year, datePortion.Month, datePortion.Day, timePortion.Hours, timePortion.Minutes, timePortion.Seconds)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Function GetDefaultDate() As DateTime
        ' Lowercased with all spaces removed, so "[Actual] + [Month:1]" matches the same rule
        ' as "[actual]+[month:1]".
        Dim d As String = Properties("DefaultDate").Value.ToLower.Trim.Replace(" ", "")
        'when this property is empty, this means
        'No default date
        ' this will never be set on a combined Date-Time field
        If d.Length = 0 Then
            ' Year 1 marks "no default date" for TextBox.
            Return New DateTime(1, 1, 1)
        End If

        Try
            Dim dateFormat As String = GetDateFormatString_dotNET(Properties("DateFormat").Value)
            If dateFormat = "" Then
                dateFormat = "dd.MM.yyyy"
            End If
            Dim v As DateTime
            ' An exact date in the field's own format wins over the rule syntax. Without a
            ' configured format, dd.MM.yyyy is expected.
            If DateTime.TryParseExact(d, dateFormat, System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, v) Then
                Return v

            End If
        Catch
        End Try
        Dim dateDefaultRegexFormat As String = "^((\[actual\][+-]?)|(\[(year|month|day):[0-9]+\][+-]?))+$" 'supports [actual]+[year:x]-[month:x]
        Dim r As New Regex(dateDefaultRegexFormat)
        If Not r.IsMatch(d) Then
            Throw New Exception("Setting for DefaultDate property incorrect:<b>" & d & "</b>")
        End If

        d = d.Replace("[", "")
        Dim elements As String() = d.Split("]".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim defaultDateValue As Date = Date.Now.Date 'the current date
        Dim year As Integer = 0
        Dim month As Integer = 0
        Dim day As Integer = 0
        Try
            'day:-1-month:+0-year:1
            For Each e As String In elements
                If Not e.IndexOf("day") = -1 Then
                    ' The sign is the first character of the element, which is the + or - that
                    ' followed the preceding bracket. "[actual]-[day:3]" splits into "actual"
                    ' and "-day:3", giving -3. A unit with no sign before it, such as a
                    ' leading "[day:3]", fails to parse and is rethrown below.
                    day = Integer.Parse(e.Substring(0, 1) & e.Split(":"c).GetValue(1).ToString)
                Else
                    If Not e.IndexOf("month") = -1 Then
                        month = Integer.Parse(e.Substring(0, 1) & e.Split(":"c).GetValue(1).ToString)
                    Else
                        If Not e.IndexOf("year") = -1 Then
                            year = Integer.Parse(e.Substring(0, 1) & e.Split(":"c).GetValue(1).ToString)
                        End If
                    End If
                End If
            Next
            ' Days are added before months and months before years. AddMonths clamps to the
            ' month's last day, so the 31st plus one month becomes the 30th when the next
            ' month has 30 days.
            defaultDateValue = defaultDateValue.AddDays(day)
            defaultDateValue = defaultDateValue.AddMonths(month)
            defaultDateValue = defaultDateValue.AddYears(year)
        Catch ex As Exception
            Throw New Exception("Setting for DefaultDate property incorrect <br/> --------" & ex.Message)
        End Try

        Return defaultDateValue
    End Function
    Private Function GetDefaultTime() As TimeSpan
        Dim d As String = Properties("DefaultTime").Value.ToLower.Trim
        If d.Length = 0 Then
            Return New TimeSpan(0, 0, 0) '00:00:00
        End If
        Try
            ' A plain value such as "08:30" is used as is, seconds included. The bracket
            ' syntax makes Parse throw and falls through to the rules.
            Dim ts As TimeSpan = TimeSpan.Parse(d) 'try to parse directly. when successful, then just return it
            Return ts
        Catch 'an exception occured, meaning that it may be in the defferent syntax, something like [hour:-1.min:-22]
        End Try
        Dim timeDefaultRegexFormat As String = "^((\[actual\][+-]?)|(\[(hour|min)[:.][0-9]+\][+-]?))+$" 'supports [actual]+[hour:x].[min:x]
        Dim r As New Regex(timeDefaultRegexFormat)
        If Not r.IsMatch(d) Then
            Throw New Exception("Setting for DefaultTime property incorrect:<b>" & d & "</b>")
        End If

        d = d.Replace("[", "")

        Dim elements As String() = d.Split("]".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim defaultTimeValue As TimeSpan = Date.Now.TimeOfDay 'the current time of day

        Dim hour As Integer = 0
        Dim min As Integer = 0
        Try
            For Each e As String In elements
                If Not e.IndexOf("hour") = -1 Then
                    hour = Integer.Parse(e.Substring(0, 1) & e.Split(":"c, "."c).GetValue(1).ToString)
                Else
                    If Not e.IndexOf("min") = -1 Then
                        min = Integer.Parse(e.Substring(0, 1) & e.Split(":"c, "."c).GetValue(1).ToString)
                    End If
                End If
            Next
            ' Offsets apply to the current clock and TimeSpan normalises them. At 23:10 with
            ' +[hour:2] this gives 1.01:10, whose Hours is 1, so the default becomes 01:10 on
            ' the same default date. Minutes carry too, so 50 + 20 gives one more hour and 10
            ' minutes. A result below zero gives negative Hours, and the DateTime constructor
            ' in BuildDefaultDateTime then throws. Seconds are always 0 here.
            defaultTimeValue = New TimeSpan(Date.Now.Hour + hour, Date.Now.Minute + min, 0)
        Catch ex As Exception
            Throw New Exception("Setting for DefaultTime property incorrect <br/> --------" & ex.Message)
        End Try

        Return defaultTimeValue
    End Function
    ''' <summary>
    ''' This is the collection of this object's Property objects.
    ''' </summary>
    Public Overloads ReadOnly Property Properties() As PropertiesHistory
        Get
            ' Loaded on first use unless LoadDeleted already supplied the deleted object's
            ' history set.
            If mProperties Is Nothing Then mProperties = UtilHistory.LoadProperties(Me)
            Return mProperties
        End Get
    End Property


End Class

Public Class DateFields
    Inherits CUCollection

    ''' <summary>
    ''' Class id of date field objects; only children of this class are read.
    ''' </summary>
    Private Const classid As Int32 = CUClass.DateField
    Private mParentObj As Obj

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal value As Obj)
            mParentObj = value
            ' Setting the parent immediately reads its children from the database; setting it
            ' again adds to the existing items.
            loadChildren()
        End Set
    End Property

    Private Sub loadChildren()
        'alle im parentobj enthaltenen subobj vom typ classid lesen
        Dim reader As Data.SqlClient.SqlDataReader = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
        Do While reader.Read()
            ObjAdmin.fillChildObject(mParentObj, _
                                        Add(reader("objName").ToString, _
                                        CInt(reader("obj_id"))), reader, Me.Count)
        Loop
        reader.Close()
    End Sub

    Public Overloads Function Add(ByVal objName As String, ByVal id As Int32) As DateField
        Dim field As New DateField
        field.Load(id, objName, classid, False, DateTime.MinValue, DateTime.MinValue)
        Try
            ' A duplicate key raises ArgumentException, which is ignored. The field is still
            ' returned and filled but is not added to the collection.
            Add(field, Trim(objName))
        Catch exc As ArgumentException
        End Try
        Return field
    End Function

    Default Public Shadows ReadOnly Property Item(ByVal index As Int32) As DateField
        Get
            Return CType(MyBase.Item(index), DateField)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal key As String) As DateField
        Get
            Try
                Return CType(MyBase.Item(key), DateField)
            Catch exc As ArgumentException
            End Try
            ' A missing key returns a new, unloaded DateField instead of throwing.
            Return New DateField
        End Get
    End Property

End Class

Public Class DatetimeStringComparer
    Implements System.Collections.IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim x1 As String = Convert.ToString(x)
        Dim y1 As String = Convert.ToString(y)
        Dim x1Date As DateTime
        Dim y1Date As DateTime
        ' Names must end in a 19-character timestamp laid out as dd?MM?yyyy?HH?mm?ss, with any
        ' separator at offsets 2, 5, 10, 13 and 16, directly before the last dot and its
        ' extension. A name without a dot, or one shorter than that, throws.
        Dim appendix As String = x1.Substring(x1.LastIndexOf("."c))
        Dim appendix2 As String = y1.Substring(y1.LastIndexOf("."c))
        x1 = x1.Substring(x1.Length - (19 + appendix.Length)) 'remove the extra _delate, .dynContent stuffs from temp file.
        y1 = y1.Substring(y1.Length - (19 + appendix2.Length)) 'remove the extra _delate, .dynContent stuffs from temp file.
        x1Date = New DateTime(Convert.ToInt32(x1.Substring(6, 4)), Convert.ToInt32(x1.Substring(3, 2)), Convert.ToInt32(x1.Substring(0, 2)), Convert.ToInt32(x1.Substring(11, 2)), Convert.ToInt32(x1.Substring(14, 2)), Convert.ToInt32(x1.Substring(17, 2)), 0)
        y1Date = New DateTime(Convert.ToInt32(y1.Substring(6, 4)), Convert.ToInt32(y1.Substring(3, 2)), Convert.ToInt32(y1.Substring(0, 2)), Convert.ToInt32(y1.Substring(11, 2)), Convert.ToInt32(y1.Substring(14, 2)), Convert.ToInt32(y1.Substring(17, 2)), 0)
        Dim diff As TimeSpan = x1Date.Subtract(y1Date)
        ' Later timestamps sort first. Equal timestamps return 0, so their relative order
        ' depends on the sort algorithm.
        If diff.Ticks > 0 Then 'x1, y1, ... 
            Return -1
        End If
        If diff.Ticks = 0 Then
            Return 0
        End If
        Return 1
    End Function
End Class
