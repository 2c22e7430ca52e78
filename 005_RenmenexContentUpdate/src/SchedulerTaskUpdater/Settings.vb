' Keeps scheduler settings as shared module-wide state: an active flag, a name and a list of
' weekly run times, all read from a content page. Load must run before the fields are read. Each
' call reloads the page and replaces the list. Each entry's next run is worked out from a German
' weekday name and an HH:mm time.
Imports System.Collections.Generic

Namespace SchedulerTaskUpdater
Public Module Settings

    Public DSN As String = System.Configuration.ConfigurationManager.AppSettings("DSN")

    Public CUPage As New Page

    Public ObjWorkflowID As Integer = -1
    Public WorkflowTaskID As Integer = -1

    Public bIsActive As Boolean = False
    Public SchedulerName As String = ""
    Public SchedulerList As New List(Of SchedulerItem)

   

    Public Sub Load(ByVal ObjID As Integer, ByVal LangId As Integer)

        CUPage.LanguageCode = LangId
        CUPage.Load(ObjID)
        bIsActive = ParseBool(CUPage.Objects.Item("Schedule_Active").Properties.Item("Value").Value)
        SchedulerName = CUPage.Objects.Item("Schedule_Name").Properties.Item("Value").Value

        SchedulerList = New List(Of SchedulerItem)

        Dim coContainers As ObjectSet = CUPage.ObjectSets.Item("cuList")
        For Each itm As Container In coContainers.Containers
            Dim dtItem As New SchedulerItem

            ' Field 1 holds the weekday name and field 2 the time. DateAll is the next future
            ' occurrence of that day and time.
            dtItem.Tag = ParseDayToInt(itm.Fields(1).Value)
            dtItem.Time = itm.Fields(2).Value
            dtItem.DateAll = PrepareDateTime(dtItem.Tag, dtItem.Time)

            SchedulerList.Add(dtItem)

        Next
        ' An empty list forces the scheduler inactive, whatever Schedule_Active says.
        If SchedulerList.Count > 0 Then
            'Everything is OK! 
        Else
            bIsActive = False
        End If
    End Sub

    Private Function PrepareDateTime(ByVal iDay As Integer, ByVal strTime As String) As Date
        Dim datRes As Date = Now
        Dim hr As Integer = 0
        Dim min As Integer = 0

        Dim arrMin() As String = strTime.Split(":"c)
        hr = ParseInt(arrMin(0))
        min = ParseInt(arrMin(1))
        ' DayOfWeek counts Sunday as 0, so (day + 6) Mod 7 gives the days since Monday:
        ' Wednesday's 3 gives 2 and Sunday's 0 gives 6. Subtracting that lands on this week's
        ' Monday.
        datRes = datRes - New TimeSpan((CInt(datRes.DayOfWeek) + 6) Mod 7, 0, 0, 0)
        Try
            ' An invalid hour or minute makes the constructor throw. The catch then keeps Monday
            ' with the current time of day.
            datRes = New Date(datRes.Year, datRes.Month, datRes.Day, hr, min, 0)
        Catch ex As Exception

        End Try

        datRes = datRes + New TimeSpan(iDay, 0, 0, 0)

        ' Example: on a Wednesday at 10:00, Montag 08:30 gives Monday 08:30 of this week, which is
        ' already past, so a week is added.
        If datRes > Now Then
            'do nothing
        Else
            datRes = datRes + New TimeSpan(7, 0, 0, 0)
        End If


        Return datRes
    End Function

    ''' <summary>
    ''' Maps montag through sonntag to 0 through 6 in any letter case. Any other text gives 0, the
    ''' same as Monday.
    ''' </summary>
    Private Function ParseDayToInt(ByVal strDay As String) As Integer
        Dim res As Integer = 0
        strDay = strDay.ToLower

        If "montag" = strDay Then
            res = 0
        End If
        If "dienstag" = strDay Then
            res = 1
        End If
        If "mittwoch" = strDay Then
            res = 2
        End If
        If "donnerstag" = strDay Then
            res = 3
        End If
        If "freitag" = strDay Then
            res = 4
        End If

        If "samstag" = strDay Then
            res = 5
        End If
        If "sonntag" = strDay Then
            res = 6
        End If

        Return res
    End Function

    Private Function ParseInt(ByVal strInt As String) As Integer
        Dim res As Integer = 0
        Try
            res = Convert.ToInt32(strInt)
        Catch ex As Exception
            res = 0
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Only the exact string 1 counts as true.
    ''' </summary>
    Private Function ParseBool(ByVal strBool As String) As Boolean
        Dim res As Boolean = False
        Try
            If "1" = strBool Then
                res = True
            Else
                res = False
            End If
        Catch ex As Exception
            res = False
        End Try

        Return res
    End Function

End Module
End Namespace
