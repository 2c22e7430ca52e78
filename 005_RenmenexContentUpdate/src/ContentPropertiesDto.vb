' Holds one content-properties record and reads its per-record settings. The settings are loaded
' from the database on the first access to ContentSettings and then cached on the instance. Each
' GetSetting method looks up a fixed key through GetSettingValueByKey, which yields an empty
' string when the key is missing. It then turns the text into a typed value, falling back to a
' caller-supplied default when the text is empty or unparsable.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq

Public Class ContentPropertiesDto

    Public Property Id As Integer
    Public Property ObjId As Integer
    Public Property Version As Integer
    Public Property ContentName As String
    Public Property ContentTitle As String
    Public Property DateContent As DateTime?

    Private _contentSettings As Dictionary(Of String, String)
    ''' <summary>
    ''' Loaded once per instance with client 0 and this record's Id, so Id must be set before the
    ''' first read; later changes to Id do not reload. GetContentSettings returns an empty
    ''' dictionary rather than Nothing on failure, so a failed load is cached too and is not
    ''' retried.
    ''' </summary>
    Public ReadOnly Property ContentSettings As Dictionary(Of String, String)
        Get
            If _contentSettings Is Nothing Then
                _contentSettings = ContentPropertiesUtility.GetContentSettings(0, Me.Id)
            End If

            Return _contentSettings
        End Get
    End Property

    ''' <summary>
    ''' Keys are matched case-sensitively, because GetContentSettings builds the dictionary with the
    ''' default comparer; a missing key gives String.Empty.
    ''' </summary>
    Public Function GetSettingValueByKey(key As String) As String
        Dim ret As String = String.Empty
        Dim settings As Dictionary(Of String, String) = Me.ContentSettings
        If settings IsNot Nothing AndAlso settings.ContainsKey(key) Then
            ret = settings.Item(key)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Any text that Integer.TryParse accepts is kept, including zero or negatives. "25" gives 25
    ''' and "0" gives 0, while a missing key or "abc" gives the default 10.
    ''' </summary>
    Public Function GetSettingPageSize(Optional defaultValue As Integer = 10) As Integer
        Dim ret As Integer
        Dim val As String = GetSettingValueByKey("CoFi_Settings_PageSize")

        If Not Integer.TryParse(val, ret) Then
            ret = defaultValue
        End If

        Return ret
    End Function

    Public Function GetSettingSortBy(Optional defaultValue As String = "") As String
        Dim ret As String = GetSettingValueByKey("CoFi_Settings_SortBy")

        If String.IsNullOrEmpty(ret) Then
            ret = defaultValue
        End If

        Return ret
    End Function

    Public Function GetSettingFilter(Optional defaultValue As String = "") As String
        Dim ret As String = GetSettingValueByKey("CoFi_Settings_Filter")

        If String.IsNullOrEmpty(ret) Then
            ret = defaultValue
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Splits on commas and keeps only the pieces that parse as integers, so "3, x ,12" yields {3,
    ''' 12}. TryParse tolerates the surrounding spaces, and empty pieces from ",," are skipped. A
    ''' missing key yields an empty list.
    ''' </summary>
    Public Function GetSettingAllowFilterBy() As List(Of Integer)
        Dim ret As New List(Of Integer)
        Dim val As String = GetSettingValueByKey("CoFi_Settings_AllowFilterBy")

        If Not String.IsNullOrEmpty(val) Then
            Dim arrValue As List(Of String) = val.Split(",".ToArray()).ToList()

            For Each item As String In arrValue
                Dim propId As Integer
                If Integer.TryParse(item, propId) Then
                    ret.Add(propId)
                End If
            Next
        End If

        Return ret
    End Function

    Public Function GetSettingFromLastDay(Optional defaultValue As Integer = 0) As Integer
        Dim ret As Integer
        Dim val As String = GetSettingValueByKey("CoFi_Settings_FromLastDay")

        If Not Integer.TryParse(val, ret) Then
            ret = defaultValue
        End If

        Return ret
    End Function

    ''' <summary>
    ''' The default applies only when the stored value is empty; any other text decides the result.
    ''' So " TRUE " trims to True, while "yes" or "0" gives False even when the default is True.
    ''' </summary>
    Public Function GetSettingHideViewed(Optional defaultValue As Boolean = False) As Boolean
        Dim ret As Boolean = defaultValue
        Dim val As String = GetSettingValueByKey("CoFi_Settings_HideViewed")

        If Not String.IsNullOrEmpty(val) Then
            val = val.Trim()
            ret = val.Equals("1") Or val.Equals("true", StringComparison.OrdinalIgnoreCase)
        End If

        Return ret
    End Function

    Public Function GetSettingContentFromDate() As DateTime?
        Dim val As String = GetSettingValueByKey("CoFi_Settings_ContentFromDate")
        Return ParseDate(val)
    End Function

    Public Function GetSettingContentToDate() As DateTime?
        Dim val As String = GetSettingValueByKey("CoFi_Settings_ContentToDate")
        Return ParseDate(val)
    End Function
    ''' <summary>
    ''' Returns the stored text as saved, without parsing; an absent key gives "".
    ''' </summary>
    Public Function GetStrContentFromDate() As String
        Dim val As String = GetSettingValueByKey("CoFi_Settings_ContentFromDate")
        If val IsNot Nothing And val <> "" Then
            Return val
        Else
            Return ""
        End If
    End Function
    Public Function GetStrContentToDate() As String
        Dim val As String = GetSettingValueByKey("CoFi_Settings_ContentToDate")
        If val IsNot Nothing And val <> "" Then
            Return val
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Only exact matches against the nine formats succeed. A value shaped like yyyy-MM-dd HH:mm
    ''' parses, while one with a single-digit month or a T between date and time returns Nothing.
    ''' </summary>
    Private Function ParseDate(strDate As String) As DateTime?
        Dim ret As DateTime? = Nothing

        If Not String.IsNullOrEmpty(strDate) Then
            Dim format As String = "yyyy-MM-dd,yyyy-MM-dd HH:mm,yyyy-MM-dd HH:mm:ss,yyyy/MM/dd,yyyy/MM/dd HH:mm,yyyy/MM/dd HH:mm:ss,yyyy.MM.dd,yyyy.MM.dd HH:mm,yyyy.MM.dd HH:mm:ss"
            Dim arrFormat As String() = format.Split(",".ToArray())
            Dim contentDate As DateTime
            ' Because CurrentCulture is passed, the '/' and ':' in the formats match that
            ' culture's date and time separators.
            If DateTime.TryParseExact(strDate, arrFormat, CultureInfo.CurrentCulture, DateTimeStyles.None, contentDate) Then
                ret = contentDate
            End If
        End If

        Return ret
    End Function
End Class
