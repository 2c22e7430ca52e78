Imports System.Data.SqlClient
Imports Renmenex.Utility
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web


''' <summary>
''' Survey object that takes its id from the current request's query string, reads its questions and
''' scores from the database, and stores submitted answers.
''' </summary>
Public Class Survey
    Inherits Page
    ''' <summary>
    ''' init acts only while this holds -1; nothing in this class assigns it.
    ''' </summary>
    Private mintId As Short = -1
    ''' <summary>
    ''' Filled from the Page_id query value by getQStringId and carried into Link.
    ''' </summary>
    Private mlngPageId As Integer
    Private mScore As Score
    Private mTicket As String


    ''' <summary>
    ''' Construction calls init, so a Survey can only be built while HttpContext.Current is
    ''' available, because getQStringId reads its Request.
    ''' </summary>
    Sub New()
        init()
    End Sub

    ''' <summary>
    ''' Each Get runs the query again and builds a new collection of child objects of class 44 with
    ''' type below 2. Every question copies this survey's settings, Ticket and Id. A failing row is
    ''' logged and skipped, so the loop continues with the next row. Set only passes the value to
    ''' the base property.
    ''' </summary>
    Public Overrides Property Questions() As Questions
        Get
            Dim strSQL As String
            Dim colQuestions As New Questions


            strSQL = "Select Distinct obj_id, ObjName, obj_class_id From getChildObjects(" _
            & "0," & Id & ") WHERE type < 2 AND Obj_class_id = 44"
            Dim dt As SqlDataReader = Utility.getReader(strSQL)
            Do While dt.Read()
                Try
                    Dim q As Question = colQuestions.Add(dt.Item("objName").ToString(), CInt(dt.Item("obj_id")))
                    q.InheritSettings(Me)

                    q.Ticket = Ticket
                    q.SurveyId = Id
                Catch ex As Exception
                    WriteApplicationLog(ex.Message)
                End Try
            Loop
            dt.Close()
            Return colQuestions
        End Get
        Set(ByVal value As Questions)
            MyBase.Questions = value
        End Set

    End Property

    Public Overrides ReadOnly Property Link() As String
        Get
            ' init runs again so that Id and mlngPageId come from the current request before the
            ' URL is built.
            init()
            ' For example, Id 12, page 3, ticket abc and web 1 give
            ' ".../tool/survey/survey.aspx?surveyid=12&Page_id=3&Ticket=abc&Lang=<LanguageCode>&WebId=1".
            Return Web.AbsoluteApplicationPath & "tool/survey/survey.aspx?surveyid=" & Id & "&Page_id=" & _
            mlngPageId & "&Ticket=" & Ticket & "&Lang=" & LanguageCode & "&WebId=" & Web.Id
        End Get
    End Property

    ''' <summary>
    ''' Adds up the CP_Score points for this ticket and survey. It returns 0 when the ticket is
    ''' empty or nothing matches.
    ''' </summary>
    Public ReadOnly Property Total() As Integer
        Get
            Dim lngTotal As Integer = 0

            If Not Ticket = "" Then
                Dim strSQL As String = "Select sum(points) as score FROM CP_Score where Ticket=@Ticket And survey_id=" & Id

                Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL, New SqlParameter("@Ticket", Ticket))

                ' SUM returns one row holding NULL when no rows match, so the DBNull check keeps
                ' the result at 0.
                If dr.Read() AndAlso Not (dr("score") Is DBNull.Value) Then lngTotal = dr("score")

                dr.Close()
            End If

            Return lngTotal
        End Get
    End Property


    ''' <summary>
    ''' True while the contact has no score row for this survey, and false once any row exists.
    ''' </summary>
    Public ReadOnly Property CheckPollContactID(ByVal contactId As String) As Boolean
        Get

            Dim blnCheck As Boolean = True
            Dim strSQL As String = "Select TOP 1 contact_id FROM CP_SCORE WHERE (survey_id = " & Id & ") AND (contact_id = @ContactId)"
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL, New SqlParameter("@ContactId", contactId.ToString))

            If dr.Read() Then blnCheck = False

            dr.Close()

            Return blnCheck
        End Get

    End Property


    ''' <summary>
    ''' True as soon as at least one score row exists for this survey.
    ''' </summary>
    Public ReadOnly Property CheckEntriesCount() As Boolean
        Get
            Dim blnEntries As Boolean = False
            Dim strSQL As String = "Select Top 1 score_id FROM CP_SCORE WHERE (survey_id = " & Id & ")"
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, strSQL)

            If dr.Read() Then
                blnEntries = True
            End If

            dr.Close()
            Return blnEntries
        End Get

    End Property

    ''' <summary>
    ''' Created on first access with SurveyId set at that time. Later reads return the same
    ''' instance.
    ''' </summary>
    Public ReadOnly Property Score() As Score
        Get
            If mScore Is Nothing Then
                mScore = New Score
                mScore.SurveyId = Id
            End If
            Return mScore
        End Get
    End Property


    ''' <summary>
    ''' Each use of Questions runs its query, so this reads the database once for Count and once per
    ''' index. With question maxima of 5, 3 and 2 the result is 10.
    ''' </summary>
    Public ReadOnly Property MaxPoints() As Integer
        Get
            Dim i As Integer
            Dim Total As Integer
            Dim q As Integer = Questions.Count

            ' The loop runs from 1 to Count, so it expects the collection to be indexed from 1.
            For i = 1 To q
                Total += Questions(i).MaxPoints
            Next

            Return Total

        End Get
    End Property

    Public Property Ticket() As String
        Get
            ' In VB, Nothing also compares equal to "", so an unset ticket is fetched through
            ' GetTicket.
            If mTicket = "" Then mTicket = GetTicket()
            Return mTicket
        End Get
        Set(ByVal value As String)
            mTicket = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the si query value, or 0 when si is empty. As a side effect it sets mlngPageId. CInt
    ''' throws on non-numeric text.
    ''' </summary>
    Private Function getQStringId() As Integer
        Dim c As HttpContext = HttpContext.Current
        Dim request As HttpRequest = c.Request


        Dim r As Integer = 0
        mlngPageId = CInt(request.QueryString("Page_id"))
        Dim s As String = request.QueryString("si")
        If Not s = "" Then
            r = CInt(s)
        End If
        Return r
    End Function

    Private Sub init()
        If mintId = -1 Then
            ' getQStringId is called twice, and each call reads the query string again.
            If getQStringId() > 0 Then Load(getQStringId)
        End If
    End Sub

    ''' <summary>
    ''' Works on the container named by the ContainerID form field. If the survey is locked and
    ''' overwrite is not forced, one already answered question blocks the whole save. Otherwise the
    ''' container's existing scores are deleted first, so that a resubmission replaces them.
    ''' </summary>
    Public Sub SaveAnswers(ByVal alwaysAllowQuestionOverwrite As Boolean)
        Dim Request As System.Web.HttpRequest = System.Web.HttpContext.Current.Request
        Dim i As Integer
        Dim key As String
        Dim bEnableAnswer As Boolean = True
        Dim clsContainer As New Container

        clsContainer.Load(CInt(Request.Form("ContainerID")))

        If Not alwaysAllowQuestionOverwrite AndAlso Properties("Locked").Value = "1" Then

            For Each objQuestion As Question In clsContainer.Questions

                If objQuestion.CheckSurveyQuestion Then
                    bEnableAnswer = False
                    Exit For
                End If

            Next

        Else
            For Each objQuestion As Question In clsContainer.Questions
                objQuestion.DeleteQuestionScore()
            Next
        End If

        If bEnableAnswer Then
            If Not Request.Form("Answers") Is Nothing Then
                ' Answers can hold several values, and each value is an answer id.
                For i = 0 To Request.Form.GetValues("Answers").Length - 1
                    Dim l As New Answer
                    l.Load(CInt(Request.Form.GetValues("Answers")(i)))
                    l.Selected = True
                Next
            End If

            For Each key In Request.Form.Keys
                ' Keys containing "Answer-" carry an answer id as their value.
                If InStr(key, "Answer-") > 0 Then
                    Dim l As New Answer
                    l.Load(CInt(Request.Form(key)))
                    l.Selected = True
                End If
            Next

            For Each key In Request.Form.Keys
                If InStr(key, "Id") > 0 Then
                    Dim l As New Answer
                    ' Mid(key, 3) takes the text from the third character on, so "Id42" loads
                    ' answer 42. A non-empty value becomes its AnswerText.
                    l.Load(CInt(Mid(key, 3)))
                    If Request.Form(key) <> "" Then
                        l.AnswerText = Request.Form(key)
                    End If

                End If
            Next

        End If
    End Sub
End Class
