' Renders a survey as a poll: while the contact may vote and has not yet submitted, it shows a
' posting form. Otherwise it stores a pending submission and shows the score through CUScore. All
' of this happens in Render, which loads the survey from SurveyID on each call. SurveyID,
' ContactID, ButtonLabel and the score settings must therefore be set before rendering.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web

Public Class CUPoll
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' Assigned in Render from SurveyID, replacing any survey given through the Poll property.
    ''' </summary>
    Private mPoll As Survey
    Private mSurveyID As Integer
    Private mButtonLabel As String
    Private mContactID As Integer
    Private mScoreBarWidth As String
    Private mScoreShow As String
    Private mContext As HttpContext
    ''' <summary>
    ''' Current request, captured in Render and passed to CheckPollValidation.
    ''' </summary>
    Private request As HttpRequest

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Survey which is rendered as poll
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Poll() As Survey
        Get
            Return mPoll
        End Get
        Set(ByVal Value As Survey)
            mPoll = Value
        End Set
    End Property

    ''' <summary>
    ''' Specifies which Survey will be rendered 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SurveyID() As Integer
        Get
            Return mSurveyID
        End Get
        Set(ByVal Value As Integer)
            mSurveyID = Value
        End Set
    End Property

    Public Property ContactID() As Integer
        Get
            Return mContactID
        End Get
        Set(ByVal Value As Integer)
            mContactID = Value
        End Set
    End Property


    Public Property ButtonLabel() As String
        Get
            Return mButtonLabel
        End Get
        Set(ByVal Value As String)
            mButtonLabel = Value
        End Set
    End Property


    Public Property ScoreBarWidth() As String
        Get
            Return mScoreBarWidth
        End Get
        Set(ByVal Value As String)
            mScoreBarWidth = Value
        End Set
    End Property


    Public Property ScoreShow() As String
        Get
            Return mScoreShow
        End Get
        Set(ByVal Value As String)
            mScoreShow = Value
        End Set
    End Property

    ''' <summary>
    ''' renders the Surveys' question label for web site
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim containerID As String = 0

        ' An Integer used as a condition: any nonzero SurveyID renders, and zero renders nothing
        ' at all.
        If SurveyID Then
            mContext = HttpContext.Current
            request = mContext.Request
            mPoll = New Survey
            mPoll.Load(mSurveyID)

            mPoll.LanguageCode = UtilCommon.GetDefaultLanguage
            mPoll.ContactId = mContactID
            ' Together with the posted-form check this picks the branch. If the contact may vote
            ' and nothing is posted, the form is shown. If the contact may vote and a form is
            ' posted, the answers are saved and the score is shown. If the contact may not vote,
            ' only the score is shown.
            Dim CanVote As Boolean = mPoll.CheckPollContactID(mContactID)
            If Not (CheckPollValidation(Poll.Questions, request)) And CanVote Then



                ' Generate the HTML form by presenting all questions of the poll
                Dim allQuestions As String = ""
                ' Each question adds a legend with its value followed by its own field markup, all
                ' collected as one string before the form opens.
                For Each objQuestion As ContentUpdate.Question In Poll.Questions
                    containerID = objQuestion.ParentObjects(1).Id
                    allQuestions = allQuestions & "<legend>" & objQuestion.Value & "</legend>"
                    allQuestions = allQuestions & objQuestion.SurveyField(False, False)
                Next

                ' Insert section for the form and action after it completed
                writer.WriteBeginTag("form") : writer.Write(" id=""poll" & mSurveyID.ToString & """ method=""post""") : writer.Write(" action=""" & HttpUtility.HtmlAttributeEncode(request.Url.ToString) & """") : writer.Write( ">")

                ' The ID of the Poll
                writer.Write(GenerateHiddenInput("SurveyID", mSurveyID.ToString))
                ' The ID of the Contact
                writer.Write(GenerateHiddenInput("ContactID", mContactID.ToString))
                ' The Ticket, that is the guarantee that the user allows access to him to vote
                writer.Write(GenerateHiddenInput("Ticket", mPoll.Ticket))
                ' The Container ID is needed to distingush between poll on the same side and in the same session
                writer.Write(GenerateHiddenInput("ContainerID", Poll.ParentObjects(1).Id.ToString))

                ' Insert the questions set
                writer.WriteBeginTag("fieldset") : writer.Write(" class=""question""") : writer.Write( ">")
                ' The form posts back to the current request URL, with the hidden SurveyID,
                ' ContactID, Ticket and ContainerID fields returned alongside the answers;
                ' ContainerID is the survey's item-1 parent object.
                writer.Write(allQuestions)

                ' Insert the save button
                writer.WriteFullBeginTag("p")

                ' The button ID includes the survey id, e.g. SaveButton42, so several polls on one
                ' page get distinct IDs.
                writer.WriteBeginTag("input") : writer.Write(" type=""submit"" class=""button"" id=""SaveButton" & mSurveyID.ToString & """") : writer.Write(" value=""" & mButtonLabel & """") : writer.Write( " />")

                writer.WriteEndTag("p")

                writer.WriteEndTag("fieldset")

                writer.WriteEndTag("form")

            Else

                ' Reached with a posted form only when voting is allowed; the contact and ticket
                ' are stored before the answers. A contact who may not vote skips saving and sees
                ' the score alone.
                If CanVote Then
                    Dim surveycu As New CUSurvey
                    surveycu.Survey = mPoll
                    surveycu.SaveSurveyContact(mContactID.ToString, mPoll.Ticket, mSurveyID)
                    mPoll.SaveAnswers(False)
                End If


                ' With SurveyID set and RequestQuery left False, CUScore loads this survey by id
                ' rather than from a parent control, and writes into this same writer.
                Dim score As New CUScore
                score.SurveyID = mSurveyID
                score.ShowScore = mScoreShow
                score.BarWidth = mScoreBarWidth
                score.RenderScore(writer)

            End If


        End If

    End Sub

    ''' <summary>
    ''' Builds one self-closed hidden input by string concatenation, e.g. name SurveyID and value 42
    ''' give an input with those name and value attributes.
    ''' </summary>
    Private Function GenerateHiddenInput(ByVal name As String, ByVal value As String) As String
        Return "<input type=""hidden"" name=""" & name & """ value=""" & value & """/>"
    End Function

    ''' <summary>
    ''' Reports a submission if the form holds an Answers field, or an Answer- field for any
    ''' question id, e.g. Answer-7 for question 7; with no questions the loop never runs and the
    ''' result is False.
    ''' </summary>
    Private Function CheckPollValidation(ByVal questions As Questions, ByVal request As HttpRequest) As Boolean
        Dim formSent As Boolean

        For Each q As Question In questions
            If Not (request.Form("Answers") Is Nothing) Then formSent = True
            If Not (request.Form("Answer-" + q.Id.ToString) Is Nothing) Then formSent = True
        Next

        Return formSent
    End Function
End Class
