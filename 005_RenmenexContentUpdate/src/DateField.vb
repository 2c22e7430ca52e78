' Stores a date or time in the "Value" property as universal sortable text ("u" format) and
' renders it as HTML input markup, optionally with a jQuery UI datepicker and a separate time box.
' The Value setter parses user input with the culture chosen by GetCultureInfo from the
' "DateFormat" code. The getter reads the stored text back through getFieldText and caches it in
' mvarvalue, which Unload clears. MaskBox decides the input name and read-only state, then TextBox
' reads the stored value and falls back to a default built from the "DefaultDate" and
' "DefaultTime" properties. It formats the date with ConvertDateToString and adds a time box when
' "DateFieldType" is "2" (time only) or "3" (date and time).
Imports System
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports System.Configuration
Imports System.Text
Imports System.Web
Imports System.Web.Security
Imports Renmenex.Utility

Public Class DateField
#Region "Member variables"
    Inherits Obj

    ''' <summary>
    ''' Cached display text; an empty string is treated as "not loaded", so an empty stored value is
    ''' re-read on each Value read.
    ''' </summary>
    Dim mvarvalue As String
    Dim Prop As New CUProperty
#End Region

    ''' <summary>
    ''' Clearing the cache before the base unload makes the next Value read go back to the property
    ''' instead of returning stale text.
    ''' </summary>
    Public Overrides Sub Unload()
        mvarvalue = ""
        MyBase.Unload()
    End Sub


    Public Property Value() As String
        Get
            ' When the stored text is empty too, getFieldText leaves the cache empty, so this
            ' reload repeats on every read.
            If mvarvalue = "" Then getFieldText()
            Return mvarvalue
        End Get
        Set(ByVal Value As String)
            ' The DateFormat code only picks the parse culture in the date branch below; the
            ' time-only branch does not use it.
            Dim format As String = Me.Properties("DateFormat").Value

            If Value <> "" Then
                If Me.Properties("DateFieldType").Value.Equals("2") Then ' only time
                    Me.Properties("Value").Value = ToHourMinute(Value)
                Else
                    ' With code "1" or "2" the culture is de-CH, so "03.04.2020" parses as 3 April
                    ' 2020 because de-CH puts the day first.
                    Dim cultureinfo As System.Globalization.CultureInfo = GetCultureInfo(format)
                    Dim newDate As Date
                    If Date.TryParse(Value, cultureinfo.DateTimeFormat, System.Globalization.DateTimeStyles.None, newDate) Then

                        ' Year 1 is the DateTime.MinValue year and the empty default from
                        ' GetDefaultDate, so such input clears the stored value instead of saving
                        ' it.
                        If newDate.Year > 1 Then
                            ' "u" gives text such as "2020-04-03 00:00:00Z"; the Z is appended
                            ' without converting the time, and getFieldText and TextBox strip it
                            ' again before parsing.
                            Me.Properties("Value").Value = newDate.ToString("u")
                            ' The cache holds the raw "u" text here, not the short-date display
                            ' text that getFieldText produces on a fresh load.
                            mvarvalue = Me.Properties("Value").Value
                        Else
                            RemoveValue()
                            mvarvalue = String.Empty
                        End If
                    Else
                        RemoveValue()
                        mvarvalue = String.Empty
                    End If
                End If
            Else
                mvarvalue = String.Empty
                RemoveValue()
            End If
        End Set
    End Property


    Private Sub RemoveValue()

        ' An Id of 0 or less means no stored row exists, so there is nothing to remove. Rows
        ' in a non-default language are deleted outright, while the default-language row is
        ' kept and only blanked. The loaded property is blanked in every case, so the getter
        ' does not read the removed date again.
        If Me.Properties("Value").Id > 0 Then
            If Not UtilCommon.GetDefaultLanguage = Me.Properties("Value").Language Then
                ExecNonQuery(String.Format("DELETE FROM dbo.OBJ_PROP_VALUE WHERE obj_prop_value_id = {0}", Me.Properties("Value").Id), 120)
            Else
                Me.Properties("Value").Value = String.Empty
            End If
        End If
        Me.Properties("Value").SetValue(String.Empty)

    End Sub

    ''' <summary>
    ''' Example: "2020-04-03 08:15:00Z" loses its Z, parses to 3 April 2020 08:15, and becomes
    ''' "08:15" for a time-only field or a short date in the thread culture otherwise. Text that
    ''' cannot be parsed makes Convert.ToDateTime throw out of the Value getter.
    ''' </summary>
    Private Sub getFieldText()

        Dim field_text As String = Properties("value").Value

        If field_text <> "" Then

            field_text = field_text.TrimEnd("zZ".ToCharArray()) ' Sonntag, 1. Januar 2006

            Dim i As New System.Globalization.CultureInfo("de-ch")
            Dim msg As Date
            msg = Convert.ToDateTime(field_text, i)

            ' ToShortDateString formats with the current thread culture, not de-CH. A time-only
            ' field keeps its hour and minute.
            If Me.Properties("DateFieldType").Value.Equals("2") Then mvarvalue = msg.ToString("HH:mm") Else mvarvalue = msg.ToShortDateString()
        End If
    End Sub

#Region "Front End functions"

    ''' <summary>
    ''' The shorter overloads pass 0 and empty strings, so the name is derived from Id and the
    ''' IsReadonly flag decides editability.
    ''' </summary>
    Public Function MaskBox(ByVal containerId As Integer) As String
        Return MaskBox(containerId, "", "", "")
    End Function

    Public Function MaskBox() As String
        Return MaskBox(0, "", "", "")
    End Function

    Public Function MaskBox(ByVal name As String, ByVal cssClass As String, ByVal dateFormat As String) As String

        Return MaskBox(0, name, cssClass, dateFormat)

    End Function

    ''' <summary>
    ''' Example: containerId 5 and Id 42 give the name "CT5XId42", and containerId 0 gives "Id42".
    ''' An explicit name makes the box editable regardless of IsReadonly. The dateFormat argument is
    ''' passed on, but TextBox replaces it with the DateFormat property.
    ''' </summary>
    Public Function MaskBox(ByVal containerId As Integer, ByVal name As String, ByVal cssClass As String, ByVal dateFormat As String) As String
        ' Create Textbox     
        Dim strMaskBox As String

        Dim tbName As String
        Dim bReadonly As Boolean

        If name <> "" Then
            tbName = name
            bReadonly = False
        Else
            If containerId = 0 Then
                tbName = "Id" & Id.ToString
            Else
                tbName = "CT" & containerId.ToString & "XId" & Id.ToString
            End If
            bReadonly = IsReadonly
        End If

        ' This check runs after the name logic, so it can force read-only even when an explicit
        ' name was given.
        If Not Utility.AllowEditFieldOnShadowObject(Me) Then
            bReadonly = True
        End If

        ' First we create the textbox itself.	
        strMaskBox = TextBox(tbName, bReadonly, cssClass, dateFormat)

        Return strMaskBox
    End Function

    ''' <summary>
    ''' Returns the date input, then the calendar script or a static icon, then the time input,
    ''' joined by line breaks. The ids "calendar_" and "calendar_time_" plus the name tie the script
    ''' and error label to their inputs.
    ''' </summary>
    Private Function TextBox(ByVal textBoxname As String, ByVal disabled As Boolean _
                            , ByVal cssClass As String _
                        , ByVal dateFormat As String) As String
        ' date Template Tag		

        Dim strTextBox As String = ""

        Dim readOnlyStr As String = ""
        Dim tbName As String
        Dim strValue As String
        Dim timeBoxCode As String = ""
        Dim calendarCode As String = ""

        DevLog.Write("DateField.TextBox()", "dateFormat: " & dateFormat)

        If disabled Then readOnlyStr = "disabled"

        If textBoxname <> "" Then
            tbName = textBoxname
        Else
            tbName = ObjName
        End If

        strValue = Me.Properties("value").Value
        DevLog.Write("(1) DateField.TextBox()", "strValue: " & strValue)

        ' A failing DefaultDate or DefaultTime setting is shown as its message in a span in place
        ' of the inputs, so it does not abort the page. An empty DefaultDate yields year 1, which
        ' the parse below treats as no date, so the box renders empty.
        If strValue.Trim().Length = 0 Then

            Try
                strValue = BuildDefaultDateTime.ToString("u")
            Catch ex As Exception
                strTextBox = "<span id=""calendar_" & tbName & """>" & ex.Message & "</span>"
                Return strTextBox
            End Try

        End If

        DevLog.Write("(2) DateField.TextBox()", "Properties(""DateFormat"").Value: " & Me.Properties("DateFormat").Value)

        ' The caller's dateFormat is overwritten here, so all formatting below follows the stored
        ' DateFormat code.
        dateFormat = Me.Properties("DateFormat").Value          'changed from (name) cause some portals use field (formatKey) for that


        If strValue <> "" Then
            ' Without the Z, Date.TryParse keeps the stored clock time instead of treating it as
            ' UTC and shifting it to local time.
            If strValue.EndsWith("z", StringComparison.OrdinalIgnoreCase) Then
                strValue = strValue.TrimEnd("zZ".ToCharArray())
            End If
        End If

        Dim datTime As Date
        Dim strValueOut As String = String.Empty

        ' This parse uses the thread culture. A failure or year 1 leaves the date box empty and
        ' sets datTime to MinValue, whose 00:00 also empties the time box.
        If Date.TryParse(strValue, datTime) AndAlso datTime.Year > 1 Then
            strValueOut = ConvertDateToString(datTime, dateFormat)
        Else
            datTime = Date.MinValue
        End If

        '   create Date text field 

        Dim datetype As String = Me.Properties("DateFieldType").Value

        Select Case datetype

            ' A time-only field gets no date input and no calendar, so strTextBox stays empty.
            Case "2"        ' only time

            Case Else

                If (Me.Properties("calendar").Value = "1") Then       ' show Calendar
                    If Not disabled Then
                        Dim cultureInfo As System.Globalization.CultureInfo = GetCultureInfo(dateFormat)
                        ' The picker format must match ConvertDateToString: jQuery UI "yy-mm-dd"
                        ' gives 2020-04-03 like "yyyy-MM-dd", and "dd.mm.yy" gives 03.04.2020 like
                        ' the German short date. constrainInput false lets the non-German box
                        ' accept characters outside that format.
                        If Not (cultureInfo.TwoLetterISOLanguageName.Equals("de", StringComparison.OrdinalIgnoreCase)) Then

                            calendarCode = String.Format(" <script>$(function() {{ $( ""#calendar_{0}"" ).datepicker({{dateFormat: ""{1}"", constrainInput: false, changeMonth: true, changeYear: true, firstDay: 1, showOn: ""button"",buttonImage: ""img/icon/calendar.gif"",buttonImageOnly: true}});}});</script>",
                                                         tbName, "yy-mm-dd")
                        Else
                            calendarCode = String.Format(" <script>$(function() {{ $( ""#calendar_{0}"" ).datepicker({{dateFormat: ""{1}"", changeMonth: true, changeYear: true, firstDay: 1, dayNames: ['Sonntag', 'Montag', 'Dienstag', 'Mittwoch', 'Donnerstag', 'Freitag', 'Samstag'], dayNamesMin: ['So', 'Mo', 'Di', 'Mi', 'Do', 'Fr', 'Sa'], monthNames: ['Januar', 'Februar', 'März', 'April', 'Mai', 'Juni', 'Juli', 'August', 'September', 'Oktober', 'November', 'Dezember'], monthNamesShort: ['Jan','Feb','März','Apr','Mai','Jun','Jul','Aug','Sep','Okt','Nov','Dez'], firstDay: 1, showOn: ""button"",buttonImage: ""img/icon/calendar.gif"",buttonImageOnly: true}});}});</script>",
                            tbName, "dd.mm.yy")
                        End If
                    Else
                        calendarCode = "<img class=""ui-datepicker-trigger"" src=""img/icon/calendar.gif"" alt=""..."" title=""..."">"
                    End If
                End If

                ' Codes "2" and "4" are the long formats and get the "large" class; Trim removes
                ' the leading space when cssClass was empty.
                If dateFormat = "4" Or dateFormat = "2" Then
                    cssClass += " large"
                    cssClass = cssClass.Trim()
                End If

                ' The class attribute is left out entirely when there is no class.
                If cssClass.Length > 0 Then
                    strTextBox = String.Format("<input type=""text"" name=""{0}"" class=""{1}"" value=""{2}"" id=""calendar_{0}"" {3}/>", tbName, cssClass, strValueOut, readOnlyStr)
                Else
                    strTextBox = String.Format("<input type=""text"" name=""{0}"" value=""{1}"" id=""calendar_{0}"" {2}/>", tbName, strValueOut, readOnlyStr)
                End If
        End Select


        'build time textbox
        '------------------

        If datetype.Equals("2") Or datetype.Equals("3") Then

            Dim TimeFormatLanguage As Integer = 0

            Try
                ' If the identity lookup throws, the labels use language 0.
                TimeFormatLanguage = Identity.UILanguageId
            Catch ex As Exception

            End Try

            Dim lbl As New Labelling.Labelling(TimeFormatLanguage)


            ' The label is bound to the time input and carries the localized invalid-time text.
            Dim uiTimeError As String = ""

            'invalid time error message
            uiTimeError = String.Format("<label id=""time_message_{0}"" class=""TimeErrorMessage"" for=""calendar_time_{0}"">{1}</label>", tbName, lbl.getString("InvalidTimeMessage"))

            ' this is for main system old version of update portals
            Dim hour As String = IIf(datTime.Hour = 0 And datTime.Minute = 0, "", datTime.Hour.ToString.PadLeft(2, "0"c) & ":")
            ' Example: 09:05 gives "09:" and "05", shown as "09:05", while exactly midnight gives
            ' an empty box; maxlength 6 limits typed input.
            Dim minute As String = IIf(datTime.Hour = 0 And datTime.Minute = 0, "", datTime.Minute.ToString.PadLeft(2, "0"c))

            ' In these templates the error label follows the input, so its index comes before
            ' readOnlyStr, which sits inside the tag.
            If cssClass.Length > 0 Then
                timeBoxCode = String.Format("<input type=""text"" name=""{0}"" class=""{1}"" value=""{2}{3}"" maxlength=""6"" style=""width:32px"" id=""calendar_time_{0}"" {5} /> {4}", tbName, cssClass, hour, minute, uiTimeError, readOnlyStr)
            Else
                timeBoxCode = String.Format("<input type=""text"" name=""{0}"" value=""{1}{2}"" maxlength=""6"" style=""width:32px"" id=""calendar_time_{0}"" {4} /> {3}", tbName, hour, minute, uiTimeError, readOnlyStr)
            End If

        End If

        TextBox = strTextBox & vbCrLf & calendarCode & vbCrLf & timeBoxCode

    End Function

#End Region


    ''' <summary>
    ''' The input is parsed with the thread culture, and unparsable text is returned unchanged.
    ''' Example: "2020-04-03", "" and "de-CH" give the de-CH short date "03.04.2020". An unknown
    ''' culture name throws from the CultureInfo constructor.
    ''' </summary>
    Public Function ConvertDateCulture(ByVal datetime As String, ByVal dateformat As String, ByVal culture As String) As String
        Dim result As Date
        If Date.TryParse(datetime, result) Then

            Dim datestring As String = ""
            Dim timestring As String = ""

            Dim ci As System.Globalization.CultureInfo
            ci = New System.Globalization.CultureInfo(culture, False)

            If dateformat <> "" Then
                datestring = result.ToString(dateformat, ci.DateTimeFormat)
            Else
                datestring = result.ToString("d", ci.DateTimeFormat)
            End If

            Return datestring
        Else
            Return datetime
        End If
    End Function


    ''' <summary>
    ''' An empty or unknown code, including an empty DateFormat property, falls back to the thread
    ''' culture, so results then follow the request or server culture.
    ''' </summary>
    Public Function GetCultureInfo(ByVal dateFormat As String) As System.Globalization.CultureInfo
        ' retrieves culture info for Parsing Date
        ' depending of date format setup on view.
        Dim cultureInfo As System.Globalization.CultureInfo = Nothing
        Select Case dateFormat
            Case "1", "2"
                cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("de-ch")

            Case "3", "4"
                cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-us")

            Case "5"        ' use the browser language
                cultureInfo = GetCultureInfoByBrowser()

            Case Else


                cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        End Select

        Return cultureInfo
    End Function

    Public Function GetCultureInfoByBrowser() As System.Globalization.CultureInfo
        ' this function retrieve culture form browser 
        Dim cultureInfo As System.Globalization.CultureInfo
        Dim userLanguages As String()

        ' Only the first Accept-Language entry is used: "de-CH" becomes de-CH, and a neutral "fr"
        ' becomes a specific culture through CreateSpecificCulture. A name the framework rejects
        ' raises an ArgumentException subclass and falls back to the thread culture.
        userLanguages = HttpContext.Current.Request.UserLanguages
        If userLanguages Is Nothing OrElse _
           userLanguages.Length = 0 Then
            cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Else
            Try
                Dim language As String = userLanguages(0).ToLowerInvariant().Trim()
                cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture(language)
            Catch ex As ArgumentException
                cultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            End Try
        End If

        Return cultureInfo
    End Function

    ''' <summary>
    ''' Example: any German culture, including de-AT from a browser with code "5", formats 3 April
    ''' 2020 as its short date, e.g. "03.04.2020", while every other culture gives "2020-04-03". A
    ''' year-1 date returns an empty string.
    ''' </summary>
    Public Function ConvertDateToString(ByVal dateExpr As DateTime, ByVal dateFormat As String) As String
        ' Note: The English format is Month/Day/Year and
        ' the German standard is dd.MM.yyyy  , 
        Dim dateOut As String = String.Empty


        ' year 1 marks an invalid date.
        If dateExpr.Year > 1 Then
            'there is date, continue
            Dim cultureInfo As System.Globalization.CultureInfo = GetCultureInfo(dateFormat)
            'fix issue when using web site language  to set  date format
            If (cultureInfo.TwoLetterISOLanguageName.Equals("de", StringComparison.OrdinalIgnoreCase)) Then
                dateOut = dateExpr.ToString("d", cultureInfo.DateTimeFormat)
            Else
                dateOut = dateExpr.ToString("yyyy-MM-dd")
            End If
        End If

        Return dateOut
    End Function

    ''' <summary>
    ''' Maps codes "1" to "4" to a standard format specifier (short "d" or long "D") and a culture
    ''' name; any other code leaves part1 and part2 as the caller passed them.
    ''' </summary>
    Public Sub GetCultureFormat(ByVal dateFormatVal As String, ByRef part1 As String, ByRef part2 As String)

        Dim language As String = ""

        Select Case dateFormatVal
            Case "1"
                part1 = "d"
                part2 = "de-CH"
            Case "2"
                part1 = "D"
                part2 = "de-CH"
            Case "3"
                part1 = "d"
                part2 = "en-US"
            Case "4"
                part1 = "D"
                part2 = "en-US"
        End Select

    End Sub


    ''' <summary>
    ''' These are jQuery UI datepicker patterns, not .NET ones: "DD" is the full day name, "MM" the
    ''' full month name, "m" the month without a leading zero, and "yy" a four-digit year. Other
    ''' codes return an empty string.
    ''' </summary>
    Function GetDateFormatString(ByVal dateFormatVal As String) As String
        Dim datFormat As String = ""
        Select Case dateFormatVal
            Case "1"
                datFormat = "dd.mm.yy"
            Case "2"
                datFormat = "DD, d. MM yy"
            Case "3"
                datFormat = "m/dd/yy"
            Case "4"
                datFormat = "DD, MM dd, yy"
        End Select
        Return datFormat
    End Function

    Function GetDateFormatString_dotNET(ByVal dateFormatVal As String) As String
        ' returns a real .net date format string
        Dim datFormat As String = ""
        ' Other values return an empty string, and GetDefaultDate then falls back to "dd.MM.yyyy".
        Select Case dateFormatVal
            Case "1", "2"
                datFormat = "dd.MM.yyyy"
            Case "3", "4"
                datFormat = "MM/dd/yyyy"
        End Select
        Return datFormat
    End Function
    ''' <summary>
    ''' if .Value is empty gets default date.
    ''' </summary>
    Private Function BuildDefaultDateTime() As Date
        ' Example: DefaultDate "[actual]+[day:1]" on 3 April 2020 and DefaultTime "08:30" give 4
        ' April 2020 08:30:00. Exceptions are rethrown so that TextBox shows their message.
        Try
            Dim newDate As Date = GetDefaultDate()
            Dim newTime As TimeSpan = GetDefaultTime()

            Return New Date(newDate.Year, newDate.Month, newDate.Day, newTime.Hours, newTime.Minutes, newTime.Seconds)

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Private Function GetDefaultDate() As Date

        ' Lowercasing and removing every space turns "[Actual] + [Day:7]" into "[actual]+[day:7]",
        ' the form the pattern below expects.
        Dim value As String = Me.Properties("DefaultDate").Value.ToLower
        value = value.Trim.Replace(" ", "")

        If value.Length = 0 Then
            Return New Date(1, 1, 1)
        Else
            Try
                'added capability to parse complex date as : 31.10.2007   und for something like 10/18/2007
                Dim dateFormat As String = GetDateFormatString_dotNET(Me.Properties("DateFormat").Value)
                If dateFormat = "" Then dateFormat = "dd.MM.yyyy"
                Dim objDate As Date
                ' An exact date such as "31.10.2007" with code "1", or "10/18/2007" with code "3",
                ' is read with the invariant culture and returned as is.
                If Date.TryParseExact(value, dateFormat, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, objDate) Then

                    Return objDate

                End If
            Catch
            End Try
            ' The setting must be bracketed tokens, each optionally followed by + or -; anything
            ' else is reported as an incorrect setting.
            Dim pattern As String = "^((\[actual\][+-]?)|(\[(year|month|day):[0-9]+\][+-]?))+$"
            Dim re As New Text.RegularExpressions.Regex(pattern)

            If Not re.IsMatch(value) Then
                Throw New Exception("Setting for DefaultDate property incorrect:<b>" & value & "</b>")
            End If

            value = value.Replace("[", "")

            ' "[actual]+[day:7]" becomes "actual]+day:7]" and splits into "actual" and "+day:7".
            ' The first character of each token is joined to its number, so "+day:7" gives 7 and
            ' "-month:1" gives -1. A token without a sign in front, such as a leading "[day:7]",
            ' gives "d7", which fails to parse and raises the incorrect-setting exception. A later
            ' token of the same kind overwrites an earlier one.
            Dim DefValues() As String = value.Split("]".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            ' The offsets start from today's local date at midnight.
            Dim actualDate As Date = Date.Now.Date
            Dim monthDiff, yearDiff, dayDiff As Integer

            monthDiff = 0
            yearDiff = 0
            dayDiff = 0

            Try

                For Each def As String In DefValues

                    If def.IndexOf("day") <> -1 Then
                        dayDiff = Integer.Parse(def.Substring(0, 1) & def.Split(":"c).GetValue(1).ToString())

                    ElseIf def.IndexOf("month") <> -1 Then
                        monthDiff = Integer.Parse(def.Substring(0, 1) & def.Split(":"c).GetValue(1).ToString())

                    ElseIf def.IndexOf("year") <> -1 Then
                        yearDiff = Integer.Parse(def.Substring(0, 1) & def.Split(":"c).GetValue(1).ToString())

                    End If
                Next

                ' Days are added before months and years, and AddMonths clamps the day. Example:
                ' 30 January 2020 with "[actual]+[day:1]+[month:1]" becomes 31 January, then 29
                ' February 2020.
                actualDate = actualDate.AddDays(dayDiff)
                actualDate = actualDate.AddMonths(monthDiff)
                actualDate = actualDate.AddYears(yearDiff)

            Catch ex As Exception
                Throw New Exception("Setting for DefaultDate property incorrect <br/> --------" & ex.Message)
            End Try

            Return actualDate

        End If
    End Function

    ''' <summary>
    ''' A plain TimeSpan such as "08:30" is used directly, with its Hours, Minutes and Seconds taken
    ''' by BuildDefaultDateTime. A bare number such as "8" parses as eight days, whose Hours part is
    ''' 0.
    ''' </summary>
    Private Function GetDefaultTime() As TimeSpan

        Dim value As String = Me.Properties("DefaultTime").Value.ToLower.Trim

        If value.Length = 0 Then
            Return New TimeSpan(0, 0, 0)
        Else
            Dim ts As New TimeSpan
            Try
                ts = TimeSpan.Parse(value)
                Return ts
            Catch
                ' Only text that TimeSpan.Parse rejects, such as "[actual]+[hour:2]" or
                ' "[actual]-[min.15]", reaches this grammar. Hour and minute tokens take either
                ' ":" or "." before the number and follow the same sign-in-front rule as the date
                ' tokens.
                Dim pattern As String = "^((\[actual\][+-]?)|(\[(hour|min)[:.][0-9]+\][+-]?))+$"
                Dim re As New Text.RegularExpressions.Regex(pattern)

                If Not re.IsMatch(value) Then
                    Throw New Exception("Setting for DefaultTime property incorrect:<b>" & value & "</b>")
                End If

                value = value.Replace("[", "")

                Dim DefValues() As String = value.Split("]".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                Dim minuteDiff, hourDiff As Integer

                minuteDiff = 0
                hourDiff = 0

                Try

                    For Each def As String In DefValues

                        If def.IndexOf("hour") <> -1 Then
                            hourDiff = Integer.Parse(def.Substring(0, 1) & def.Split(":"c, "."c).GetValue(1).ToString())

                        ElseIf def.IndexOf("min") <> -1 Then
                            minuteDiff = Integer.Parse(def.Substring(0, 1) & def.Split(":"c, "."c).GetValue(1).ToString())

                        End If
                    Next

                    ' The TimeSpan constructor normalises overflow. At 23:40 with +[hour:2]
                    ' the result is 1.01:40, and BuildDefaultDateTime keeps only Hours, so the
                    ' default becomes 01:40 on the same date. At 00:10 with -[min:30] the span
                    ' is negative, and the Date constructor then throws.
                    ts = New TimeSpan(DateTime.Now.Hour + hourDiff, DateTime.Now.Minute + minuteDiff, 0)

                Catch ex As Exception
                    Throw New Exception("Setting for DefaultTime property incorrect <br/> --------" & ex.Message)
                End Try

                Return ts
            End Try

        End If

    End Function

End Class
