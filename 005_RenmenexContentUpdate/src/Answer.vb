Imports System.Web
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' One answer of a survey or form question (class 45). A ticked answer is a CP_SCORE row of the
''' visitor's ticket; Points counts towards the score. Survey inputs post the answer Id (check
''' boxes as "Answers", radio buttons as "Answer-" plus the question Id, text as "Id" plus the
''' answer Id); form inputs post under the question's name, as Form.vb's scripts read them.
''' </summary>
Public Class Answer
    Inherits Field

    ''' <summary>
    ''' The owning question is the loaded Parent when there is one; otherwise an Obj is built from
    ''' ParentId. Either way the score row and the form input names get a question Id and ObjName.
    ''' </summary>
    Private ReadOnly Property Question() As Obj
        Get
            If Parent IsNot Nothing Then Return Parent
            Return New Obj(ParentId)
        End Get
    End Property

    ''' <summary>
    ''' A positive SurveyId on the parent Question wins. Otherwise the request's "surveyid"
    ''' parameter is used, and 0 when it is missing or not numeric: "12" gives 12, "abc" gives 0.
    ''' Outside a request the ?. yields Nothing, IsNumeric fails and 0 comes back.
    ''' </summary>
    Private ReadOnly Property SurveyId() As Integer
        Get
            Dim q = TryCast(Parent, Question)
            If q IsNot Nothing AndAlso q.SurveyId > 0 Then Return q.SurveyId
            Dim id As String = HttpContext.Current?.Request("surveyid")
            If IsNumeric(id) Then Return CInt(id)
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Writing a choice (SaveScore) and reading it back (CheckSurveyAnswer) both key on this value,
    ''' so the ticket must stay the same across requests for a stored choice to show as ticked.
    ''' </summary>
    Private ReadOnly Property Ticket() As String
        Get
            Dim q = TryCast(Parent, Question)
            If q IsNot Nothing Then Return q.Ticket
            Return Utility.GetTicket()
        End Get
    End Property

    ''' <summary>
    ''' A missing or non-numeric Points property counts as 0. CInt rounds decimal text to even:
    ''' "2.5" gives 2 and "3.5" gives 4.
    ''' </summary>
    Public ReadOnly Property Points() As Integer
        Get
            Dim p As String = Properties("Points").Value
            If IsNumeric(p) Then Return CInt(p)
            Return 0
        End Get
    End Property

    ''' <summary>Setting it True stores the visitor's choice with the answer's points.</summary>
    Public Property Selected() As Boolean
        Get
            ' Each read runs a COUNT query, so nothing is cached between reads.
            Return CheckSurveyAnswer()
        End Get
        Set(ByVal value As Boolean)
            ' False is ignored and no existing row is removed. Each True adds another CP_SCORE row
            ' without checking for an earlier one.
            If value Then SaveScore("")
        End Set
    End Property

    Public WriteOnly Property AnswerText() As String
        Set(ByVal value As String)
            ' The posted text of a text answer is stored as a score row with the answer's full
            ' points, even when the text is empty.
            SaveScore(value)
        End Set
    End Property

    ''' <summary>
    ''' The method always inserts and never updates, so every call adds one row. Parameters carry
    ''' the visitor's text as data rather than as SQL. A Nothing ticket is sent as an empty string.
    ''' </summary>
    Private Sub SaveScore(ByVal text As String)
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text,
            "INSERT INTO CP_SCORE (survey_id, question_id, answer_id, ticket, points, answer_text) VALUES (@survey_id, @question_id, @answer_id, @ticket, @points, @answer_text)",
            New SqlClient.SqlParameter("@survey_id", SurveyId), New SqlClient.SqlParameter("@question_id", Question.Id),
            New SqlClient.SqlParameter("@answer_id", Id), New SqlClient.SqlParameter("@ticket", If(Ticket, "")),
            New SqlClient.SqlParameter("@points", Points), New SqlClient.SqlParameter("@answer_text", text))
    End Sub

    ''' <summary>True when the visitor's ticket has chosen this answer.</summary>
    Public Function CheckSurveyAnswer() As Boolean
        ' The count is taken over answer and ticket only, not over the survey. An answer id chosen
        ' under any survey therefore counts.
        Dim o As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
            "SELECT COUNT(*) FROM CP_SCORE WHERE answer_id = @answer_id AND ticket = @ticket",
            New SqlClient.SqlParameter("@answer_id", Id), New SqlClient.SqlParameter("@ticket", If(Ticket, "")))
        ' Any matching row, one or several, yields True.
        Return CInt(o) > 0
    End Function

    ''' <summary>
    ''' Votes counts every ticket's rows for this answer within SurveyId, and the query runs on
    ''' every read.
    ''' </summary>
    Public ReadOnly Property Votes() As Integer
        Get
            Return CInt(SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                "SELECT COUNT(*) FROM CP_SCORE WHERE answer_id = @answer_id AND survey_id = @survey_id",
                New SqlClient.SqlParameter("@answer_id", Id), New SqlClient.SqlParameter("@survey_id", SurveyId)))
        End Get
    End Property

    ''' <summary>This answer's share of the question's votes, 0 when there are none.</summary>
    Public Function VotesPercent() As Double
        ' The total comes from the parent Question's Votes. An answer without a Question parent
        ' has a total of 0 and returns 0, which also avoids dividing by zero.
        Dim q = TryCast(Parent, Question)
        Dim total As Integer = If(q Is Nothing, 0, q.Votes)
        If total = 0 Then Return 0
        ' For example, 3 votes of a total of 12 gives 3 * 100.0 / 12 = 25.0.
        Return Votes * 100.0 / total
    End Function

    ''' <summary>The percentage as a bar of at most barWidth pixels.</summary>
    Default Public ReadOnly Property Item(ByVal barWidth As Integer) As String
        Get
            ' The width is the percentage scaled to barWidth and rounded. 25% with a barWidth of
            ' 200 gives 50px, 33.3% gives 66.6, which rounds to 67px, and no votes gives
            ' width:0px.
            Return "<div class=""bar"" style=""width:" & CInt(VotesPercent() * barWidth / 100) & "px""></div>"
        End Get
    End Property

    ''' <summary>
    ''' Each part starts with its own leading space, so the result can be appended straight after
    ''' the value attribute. An empty class name leaves out the class attribute.
    ''' </summary>
    Private Function Attributes(ByVal checked As Boolean, ByVal disabled As Boolean, ByVal mandatoryClass As String) As String
        Dim s As String = ""
        If checked Then s &= " checked=""checked"""
        If disabled Then s &= " disabled=""disabled"""
        If mandatoryClass <> "" Then s &= " class=""" & mandatoryClass & """"
        Return s
    End Function

    ''' <summary>
    ''' Every survey check box is named "Answers", so the browser posts all ticked answer Ids under
    ''' one key. The "cu" + Id id ties the label to the box, and the stored choice pre-ticks the box
    ''' on reload.
    ''' </summary>
    Public Function SurveyCheckBoxExtended(ByVal disabled As Boolean, ByVal highlightAsMandatory As Boolean) As String
        Return "<li><input type=""checkbox"" name=""Answers"" id=""cu" & Id & """ value=""" & Id & """" &
            Attributes(CheckSurveyAnswer(), disabled, If(highlightAsMandatory, "mandatorySurveyCheckBox", "")) & " /><label for=""cu" & Id & """>" & EditorReplaceUmlaut(Caption) & "</label></li>"
    End Function

    Public Function SurveyRadioButtonExtended(ByVal disabled As Boolean, ByVal highlightAsMandatory As Boolean) As String
        ' The group name "Answer-" plus the question Id allows one choice per question, and radio
        ' buttons of different questions on one page stay independent.
        Return "<li><input type=""radio"" name=""Answer-" & Question.Id & """ id=""cu" & Id & """ value=""" & Id & """" &
            Attributes(CheckSurveyAnswer(), disabled, If(highlightAsMandatory, "mandatorySurveyRadioButton", "")) & " /><label for=""cu" & Id & """>" & EditorReplaceUmlaut(Caption) & "</label></li>"
    End Function

    Public Function SurveyTextBoxExtended(ByVal isMultiLine As Boolean, ByVal disabled As Boolean, ByVal highlightAsMandatory As Boolean) As String
        ' A text box is never marked checked; only disabled state and the mandatory class apply.
        Dim attr As String = Attributes(False, disabled, If(highlightAsMandatory, "mandatorySurveyTextBox", ""))
        ' The label is written only when isMultiLine is True. Whether a textarea or an input is
        ' rendered depends on the Rows property, not on isMultiLine.
        Dim label As String = If(isMultiLine, "<label for=""cu" & Id & """>" & EditorReplaceUmlaut(Caption) & "</label>", "")
        ' A Rows value of "" or "1" gives a single-line input; for example "5" gives a textarea
        ' with rows="5". Both post under "Id" plus the answer Id.
        If Properties("Rows").Value <> "" AndAlso Properties("Rows").Value <> "1" Then
            Return label & "<textarea name=""Id" & Id & """ id=""cu" & Id & """ rows=""" & Properties("Rows").Value & """" & attr & "></textarea>"
        End If
        Return label & "<input type=""text"" name=""Id" & Id & """ id=""cu" & Id & """" & attr & " />"
    End Function

    Public Shadows Function CheckBox() As String
        ' Form check boxes post under the question's ObjName joined to the answer's ObjName, so
        ' each box has its own key. The value is the attribute-encoded Value.
        Return "<input type=""checkbox"" name=""" & Question.ObjName & ObjName & """ id=""cu" & Id & """ value=""" & HttpUtility.HtmlAttributeEncode(Value) & """ />"
    End Function

    ''' <summary>A check box whose value is the category topic the answer stands for.</summary>
    Public Function CheckBoxCatTopicID() As String
        ' The CatTopicID property is written into the value as stored.
        Return "<input type=""checkbox"" name=""" & Question.ObjName & ObjName & """ id=""cu" & Id & """ value=""" & Properties("CatTopicID").Value & """ />"
    End Function

    Public Function RadioButton() As String
        ' Radio buttons share the question's ObjName, so all answers of one question form a single
        ' group.
        Return "<input type=""radio"" name=""" & Question.ObjName & """ id=""cu" & Id & """ value=""" & HttpUtility.HtmlAttributeEncode(Value) & """ />"
    End Function

    Public Function InputBox() As String
        Return "<input type=""text"" name=""" & Question.ObjName & """ id=""" & Question.ObjName & """ value=""" & HttpUtility.HtmlAttributeEncode(Value) & """ />"
    End Function

    Public Function InputBoxDate() As String
        Return "<input type=""date"" name=""" & Question.ObjName & """ id=""" & Question.ObjName & """ value=""" & HttpUtility.HtmlAttributeEncode(Value) & """ />"
    End Function

    Public Function InputBoxCaptcha() As String
        ' The captcha box carries no value and sets autocomplete off, so the browser neither
        ' pre-fills nor remembers what was typed.
        Return "<input type=""text"" name=""" & Question.ObjName & """ id=""" & Question.ObjName & """ autocomplete=""off"" />"
    End Function

End Class
