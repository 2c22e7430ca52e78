Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Public Class CUScoreNavigation
    Inherits System.Web.UI.WebControls.WebControl

    Private mClass As String
    Private mSurveyRubricID As Integer
    Private mArchiveID As Integer
    Private mQuantity As Integer
    Private mTargetURL As String
    Protected Overrides Sub OnInit(e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub
    Public Property SurveyRubricID As Integer
        Get
            Return mSurveyRubricID
        End Get
        Set(ByVal Value As Integer)
            mSurveyRubricID = Value
        End Set
    End Property
    Public Property ArchiveID As Integer
        Get
            Return mArchiveID
        End Get
        Set(ByVal Value As Integer)
            mArchiveID = Value
        End Set
    End Property
    Public Property [Class] As String
        Get
            Return mClass
        End Get
        Set(ByVal Value As String)
            mClass = Value
        End Set
    End Property
    Public Property Quantity As Integer
        Get
            Return mQuantity
        End Get
        Set(ByVal Value As Integer)
            mQuantity = Value
        End Set
    End Property

    Public Property TargetURL As String
        Get
            Return mTargetURL
        End Get
        Set(ByVal Value As String)
            mTargetURL = Value
        End Set
    End Property
    ''' <summary>
    ''' Renders nothing unless SurveyRubricID is set. Otherwise it writes a ul with links for the
    ''' rubric's surveys, then the archive's surveys if the quantity is not yet used up.
    ''' </summary>
    Protected Overrides Sub Render(writer As System.Web.UI.HtmlTextWriter)
        If mSurveyRubricID <> 0 Then
            Dim objHttpContext As HttpContext = HttpContext.Current
            Dim objHttpRequest As HttpRequest = objHttpContext.Request
            If mTargetURL = "" Then
                mTargetURL = objHttpRequest.Url.ToString
                If mTargetURL.IndexOf("&surveyid") > 0 Then
                    mTargetURL = mTargetURL.Substring(0, objHttpRequest.Url.ToString.IndexOf("&surveyid"))
                End If

            End If
            writer.WriteBeginTag("ul")
            If mClass <> "" Then writer.WriteAttribute("class", mClass)
            writer.Write(System.Web.UI.HtmlTextWriter.TagRightChar)
            Dim mString As String = ""
            ' mQuantity is shared with Surveys, which lowers it for each written link, so the
            ' archive list only gets what the rubric list left. With Quantity 3 and two rubric
            ' links, the archive gets at most one.
            Dim blnLimited As Boolean = mQuantity > 0
            mString = mString & Surveys(mSurveyRubricID)
            If Not blnLimited OrElse mQuantity > 0 Then mString = mString & Surveys(mArchiveID)
            writer.Write(mString)
            writer.WriteEndTag("ul")

        End If

    End Sub
    ''' <summary>
    ''' Loads the object by id and walks its surveys from the last to the first, so the
    ''' highest-indexed survey comes first. Only surveys whose ShowScore property is 1 become links.
    ''' </summary>
    Private Function Surveys(objID As Integer) As String
        Dim strHTML As String = ""
        Dim oRubric As New Obj
        oRubric.Load(objID)
        Dim colSurvey As Surveys = oRubric.Surveys
        For rCount = colSurvey.Count To 1 Step -1
            If colSurvey(rCount).Properties("ShowScore").Value = "1" Then
                ' The href and title are attribute-encoded. The link text is the value of the
                ' survey's first question, written as is.
                strHTML = strHTML & "<li>" & "<a href=" & """" & HttpUtility.HtmlAttributeEncode(mTargetURL & "&surveyid=" & colSurvey(rCount).Id.ToString) & """" & " title=" & """" & HttpUtility.HtmlAttributeEncode(CStr(colSurvey(rCount).Caption)) & """ >" & CType(colSurvey(rCount).Questions(1), Field).Value & "</a>" & "</li>"
                mQuantity = mQuantity - 1

            End If
            If mQuantity = 0 Then
                Exit For
            End If
        Next
        Return strHTML
    End Function


End Class
