' Renders the results of a survey, either as a single named survey property or as per-question
' score markup with vote and participant counts inside an optional wrapper tag. Render first
' settles the survey id. When RequestQuery is set, the id comes from the request or from a
' rubric's last survey. getParentContainer then loads the survey by that id or from a CUControl
' that is the direct parent. The output depends on Property, Tag, ShowScore and the survey's own
' ShowScore field. RenderScore exposes Render so other controls can write the score into their own
' writer.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Text
Imports Renmenex.Labelling

Public Class CUScore
    Inherits System.Web.UI.WebControls.WebControl

    Private mShowScore As String
    Private mProperty As String
    Private mTag As String
    Private mClass As String
    Private mHtmlID As String
    Private mBarWidth As String
    Private mShowQuestion As String
    ''' <summary>
    ''' Survey being rendered; getParentContainer replaces it when an id is set or the parent is a
    ''' CUControl, and otherwise the value given through Score stays.
    ''' </summary>
    Private mScore As Survey
    Private msg As String
    Private mSurveyID As Integer
    Private mSurveyRubricID As Integer
    Private mRequestQuery As Boolean

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Loads mScore: a nonzero mSurveyID wins and uses the default language; otherwise a CUControl
    ''' parent supplies the item-1 Survey-class parent of its container, along with that object's
    ''' language. Only the immediate Parent is checked, never further ancestors.
    ''' </summary>
    Private Sub getParentContainer()
        Dim mControl As System.Web.UI.Control
        mControl = Parent

        ' An Integer used as a condition, so -1 would also count as set; Render never calls this
        ' method when the id is -1.
        If mSurveyID Then
            mScore = New Survey
            mScore.Load(mSurveyID)
            mScore.LanguageCode = UtilCommon.GetDefaultLanguage

        ElseIf TypeOf mControl Is CUControl Then
            Dim mCUControl As CUControl = CType(mControl, CUControl)

            mScore = New Survey
            mScore.Load(mCUControl.Container.GetParentObjects(CUClass.Survey)(1).Id)
            mScore.LanguageCode = mCUControl.Container.GetParentObjects(CUClass.Survey)(1).LanguageCode

        End If
    End Sub

    ''' <summary>
    ''' Survey whose score will be drawn
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Score() As Survey
        Get
            Return mScore
        End Get
        Set(ByVal Value As Survey)
            mScore = Value
        End Set
    End Property

    ''' <summary>
    ''' REmplace the mScore if the SurveyId is specified (the query will query for the parameter 'SurveyId')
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

    ''' <summary>
    ''' If the query string 'DrawScore' is available the SurveyId value will be considered to render the 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RequestQuery() As Boolean
        Get
            Return mRequestQuery
        End Get
        Set(ByVal Value As Boolean)
            mRequestQuery = Value
        End Set
    End Property
    Public Property SurveyRubricID() As Integer
        Get
            Return mSurveyRubricID
        End Get
        Set(ByVal Value As Integer)
            mSurveyRubricID = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of webpages property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal Value As String)
            mProperty = Value
        End Set
    End Property
    ''' <summary>
    ''' Tag surrounding property value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal Value As String)
            mTag = Value
        End Set
    End Property
    ''' <summary>
    ''' Html ID Attribute
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal Value As String)
            mHtmlID = Value
        End Set
    End Property
    ''' <summary>
    ''' Standard class attribute for cu file
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [Class]() As String
        Get
            Return mClass
        End Get
        Set(ByVal Value As String)
            mClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Should the score be shown?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowScore As String
        Get
            Return mShowScore
        End Get
        Set(ByVal Value As String)
            mShowScore = Value
        End Set
    End Property

    ''' <summary>
    ''' The width of the score bar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BarWidth As String
        Get
            Return mBarWidth
        End Get
        Set(ByVal Value As String)
            mBarWidth = Value
        End Set
    End Property


    ''' <summary>
    ''' Should the score show the questions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowQuestion As String
        Get
            Return mShowQuestion
        End Get
        Set(ByVal Value As String)
            mShowQuestion = Value
        End Set
    End Property


    ''' <summary>
    ''' Public entry to the protected Render, so a host control such as CUPoll can write the score
    ''' into its own writer without adding this control to the page tree.
    ''' </summary>
    Public Sub RenderScore(ByVal writer As System.Web.UI.HtmlTextWriter)
        Render(writer)
    End Sub

    ''' <summary>
    ''' renders the Surveys' score for web site
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        If mRequestQuery Then
            Dim context As HttpContext = HttpContext.Current
            Dim request As HttpRequest = context.Request

            ' Reset to -1 first so that a value set earlier is discarded. It stays -1, and nothing
            ' renders, when the request has no SurveyId and no rubric yields a survey.
            mSurveyID = -1

            ' The request indexer searches the query string, form, cookies and server variables; a
            ' SurveyId that is present must be numeric for CInt.
            If request("SurveyId") Is Nothing Then
                If mSurveyRubricID <> 0 Then
                    Dim rub As New Obj
                    rub.Load(mSurveyRubricID)
                    Dim count As Integer = rub.Surveys.Count
                    ' Takes item count, which is the last item in a collection indexed from 1,
                    ' e.g. a rubric with 3 surveys uses Surveys(3).
                    If count > 0 Then mSurveyID = rub.Surveys(count).Id
                End If
            Else
                mSurveyID = CInt(request("SurveyId"))
            End If

        End If

        ' Without RequestQuery, mSurveyID keeps its set value (0 by default), so this block runs
        ' and the survey may come from the parent instead.
        If Not mSurveyID = -1 Then

            getParentContainer()
            Dim barwidth As String = "100"
            Dim showVote As Boolean = True
            Dim html As String = ""

            If Not mScore Is Nothing Then
                'Property "ShowScore": "Ja" -> CU-Feld "ShowScore" muss =1 sein; "Nein" -> CU-Feld "ShowScore" (Score.Properties("ShowScore").Value) muss =0 sein
                If mProperty <> "" Then
                    ' Property mode writes only the named survey property, with no wrapper tag and
                    ' no score.
                    writer.Write(mScore.Properties(mProperty).Value)

                Else

                    ' Comparing a string with Nothing in VB treats Nothing as an empty string, so
                    ' an empty Tag also means no wrapper.
                    If mTag <> Nothing Then
                        writer.WriteBeginTag(mTag)
                        If mClass <> "" Then
                            writer.WriteAttribute("class", mClass)
                        End If
                        If mHtmlID <> "" Then
                            writer.WriteAttribute("id", mHtmlID)
                        End If
                        writer.Write(HtmlTextWriter.TagRightChar)
                    End If

                    ' Any non-empty ShowScore enables the check, after which the survey's own
                    ' ShowScore field must be exactly "1". The bar width defaults to "100", and a
                    ' non-empty ShowQuestion turns showVote off.
                    If mShowScore <> "" Then
                        If mScore.Properties("ShowScore").Value = "1" Then 'wenn ShowScore = 1, dann Score anzeigen
                            If mBarWidth <> "" Then
                                barwidth = mBarWidth
                            End If
                            If mShowQuestion <> "" Then
                                showVote = False
                            End If

                            ' When CheckEntriesCount is False, the per-question score markup is
                            ' left out, but the vote and participant lines are still written for
                            ' every question.
                            Dim showScoreRubric As Boolean = mScore.CheckEntriesCount()
                            'renders the Survey Questions
                            Dim li As New Renmenex.Labelling.Labelling(mScore.LanguageCode)
                            For Each qst As Question In mScore.Questions
                                If showScoreRubric Then
                                    html = html + qst.SurveyQuestionScore(showVote, barwidth)
                                End If
                                html = html + "<p class=""votes"">" + li.getString("NumberVotesLabel") + " " + qst.Votes.ToString + "</p>"
                                html = html + "<p class=""participants"">" + li.getString("NumberParticipantsLabel") + " " + qst.VotesPeople.ToString + "</p>"
                            Next

                            ' The whole score is gathered in one string and written once, inside
                            ' the wrapper if one was opened.
                            writer.Write(html)
                        End If
                    End If

                    If mTag <> Nothing Then
                        writer.WriteEndTag(mTag)
                    End If
                End If

            End If
        End If

    End Sub


End Class
