Imports Renmenex.MessageHandler
Imports Renmenex.ContentUpdate
Imports System.Web.UI
Imports System.Web.HttpContext
Imports System.Web.Security.FormsAuthentication

''' <summary>
''' Processes a posted web form and mails its contents as plain text. Page_Load loads the form
''' definition named by Form_id in the posted language. It walks each container's title fields and
''' questions, appending posted values to the body text. A hidden-value question can supply the
''' recipient by naming a stored field. Mail_Send then chooses sender, subject and recipient from
''' posted values or the form's properties and sends the message. Afterwards the page redirects to a
''' same-host posted Redirect, or else to the form's own Redirect property. Formular and
''' strFormRecipient are class fields that Page_Load must set before Mail_Send reads them.
''' </summary>
Public Class mailer
    Inherits System.Web.UI.Page

    Dim Formular As Form
    Dim FormField, CUField As Field
    Dim strText, strName, strSubject, strSender, FormID, strFieldName, strFieldCaption, strRecipient, strFormRecipient As String
    Dim mail As Renmenex.MessageHandler.SendMessage

#Region " Vom Web Form Designer generierter Code "

    'Hinweis: Für den Web Form Designer ist folgende Prozedur erforderlich.
    'Sie kann mit dem Web Form Designer modifiziert werden.
    'Die Anwendung des Code-Editors zum Bearbeiten ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Hinweis: Die folgende Codezeile ist für den Web Form Designer erforderlich.
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without Form_id, nothing is loaded or sent and the page just renders.
        FormID = Request.QueryString("Form_id")

        If FormID <> "" Then
            Formular = New Form()

            ' The language is set before Load so that the form loads in the posted language.
            Formular.LanguageCode = Request.Form("WebGenerate1_LanguageID")

            Formular.Load(CInt(FormID))
            strText = ""
            strFormRecipient = ""
            For Each Container As Container In Formular.Containers
                For Each FormField As Field In Container.Fields
                    ' Each "title" field adds a banner line, e.g. "**** " then the title and "
                    ' ****".
                    If FormField.ObjName = "title" Then strText = strText & vbCr & "**** " & vbLf & FormField.Value & " ****" & vbCrLf
                Next

                For Each Question As Question In Container.Questions
                    strFieldName = Question.ObjName
                    strFieldCaption = Question.Caption

                    ' Question type "0" writes the question's own Value as a heading, then the
                    ' chosen answers below it.
                    If Question.Properties("QuestionType").Value = "0" Then
                        strText = strText & vbCrLf & CType(Question, Field).Value & ": " & vbCrLf

                        ' For single-answer questions the loop exits after its first pass, so at
                        ' most one line is written, holding the value posted under the question's
                        ' name; a question with no answers writes nothing.
                        If Question.Properties("MultipleAnswer").Value <> "1" Then
                            For Each answer As Answer In Question.Answers
                                If Request.Form(Question.ObjName) <> "" Then
                                    strText = strText & Space(2) & "- " & Request.Form(strFieldName) & vbCrLf
                                End If
                                Exit For
                            Next
                        Else
                            ' Multiple-answer questions post each answer under the answer's own
                            ' name, so every answer is checked separately.
                            For Each answer As Answer In Question.Answers
                                If Request.Form(answer.ObjName) <> "" Then
                                    strText = strText & Space(2) & "- " & Request.Form(answer.ObjName) & vbCrLf
                                End If
                            Next
                        End If

                    ElseIf Question.Properties("HiddenValue").Value = "1" Then
                        ' A hidden question posts a field ID; the loaded field's Value becomes the
                        ' recipient and stays set for later questions and Mail_Send; a non-numeric
                        ' ID makes CInt throw.
                        If Request.Form(strFieldName) <> "" Then
                            CUField = New Field
                            CUField.Load(CInt(Request.Form(strFieldName)))
                            strFormRecipient = CUField.Value
                        End If
                        ' Captions are padded or cut to 15 characters plus a space, so "Name"
                        ' becomes "Name:" followed by 11 spaces and the values line up.
                        strName = Left(strFieldCaption & ":" & Space(15), 15) & " "
                        strText = strText & strName & strFormRecipient & vbCrLf
                    Else

                        strName = Left(strFieldCaption & ":" & Space(15), 15) & " "
                        strText = strText & strName & Request.Form(strFieldName) & vbCrLf
                    End If

                Next
            Next

            Mail_Send(strText)

            'Umleitung ?
            Dim redirectTarget As Uri = Nothing
            ' A posted Redirect is used only if, resolved against the current URL, it points to
            ' the same host; "/thanks.aspx" passes, while an absolute URL to another host falls
            ' through.
            If Request.Form("Redirect") <> "" AndAlso Uri.TryCreate(Request.Url, Request.Form("Redirect"), redirectTarget) AndAlso String.Equals(redirectTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then
                Response.Redirect(Request.Form("Redirect"))
            Else
                If Formular.Properties("Redirect").Value <> "" Then
                    Response.Redirect(Formular.Properties("Redirect").Value)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Relies on Formular and strFormRecipient having been set by Page_Load.
    ''' </summary>
    Public Sub Mail_Send(ByVal strBody As String)

        'Sender Variabel
        If Request.Form("Sender") <> "" Then
            strSender = Request.Form("Sender")
        Else
            strSender = Formular.Properties("sender").Value
        End If

        ' Email is checked after Sender, so a posted Email wins over both Sender and the form's
        ' sender.
        If (Request.Form("Email") <> "") Then
            strSender = Request.Form("Email")
        End If

        'Subject Variabel
        If Request.Form("Subject") <> "" Then
            strSubject = Request.Form("Subject")
        Else
            strSubject = Formular.Properties("Subject").Value
        End If

        'Empfänger Variabel
        If strFormRecipient <> "" Then
            strRecipient = strFormRecipient
        Else
            ' A posted Recipient is used only if it matches, after trimming, one entry of the
            ' form's semicolon-separated list; with "A;B", a post of " B" is accepted and sent
            ' untrimmed.
            If Request.Form("Recipient") <> "" AndAlso Formular.Properties("Recipient").Value.Split(";"c).Any(Function(r) r.Trim() = Request.Form("Recipient").Trim()) Then
                strRecipient = Request.Form("Recipient")
            Else
                strRecipient = Formular.Properties("Recipient").Value
            End If
        End If

        'Mail send
        mail = New Renmenex.MessageHandler.SendMessage()
        mail.Subject = strSubject
        mail.Body = strBody
        ' The body is sent as plain text, matching the line breaks built in Page_Load.
        mail.HTML = False
        mail.Sender = strSender
        mail.Recipient = strRecipient
        mail.Send()

    End Sub
End Class
