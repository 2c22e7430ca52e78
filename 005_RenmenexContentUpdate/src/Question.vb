' Models one survey or form question: it renders its answers as HTML inputs and reads its scoring
' state from the CP_SCORE table. The constructor takes the survey, campaign and contact ids from
' the current HTTP request, and the owning Questions collection may later overwrite SurveyId.
' Score, Answered, DeleteQuestionScore and CheckSurveyQuestion filter rows by the respondent's
' Ticket, which is resolved on first read and then cached. FormField and SurveyField pick a Form*
' or Survey* builder from the QuestionType property, and each builder concatenates markup produced
' by the individual answers in the Answers collection.
Imports Renmenex.Utility
Imports System.Text
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data

Public Class Question
    Inherits Field

    Private mvarvalue As String
    Private mCampaignId As Integer
    Private mSurveyId As Integer
    Private mMaxBarLength As Integer
    Private mContactId As Integer
    Private loObj As Obj
    ''' <summary>
    ''' Rebuilt on every read of SelectedAnswers; the field only holds the latest result.
    ''' </summary>
    Private mSelectedAnswers As Answers
    ''' <summary>
    ''' Rebuilt on every read of CorrectAnswers, the same way as mSelectedAnswers.
    ''' </summary>
    Private mCorrectAnswers As Answers
    Private mCSS As String
    Private mCSSTD As String
    Private mLegend As String
    ''' <summary>
    ''' Cache behind Ticket; while it is empty, the next read calls GetTicket again.
    ''' </summary>
    Private mTicket As String
    Private Prop As New CUProperty

    Public Sub New()

        ' Needs a live request: outside one, Context is Nothing and the next line throws before
        ' any Try block is reached.
        Dim Context As HttpContext = HttpContext.Current
        Dim Request As HttpRequest = Context.Request

        Try
            ' A missing key gives Nothing, which converts to 0 without error; a non-numeric value
            ' throws on the implicit Integer conversion and the Catch sets 0.
            mSurveyId = Request.Item("surveyid") 'die Umfrage ID wird Publishing übergeben
        Catch
            mSurveyId = 0
        End Try

        Try
            mCampaignId = Request.Item("CampaignId") 'die CampaignId wird vom Publishing übergeben
        Catch
            mCampaignId = 0
        End Try

        Try
            mContactId = Request.Item("ContactId")
        Catch
            mContactId = 0
        End Try

    End Sub


    Public Property MaxBarLength() As Integer
        Get
            Return mMaxBarLength
        End Get
        Set(ByVal Value As Integer)
            mMaxBarLength = Value
        End Set

    End Property

    Public ReadOnly Property Votes() As Integer
        Get


            Dim myQuestionString As String
            Dim myDR As SqlClient.SqlDataReader
            Dim Hit As Integer

            ' Counts every score row for this survey and question, so one respondent who picked
            ' two answers counts twice. With tickets A (two rows) and B (one row), Votes is 3
            ' while VotesPeople is 2.
            myQuestionString = "Select COUNT(*) as anz From CP_SCORE WHERE  survey_id=" & mSurveyId.ToString & " AND Question_Id=" & [Id]
            myDR = SqlHelper.ExecuteReader(ConnString, CommandType.Text, myQuestionString)

            Hit = 0

            ' COUNT returns exactly one row, so Hit stays 0 only if the reader yields nothing.
            If myDR.Read Then
                Hit = myDR.Item("anz")
            End If

            myDR.Close()
            Return Hit
        End Get

    End Property

    Public ReadOnly Property VotesPeople() As Integer
        Get


            Dim myQuestionString As String
            Dim myDR As SqlClient.SqlDataReader
            Dim Hit As Integer

            ' Counts distinct tickets, i.e. respondents rather than answer rows.
            myQuestionString = "Select COUNT(DISTINCT ticket) as anz From CP_SCORE WHERE  survey_id=" & mSurveyId & " AND Question_Id=" & [Id]
            myDR = SqlHelper.ExecuteReader(ConnString, CommandType.Text, myQuestionString)

            Hit = 0

            If myDR.Read Then
                Hit = myDR.Item("anz")
            End If

            myDR.Close()
            Return Hit
        End Get

    End Property

    Public ReadOnly Property CorrectAnswers() As Answers
        Get
            ' An answer is correct when its Points is above zero; the list keeps the order of
            ' Answers, and IsCorrect relies on that order when it compares by position.
            mCorrectAnswers = New Answers
            For Each Answer As Answer In Answers
                If Answer.Points > 0 Then
                    mCorrectAnswers.AddObj(Answer)
                End If
            Next
            Return mCorrectAnswers
        End Get
    End Property

    Public ReadOnly Property SelectedAnswers() As Answers
        Get
            mSelectedAnswers = New Answers

            ' Without a ticket no selection is reported, so the result is an empty collection.
            If Ticket <> "" Then
                For Each Answer As Answer In Answers
                    If Answer.Selected Then
                        mSelectedAnswers.AddObj(Answer)
                    End If
                Next
            End If
            Return mSelectedAnswers
        End Get
    End Property

    Public ReadOnly Property Symbol() As String
        Get
            ' Both branches build the same img tag and differ only in the file name, Correct.gif
            ' or Wrong.gif, under SymbolPath.
            If IsCorrect() = True Then
                Return "<img border=" & """0""" & " valign=" & """bottom""" & " src=" & """" & SymbolPath & "Correct.gif""" & " alt=" & """""" & " />"
            Else
                Return "<img border=" & """0""" & " valign=" & """bottom""" & " src=" & """" & SymbolPath & "Wrong.gif""" & " alt=" & """""" & " />"
            End If
        End Get
    End Property

    Public ReadOnly Property SymbolPath() As String
        Get
            Dim SPath As String = Me.Properties("SymbolPath").Value
            ' An empty SymbolPath property falls back to the built-in symbols folder.
            If SPath = "" Then SPath = "/ContentUpdate/Tool/Survey/symbols/"
            Return SPath
        End Get
    End Property

    Public ReadOnly Property Score() As Integer
        Get
            Dim s As Integer = 0

            If Ticket <> "" Then

                Dim query As String
                Dim dr As SqlClient.SqlDataReader


                ' Filters by ticket and question only, not by survey. SUM over no rows returns
                ' NULL, which the DBNull check below turns into 0; several rows for the same
                ' ticket add up, e.g. 2 and 3 points give 5.
                query = "Select sum(points) as score FROM CP_Score where Ticket=@ticket And question_id=" & [Id]
                dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, query, New SqlClient.SqlParameter("@ticket", If(Ticket, "")))

                If dr.Read Then
                    If Not dr.Item("score") Is DBNull.Value Then
                        s = dr.Item("score")
                    End If
                End If

                dr.Close()
            End If
            Return s
        End Get
    End Property

    Public ReadOnly Property Answered() As Boolean
        Get
            Dim query As String
            Dim dr As SqlClient.SqlDataReader
            Dim Ret As Boolean = False

            If Ticket <> "" Then
                ' True once at least one CP_SCORE row exists for this ticket and question; an
                ' empty ticket skips the query and returns False.
                query = "Select Count(*) as anz FROM CP_SCORE WHERE Question_id = " & [Id] & " AND ticket = @ticket"
                dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, query, New SqlClient.SqlParameter("@ticket", If(Ticket, "")))
                If dr.Read Then
                    If CInt(dr.Item("anz")) > 0 Then
                        Ret = True
                    End If
                End If
                dr.Close()
            End If

            Return Ret
        End Get

    End Property

    Public Function IsCorrect() As Boolean
        Dim correct As Boolean = False

        ' The counts must match first, then the Ids are compared position by position from 1.
        ' Correct {3,5} against selected {3,5} gives True, and selected {3} fails on the count.
        ' With no correct answers and nothing selected, both counts are 0, so the result is True.
        If SelectedAnswers.Count = CorrectAnswers.Count Then
            correct = True
            For i As Integer = 1 To CorrectAnswers.Count
                If CorrectAnswers(i).Id <> SelectedAnswers(i).Id Then
                    correct = False
                End If
            Next
        End If

        Return correct

    End Function

    Public Property Ticket() As String
        Get
            ' If GetTicket yields an empty value, mTicket stays empty and the lookup is repeated
            ' on every read.
            If mTicket = "" Then ' nur am Anfang einmal ausfüllen
                mTicket = GetTicket()
            End If
            Return mTicket
        End Get
        Set(ByVal Value As String)
            mTicket = Value
        End Set

    End Property

    Public Function MaxPoints() As Integer
        Dim lMaxPoints As Integer = 0
        Dim Mehrfachantwort As Boolean = False

        ' When MultipleAnswer is "1" the points of all answers are summed; otherwise the best
        ' single answer counts. For points 2, 3 and 0 the result is 5 or 3. In single mode,
        ' negative points never beat the starting 0.
        If Me.Properties("MultipleAnswer").Value = "1" Then
            Mehrfachantwort = True
        End If

        For Each Answer As Answer In Answers
            If Mehrfachantwort Then
                lMaxPoints += Answer.Points
            Else
                If Answer.Points > lMaxPoints Then
                    lMaxPoints = Answer.Points
                End If
            End If
        Next

        Return lMaxPoints
    End Function

    ''' <summary>
    ''' Gives this question's 1-based position among the survey's child questions, in whatever row
    ''' order the query returns, since it has no ORDER BY. For rows 10, 12, 15 and Id 12 the result
    ''' is 2; if the Id is absent it is the row count plus 1. The Integer converts implicitly to the
    ''' String return type.
    ''' </summary>
    Public Function QuestionNR() As String
        Dim dr As SqlClient.SqlDataReader
        dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, "SELECT OBJ_RELATIONS.child_obj_id " & _
                "FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ_RELATIONS.child_obj_id = OBJ.obj_id " & _
                "Where (OBJ_RELATIONS.Type = 1) And (Obj.obj_class_id = 44) And OBJ_RELATIONS.parent_obj_id = " & SurveyId)
        Dim lNr As Integer = 1
        Do While dr.Read
            If Me.Id = dr.Item("child_obj_id") Then
                Exit Do
            End If
            lNr += 1
        Loop
        dr.Close()
        Return lNr

    End Function

    Public Property SurveyId() As Integer
        Get
            Return mSurveyId
        End Get
        Set(ByVal Value As Integer)
            mSurveyId = Value
        End Set

    End Property

    Public ReadOnly Property FormField() As String
        Get
            ' Types "2" and "6" both render as a drop-down; "5" and any unlisted value fall to the
            ' Else branch, where MultipleAnswer chooses check boxes or radio buttons.
            Select Case Me.Properties("QuestionType").Value
                Case "1"
                    Return FormTextBox()
                Case "2" 'drop down list
                    Return FormDropDown()
                Case "3" 'hidden field
                    Return FormHiddenField()
                Case "4" 'text field für datum
                    Return FormTextBoxDate()
                Case "6" 'drop down list für LIVC
                    Return FormDropDown()
                Case "7" 'captcha
                    Return FormTextBoxCaptcha()

                Case Else
                    If Me.Properties("MultipleAnswer").Value = "1" Then
                        Return FormCheckBox()
                    Else
                        Return FormRadioButton()
                    End If
            End Select
        End Get
    End Property


    Public Function SurveyField(ByVal disableInput As Boolean, ByVal highlightAsMandatory As Boolean) As String
        ' Survey-mode dispatch. Unlike FormField, type "4" here becomes an upload field, and types
        ' "6" and "7" fall through to the check box or radio button branch.
        Select Case Me.Properties("QuestionType").Value
            Case "1"
                Return SurveyTextBox(disableInput, highlightAsMandatory)
            Case "2"
                Return SurveyDropDown(disableInput, highlightAsMandatory)
            Case "3" 'hidden field
                Return SurveyHiddenField()
            Case "4" 'upload field
                Return SurveyUploadField(disableInput, highlightAsMandatory)
            Case Else
                If Me.Properties("MultipleAnswer").Value = "1" Then
                    Return SurveyCheckBox(disableInput, highlightAsMandatory)
                Else
                    Return SurveyRadioButton(disableInput, highlightAsMandatory)
                End If
        End Select

    End Function

    Public Function SurveyTextBox(ByVal disableInput As Boolean, ByVal highlightAsMandatory As Boolean) As String
        Dim ReturnValue As String = ""

        ' With no Answers collection, an empty string is returned.
        If Answers Is Nothing Then Return ReturnValue

        'Bool Multiline für den Fall wenn in der Umfrage
        'nur ein Freitextfeld vorkommt
        Dim IsMultiLine As Boolean = (Me.Answers.Count > 1)

        ' One answer renders as a single-line box, no answers give an empty string, and two or
        ' more answers each render multiline inside a ul list.
        If (Not IsMultiLine) Then
            If Me.Answers.Count = 1 Then
                Return Me.Answers.Item(1).SurveyTextBoxExtended(IsMultiLine, disableInput, highlightAsMandatory)
            Else
                Return ""
            End If

        Else
            Dim LI As String = "<ul>"
            For counter As Integer = 1 To Me.Answers.Count

                LI += "<li>" & Me.Answers.Item(counter).SurveyTextBoxExtended(IsMultiLine, disableInput, highlightAsMandatory) & "</li>"

            Next
            LI += "</ul>"

            Return LI

        End If


    End Function

    Public Function SurveyHiddenField() As String
        ' The value is the question's own Id, not an answer value.
        Return "<input name=" & """" & ObjName & """" & " type=" & """hidden""" & " id=" & """" & ObjName & """" & " value=" & """" & Id & """" & " /> "
    End Function

    Public Function SurveyUploadField(ByVal disableInput As Boolean, ByVal highlightAsMandatory As Boolean) As String

        ' The upload field is a hidden input that carries the question Id; the disabled flag and
        ' the mandatory class go in before the tag is closed.
        Dim strInput As String = "<input name=" & """" & ObjName & """" & " type=" & """hidden""" & " id=" & """" & ObjName & """" & " value=" & """" & Id & """"
        If disableInput Then strInput &= " disabled=""disabled"" "
        If highlightAsMandatory Then strInput &= " class=""mandatorySurveyUploadfield"" "
        strInput &= " /> "

        Return strInput

    End Function

    Public Function SurveyRadioButton(ByVal inputDisabled As Boolean, ByVal highlightAsMandatory As Boolean) As String
        ' Each answer renders its own list item, and this method only wraps them in the ol
        ' element.
        Dim LI As String = "<ol class=" & """" & "RadioButton" & """" & ">"
        For counter As Integer = 1 To Me.Answers.Count
            LI += Me.Answers.Item(counter).SurveyRadioButtonExtended(inputDisabled, highlightAsMandatory)


        Next
        LI += "</ol>"

        Return LI
    End Function

    Public Function SurveyCheckBox(ByVal inputDisabled As Boolean, ByVal highlightAsMandatory As Boolean) As String
        Dim LI As String = "<ol class=" & """" & "CheckBox" & """" & ">"
        For counter As Integer = 1 To Me.Answers.Count
            LI += Me.Answers.Item(counter).SurveyCheckBoxExtended(inputDisabled, highlightAsMandatory)
        Next
        LI += "</ol>"

        Return LI
    End Function

    Public Function SurveyDropDown(ByVal disableInput As Boolean, ByVal highlightAsMandatory As Boolean) As String
        Dim select_str As String
        Dim s As String = ""

        ' For Id 42 this gives name "Answer-42" and id "cu42".
        select_str = "<select name=""Answer-" & [Id] & """ id=" & """cu" & [Id] & """"

        If disableInput Then select_str &= " disabled=""disabled"" "
        If highlightAsMandatory Then select_str &= " class=""mandatorySurveyDropDown"" "

        select_str &= ">"

        For counter As Integer = 1 To Me.Answers.Count
            s = ""
            ' An option is preselected when its answer's CheckSurveyAnswer returns True.
            If Me.Answers.Item(counter).CheckSurveyAnswer = True Then
                s = "selected=""selected"""
            End If
            select_str = select_str & "<option value=" & """" & Me.Answers.Item(counter).Id & """" & " " & s & ">" & Me.Answers.Item(counter).Value & "</option>"
        Next

        select_str = select_str & "</select>"

        Return select_str

    End Function

    Public Function FormTextBox() As String
        ' Expects at least one answer; Item is 1-based, so this is the first one.
        Return Me.Answers.Item(1).InputBox
    End Function

    Public Function FormTextBoxDate() As String
        ' Like FormTextBox, this uses only the first answer.
        Return Me.Answers.Item(1).InputBoxDate
    End Function

    Public Function FormTextBoxCaptcha() As String
        Dim res As String = vbCrLf

        ' The captcha page sits in the same folder as the Action URL of the grandparent object,
        ' e.g. "/forms/send.aspx" becomes "/forms/captcha.aspx". A URL without "/" makes
        ' LastIndexOf return -1, so only "captcha.aspx" remains.
        Dim url As String = Parent.Parent.Properties("Action").Value
        'Remove everything after LastIndexOf("/") after that add "captcha.aspx"
        url = url.Substring(0, url.LastIndexOf("/") + 1) & "captcha.aspx"
        Dim urlVal As String = String.Format("{0}?mode=readonly", url)
        ' The current time, with colons, dots and spaces removed, is appended as a query string so
        ' that each render asks for a different image URL.
        url = url & "?" & DateTime.Now.ToString().Replace(":", "").Replace(".", "").Replace(" ", "")


        ' The img has no src: the script sets src after adding the unique key, so the image loads
        ' with the same key that the form posts.
        res &= "<div class=""divCaptcha""><img urlVal=""" & urlVal & """ data-src=""" & url & """ class=""imgCaptcha"" alt=""*"" /><br />" & vbCrLf
        res &= Me.Answers.Item(1).InputBoxCaptcha & vbCrLf
        ' The error URL posted with the form comes from the first answer's Rows property.
        res &= "<input type=""hidden"" name=""CaptchaErrorUrl"" value=""" & Me.Answers.Item(1).Properties("Rows").Value & """ />"
        ' Stays empty until the generated script fills in the key.
        res &= "<input type=""hidden"" id=""CaptchaUniqueKey"" name=""CaptchaUniqueKey"" />"
        res &= MakeScriptToGenerateImage()
        res &= "</div>"

        Return res
    End Function

    Private Function MakeScriptToGenerateImage() As String
        ' Builds an inline script that needs jQuery on the page. On document ready it builds a key
        ' from the date parts, puts it in CaptchaUniqueKey, adds "&uk=key" to both urlVal and
        ' data-src unless they already contain "&uk", and then copies data-src into src.
        Dim sb As New StringBuilder()
        sb.AppendLine("")
        sb.AppendLine("<script language=""javascript"" type=""text/javascript"">")
        sb.AppendLine("$(document).ready(function() {")
        sb.AppendLine("function generateCaptchaUniqueKey() {")
        sb.AppendLine("var $imgCaptcha = $("".imgCaptcha"");")
        sb.AppendLine("if ($imgCaptcha.length > 0) {")
        sb.AppendLine("var curDate = new Date();")
        ' The parts are joined without padding, and getMonth is zero-based, so the key is a digit
        ' string whose length can vary.
        sb.AppendLine("var uk = """" + curDate.getFullYear() + curDate.getMonth() + curDate.getDate() + curDate.getHours() + curDate.getMinutes() + curDate.getSeconds() + curDate.getMilliseconds();")
        sb.AppendLine("")
        sb.AppendLine("var $CaptchaUniqueKey = $(""#CaptchaUniqueKey"");")
        sb.AppendLine("if ($CaptchaUniqueKey.length > 0)")
        sb.AppendLine("$CaptchaUniqueKey.val(uk);")
        sb.AppendLine("")
        sb.AppendLine("var urlVal = $.trim($imgCaptcha.attr(""urlVal""));")
        sb.AppendLine("if (urlVal != null && urlVal.indexOf(""&uk"") < 0) {")
        sb.AppendLine("urlVal = urlVal + ((urlVal.indexOf(""?"") < 0) ? ""?"" : """") + ""&uk="" + uk;")
        sb.AppendLine("$imgCaptcha.attr(""urlVal"", urlVal);")
        sb.AppendLine("}")
        sb.AppendLine("")
        sb.AppendLine("var src = $.trim($imgCaptcha.data(""src""));")
        sb.AppendLine("if (src != null && src.indexOf(""&uk"") < 0) {")
        sb.AppendLine("src = src + ((src.indexOf(""?"") < 0) ? ""?"" : """") + ""&uk="" + uk;")
        sb.AppendLine("$imgCaptcha.attr(""data-src"", src);")
        sb.AppendLine("}")
        sb.AppendLine("")
        sb.AppendLine("$imgCaptcha.attr(""src"", src);")
        sb.AppendLine("}")
        sb.AppendLine("}")
        sb.AppendLine("generateCaptchaUniqueKey();")
        sb.AppendLine("});")
        sb.AppendLine("</script>")

        Return sb.ToString()
    End Function

    Public Function FormHiddenField() As String
        Dim LiValue As String = ""
        If Me.Answers.Count > 0 Then
            ' HiddenValue "1" posts the first answer's Id, otherwise its Value; with no answers
            ' the value is empty.
            If Me.Properties("HiddenValue").Value = "1" Then
                LiValue = Me.Answers.Item(1).Id.ToString
            Else
                LiValue = Me.Answers.Item(1).Value
            End If
        End If

        Return "<input name=" & """" & ObjName & """" & " type=" & """hidden""" & " id=" & """" & ObjName & """" & " value=" & """" & LiValue & """" & " /> "
    End Function

    Public Function FormCheckBox() As String
        Dim LI As String = ""
        ' QuestionDesign "1" lays the check boxes out horizontally, any other value vertically.
        ' Only the vertical layout honours Categories "1", which renders CheckBoxCatTopicID
        ' instead of CheckBox. Each label targets "cu" plus the answer Id.
        If Me.Properties("QuestionDesign").Value = "1" Then
            LI = "<ol class=" & """" & "CheckBox horizontal" & """" & ">"
            For counter As Integer = 1 To Me.Answers.Count
                LI += "<li class=" & """" & "CheckBox" & """" & ">" & Me.Answers.Item(counter).CheckBox & "<label for=" & """cu" & Me.Answers.Item(counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(counter).Caption) & "</label></li>"
            Next
            LI += "</ol>"

        Else
            LI = "<ol class=" & """" & "CheckBox vertical" & """" & ">"
            If Me.Properties("Categories").Value = "1" Then
                For counter As Integer = 1 To Me.Answers.Count
                    LI += "<li>" & Me.Answers.Item(counter).CheckBoxCatTopicID & "<label for=" & """cu" & Me.Answers.Item(counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(counter).Caption) & "</label></li>"
                Next
            Else
                For counter As Integer = 1 To Me.Answers.Count
                    LI += "<li>" & Me.Answers.Item(counter).CheckBox & "<label for=" & """cu" & Me.Answers.Item(counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(counter).Caption) & "</label></li>"
                Next

            End If
            LI += "</ol>"
        End If


        Return LI
    End Function


    Public Function FormRadioButton() As String
        Dim LI As String = ""
        ' Same layout switch as FormCheckBox, without the Categories variant.
        If Me.Properties("QuestionDesign").Value = "1" Then
            LI = "<ol class=" & """" & "RadioButton horizontal" & """" & ">"
            For counter As Integer = 1 To Me.Answers.Count
                LI += "<li class=" & """" & "RadioButton" & """" & ">" & Me.Answers.Item(counter).RadioButton & "<label for=" & """cu" & Me.Answers.Item(counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(counter).Caption) & "</label></li>"
            Next
            LI += "</ol>"

        Else
            LI = "<ol class=" & """" & "RadioButton vertical" & """" & ">"
            For counter As Integer = 1 To Me.Answers.Count
                LI += "<li>" & Me.Answers.Item(counter).RadioButton & "<label for=" & """cu" & Me.Answers.Item(counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(counter).Caption) & "</label></li>"
            Next
            LI += "</ol>"
        End If

        Return LI
    End Function

    'die Lösung ist zu komplex, deswegen einfach mal erzwungener dropdown
    Public Function FormDropDown() As String
        ' The name is ObjName, unlike SurveyDropDown, which uses "Answer-" plus Id.
        Dim select_str As String = "<select name=" & """" & ObjName & """" & " id=" & """cu" & Id & """" & ">"


        ' HiddenValue "1" uses each answer's Id as the option value, otherwise its Value. In both
        ' branches an option is preselected when the answer's "checked" property is "1", and the
        ' caption passes through EditorReplaceUmlaut.
        If Me.Properties("HiddenValue").Value = "1" Then
            For Counter As Integer = 1 To Me.Answers.Count
                If Me.Answers.Item(Counter).Properties("checked").Value = "1" Then
                    select_str &= "<option selected=" & """selected""" & " value=" & """" & Me.Answers.Item(Counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(Counter).Caption) & "</option>"
                Else
                    select_str &= "<option value=" & """" & Me.Answers.Item(Counter).Id & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(Counter).Caption) & "</option>"
                End If
            Next
        Else
            For Counter As Integer = 1 To Me.Answers.Count
                If Me.Answers.Item(Counter).Properties("checked").Value = "1" Then
                    select_str &= "<option selected=" & """selected""" & " value=" & """" & Me.Answers.Item(Counter).Value & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(Counter).Caption) & "</option>"
                Else
                    select_str &= "<option value=" & """" & Me.Answers.Item(Counter).Value & """" & ">" & EditorReplaceUmlaut(Me.Answers.Item(Counter).Caption) & "</option>"
                End If
            Next
        End If

        select_str &= "</select>"

        Return select_str
    End Function

    Public Property CssTD() As String
        Get
            Return mCSSTD
        End Get
        Set(ByVal Value As String)
            mCSSTD = Value
        End Set
    End Property

    Public Property Legend() As String
        Get
            Return mLegend
        End Get
        Set(ByVal Value As String)
            mLegend = Value
        End Set
    End Property

    Public Function mandatoryField() As String
        ' The Validate value is split on semicolons. Any token "1", "RequiredTextbox", "EmptyText"
        ' or "Boxes" marks the field with an asterisk, unless "None" occurs anywhere in the whole
        ' value. "Email;1" gives the asterisk and "Boxes;None" gives an empty string.
        Dim lsTrenner As String = ";"
        Dim cTrenner As Char() = lsTrenner.ToCharArray()
        Dim strResult As String = ""

        'Abfrage auf Properties Validate="1"
        '1 = Eingabe erforderlich 
        'bei mehreren Eingabefeldern (Properties="Boxes") min. Eingabe von 1 feld nötig bzw. kein input feld ist leer.

        For Each str As String In Me.Properties.Item("Validate").Value.Split(cTrenner)
            If (str = "1" Or str = "RequiredTextbox" Or str = "EmptyText" Or str = "Boxes") And Me.Properties.Item("Validate").Value.IndexOf("None") < 0 Then
                strResult = "<em>*</em>"
                Exit For
            End If
        Next

        Return strResult
    End Function

    Public ReadOnly Property SurveyQuestionScore(ByVal visibleQuestion As Boolean, ByVal PercentBarWidth As Integer) As String
        Get
            ' Renders the results view: the question Value in h3, then one list item per answer
            ' with a bar built by the answer's Item(PercentBarWidth), its percentage and its raw
            ' vote count.
            Dim LI As String
            Dim showQuestion As Boolean = True
            'Question Caption in H3 setzen
            LI = "<h3>" & Me.Value & "</h3>"
            'Set Ol Tag
            LI = LI & "<ol class=" & """score""" & ">"

            'Set answers
            For i As Integer = 1 To Me.Answers.Count
                'Falls es sich um eine Edit Box handelt
                'Frage als Label anzeigen

                If Me.Properties("QuestionType").Value = "5" And showQuestion Then
                    ' Printed at most once, before the first answer: after the first pass, type
                    ' "5" clears showQuestion.
                    LI = LI & "<li><label>" & EditorReplaceUmlaut(Me.Properties("DetailQuestion").Value) & "</label></li>"
                End If
                'Set List Tag
                LI = LI & "<li><label>" & EditorReplaceUmlaut(Me.Answers.Item(i).Value) & "</label>"
                'Set answer Percent value as bar
                LI = LI & Me.Answers.Item(i).Item(PercentBarWidth)

                'Set Answer details
                LI = LI & "<p>" & CInt(Me.Answers(i).VotesPercent()) & "% (" & Me.Answers.Item(i).Votes & ")</p>"
                'Close List
                LI = LI & "</li>"
                'Falls es sich um eine edit box handelt 
                'Antwortfeld nicht anzeigen
                If Me.Properties("QuestionType").Value = "5" Or Me.Properties("QuestionType").Value = "0" Or Me.Properties("QuestionType").Value = "2" Then
                    ' Types "5", "0" and "2" clear the flag, but only type "5" ever reads it.
                    showQuestion = False

                End If
            Next
            'Close Ol Tag 
            LI = LI & "</ol>"

            Return LI
        End Get

    End Property

    Public Sub DeleteQuestionScore()
        Dim deleteQuestionScoreSQL As String
        ' Removes this respondent's rows for this question within the current survey only.
        deleteQuestionScoreSQL = "DELETE FROM CP_SCORE WHERE (survey_id = " & SurveyId & ") AND (question_id = " & Id & ") AND (ticket = @ticket)"
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, deleteQuestionScoreSQL, New SqlClient.SqlParameter("@ticket", If(Ticket, "")))
    End Sub

    Public Function CheckSurveyQuestion() As Boolean

        Dim CheckSurveyQuestionSQL As String
        Dim checkSurveyQuestionDR As SqlClient.SqlDataReader
        Dim CheckSurveyQuestionReturnValue As Boolean = False
        ' True when any row exists for this ticket and question, in any survey. Unlike Answered,
        ' there is no empty-ticket guard, so an empty ticket is sent as the parameter value.
        CheckSurveyQuestionSQL = "Select score_id FROM CP_SCORE WHERE(ticket = @ticket) AND (question_id = " & [Id] & ")"
        checkSurveyQuestionDR = SqlHelper.ExecuteReader(ConnString, CommandType.Text, CheckSurveyQuestionSQL, New SqlClient.SqlParameter("@ticket", If(Ticket, "")))
        If checkSurveyQuestionDR.Read Then
            CheckSurveyQuestionReturnValue = True
        End If
        checkSurveyQuestionDR.Close()
        Return CheckSurveyQuestionReturnValue
    End Function

End Class
