Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpUtility
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports Renmenex.Contact
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Public Class CUSurvey
    Inherits CUPage
    Dim Contact As Contact.Contact
    Dim CurrentContainer As String
    Dim Placeholder As CUPlaceholder
    Private mSurvey As Survey

    ''' <summary>
    ''' Loads the page from the si query value and fills the optional title. The page must contain a
    ''' SurveyID hidden field, which is set here without a null check.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
        MyCUPage = New Page
        MyCUPage.Load(CInt(Request.QueryString("si")))
        LoadPlaceholder(Me)
        mSurvey = New Survey
        If FindControl("SurveyTitle") IsNot Nothing Then
            CType(FindControl("SurveyTitle"), HtmlGenericControl).InnerText = mSurvey.Properties("Subject").Value
        End If
        CType(FindControl("SurveyID"), HtmlInputHidden).Value = Request.QueryString("si")
    End Sub

    ''' <summary>
    ''' Runs after postback events. It checks the contact in the hidden ContactID field, records it,
    ''' and then picks which container to show.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        Contact = New Contact.Contact
        If FindControl("Ticket") IsNot Nothing Then

            CType(FindControl("Ticket"), HtmlInputHidden).Value = mSurvey.Ticket
            Dim strCheckedID As String = "0"
            ' checkPermission is only asked when both ci and co are given. Otherwise strCheckedID
            ' stays 0, which cannot match, since a zero contact is rejected first.
            If Request.QueryString("ci") <> "" And Request.QueryString("co") <> "" Then
                strCheckedID = Contact.checkPermission(Request.QueryString("ci"), Request.QueryString("co"))
            End If
            Dim hidContact As HtmlInputHidden = CType(FindControl("ContactID"), HtmlInputHidden)
            ' trusted: the contact of the link, the one saved before, or one the page's own step set in this request
            If hidContact.Value <> "0" And (hidContact.Value = strCheckedID Or hidContact.Value = CStr(ViewState("SurveyContactSaved")) Or hidContact.Value <> Request.Form(hidContact.UniqueID)) Then
                ' The saved contact is kept in ViewState, so later postbacks with the same contact
                ' insert no further entry, while a changed contact is saved again.
                If hidContact.Value <> CStr(ViewState("SurveyContactSaved")) Then
                    SaveSurveyContact(hidContact.Value, Request.Form("Ticket"), mSurvey.Id)
                    ViewState("SurveyContactSaved") = hidContact.Value
                End If
            Else
                ' A contact that fails every check is reset to 0 in the form.
                CType(FindControl("ContactID"), HtmlInputHidden).Value = "0"
            End If

        End If
        ' On the first request the link's contact is written into ContactID after the check above
        ' has run, so it is only checked on a later postback.
        If Not IsPostBack Then
            If Not Request.QueryString("ci") Is Nothing And Not Request.QueryString("co") Is Nothing Then
                If Request.QueryString("ci") <> "" And Request.QueryString("co") <> "" Then
                    Dim strContactID As String
                    strContactID = Contact.checkPermission(Request.QueryString("ci"), Request.QueryString("co"))
                    If strContactID <> "0" Then
                        CType(FindControl("ContactID"), HtmlInputHidden).Value = strContactID
                    End If
                End If
            End If
        End If
        VisibleContainer()
        MyBase.OnPreRender(e)
    End Sub

    ''' <summary>
    ''' Shows exactly one child of SurveyPlaceholder. The index comes from the hidden CurrentControl
    ''' field, or from the survey cookie when present. On a valid postback NextStep 1 moves forward
    ''' and 2 moves back, skipping containers whose Visible property is not empty.
    ''' </summary>
    Protected Sub VisibleContainer()
        Placeholder = CType(FindControl("SurveyPlaceholder"), CUPlaceholder)
        CurrentContainer = CType(FindControl("CurrentControl"), HtmlInputHidden).Value
        If CurrentContainer = "" Then
            CurrentContainer = "0"
        End If
        Dim mCurrentContainer As Integer = CInt(CurrentContainer)
        Dim mNextStep As String = "0"
        If FindControl("NextStep") IsNot Nothing Then
            mNextStep = CType(FindControl("NextStep"), HtmlInputHidden).Value
        End If

        ' The cookie stores a container Id, not an index, so it is mapped back to the position of
        ' the matching child. The posted index stays if no child matches.
        If Not Request.Cookies("renmenex_" & mSurvey.Id.ToString) Is Nothing Then
            For i As Integer = 0 To Placeholder.Controls.Count - 1
                If CType(Placeholder.Controls(i), CUControl).Container.Id = CInt(Request.Cookies("renmenex_" & mSurvey.Id.ToString).Value) Then
                    mCurrentContainer = i
                    Exit For
                End If
            Next
        End If
        If IsPostBack = True Then
            ' IsValid throws when validation has not run, so the Try leaves pageIsValid False. A
            ' non-empty SkipValidationError property lets the step move anyway.
            Dim pageIsValid As Boolean = Nothing
            Try
                pageIsValid = IsValid
            Catch ex As Exception
            End Try
            Dim skipValidation As Boolean = Nothing
            Try
                skipValidation = Not String.IsNullOrEmpty(mSurvey.Properties("SkipValidationError").Value)
            Catch ex As Exception
            End Try
            If skipValidation Or pageIsValid Then
                ' On the last container only a step back is handled.
                If mCurrentContainer <> Placeholder.Controls.Count - 1 Or mNextStep = "2" Then

                    If mNextStep = "1" Then 'go to next
                        ' A container showing a warning keeps the user in place. Example: at index
                        ' 1, with containers 2 and 3 having Visible values "0" and "", the step
                        ' lands on 3; if none is empty it stays on 2.
                        If CType(Placeholder.Controls(mCurrentContainer), CUControl).WarningIsDisplayed = False Then
                            mCurrentContainer = mCurrentContainer + 1
                            For i = mCurrentContainer To Placeholder.Controls.Count - 1
                                If CType(Placeholder.Controls(i), CUControl).Container.Properties("Visible").Value = "" Then
                                    mCurrentContainer = i
                                    Exit For
                                End If

                            Next
                        End If
                    ElseIf mNextStep = "2" Then ' go to previous
                        ' Backward mirrors forward, stopping at the nearest earlier container with
                        ' an empty Visible property or, failing that, at the one just before.
                        If mCurrentContainer <> 0 Then
                            mCurrentContainer = mCurrentContainer - 1
                            For n = mCurrentContainer To 0 Step -1
                                If CType(Placeholder.Controls(n), CUControl).Container.Properties("Visible").Value = "" Then
                                    mCurrentContainer = n
                                    Exit For
                                End If

                            Next
                        End If
                    End If
                End If
                ' The position is remembered in the cookie only after a valid or
                ' validation-skipped postback.
                SetCookie(mCurrentContainer)
            End If

        End If
        ' NextStep is reset so that a later postback without a step button does not repeat the
        ' move.
        CType(FindControl("NextStep"), HtmlInputHidden).Value = "0"
        CType(FindControl("CurrentControl"), HtmlInputHidden).Value = mCurrentContainer
            For cCount = 0 To Placeholder.Controls.Count - 1
                Placeholder.Controls(cCount).Visible = False
            Next
            Placeholder.Controls(mCurrentContainer).Visible = True
    

    End Sub
 

    ''' <summary>
    ''' Inserts the survey entry through a stored procedure. ContactID and the SurveyType property
    ''' must be numeric text or Convert.ToInt32 throws.
    ''' </summary>
    Public Sub SaveSurveyContact(ByVal ContactID As String, ByVal Ticket As String, ByVal SurveyID As Integer)
        Dim param(3) As SqlParameter
        Dim cmd_ID As String
        param(0) = New SqlParameter("@cid", SqlDbType.Int)
        param(0).Value = Convert.ToInt32(ContactID)
        param(1) = New SqlParameter("@sid", SqlDbType.Int)
        param(1).Value = SurveyID
        param(2) = New SqlParameter("@ticket", SqlDbType.NVarChar)
        param(2).Value = Ticket
        param(3) = New SqlParameter("@type", SqlDbType.Int)
        param(3).Value = Convert.ToInt32(mSurvey.Properties("SurveyType").Value)
        cmd_ID = "CP_InsertSurveyEntry"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, cmd_ID, param)
    End Sub

    ''' <summary>
    ''' Only when SetCookie is 1 and SurveyType is 0, writes a cookie named after the survey id that
    ''' never expires, holding the Id of the container at ContainerPosition. VisibleContainer reads
    ''' it back on later requests.
    ''' </summary>
    Protected Sub SetCookie(ByVal ContainerPosition As Integer)
        'Set Cookie:
        If Survey.Properties("SetCookie").Value = "1" And mSurvey.Properties("SurveyType").Value = "0" Then
            Dim strValue As String = CType(Placeholder.Controls(ContainerPosition), CUControl).Container.Id
            Dim oCookie As New HttpCookie("renmenex_" & Survey.Id, strValue)
            oCookie.Expires = Date.MaxValue
            Response.SetCookie(oCookie)
        End If
    End Sub


    Public Property Survey() As Survey
        Get
            Return mSurvey
        End Get
        Set(ByVal Value As Survey)
            mSurvey = Value
        End Set
    End Property

End Class
