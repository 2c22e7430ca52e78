' Prepares a newsletter or test mailing for the workflow object in the language given by
' Task.Value2. PrepareDelivery checks the prerequisites, creates the delivery and its mail
' template, and logs the caption and recipient count for each step through WriteMessage.
' Workflow.WorkflowInfo is shared state that records each delivery under its object id, language
' and type, so a delivery is not created twice within one workflow. When the object is not
' published in the target language, the mailing is built from the reference language named in its
' ReferenceLangID property, and createRefDelivery first creates the delivery for that reference
' language.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class SendNewsletter
    Inherits ProcessBase

    Private MailDeliveryNr As Integer

    Public Overrides Sub OnStart()
        ' The delivery runs only when the task has no checkbox or the checkbox is ticked.
        If (Not Task.CheckBox) Or Task.Checked Then PrepareDelivery(False)
    End Sub

    ''' <summary>
    ''' testDelivery selects DeliveryType.Test instead of DeliveryType.Newsletter. Any missing
    ''' object, template server or Sender property stops the method early with only a log message.
    ''' </summary>
    Public Sub PrepareDelivery(ByVal testDelivery As Boolean)
        WriteMessage("Mailobjekt auslesen.")

        If Task.Workflow.Obj Is Nothing Then
            WriteMessage("No mail object")
            Exit Sub
        End If
        WriteMessage(String.Format("Sprache '{0}' setzen.", Utility.getLanguageName(Task.Value2).Trim()))

        Dim langId As Integer
        ' An empty Task.Value2 gives language 0.
        If Task.Value2 <> "" Then
            langId = CInt(Task.Value2)
        Else
            langId = 0
        End If


        WriteMessage("Templateserver setzen.")
        If Task.Workflow.Obj.Web.TemplateServer = "" Then
            WriteMessage("No TemplateServer ")
            Exit Sub
        End If

        WriteMessage("Sender setzen.")
        If Task.Workflow.Obj.Properties("Sender").Value = "" Then
            WriteMessage("Sender missing")
            Exit Sub
        End If
        WriteMessage("Versand instanzieren.")
        Dim mailDelivery As New Delivery(Task.Workflow.Obj)
        If testDelivery Then
            mailDelivery.Type = DeliveryType.Test
        Else
            mailDelivery.Type = DeliveryType.Newsletter
        End If

        WriteMessage("Löschen der Vorschaueinträge.")
        mailDelivery.DeletePreviewDelivery()

        WriteMessage("Versand erstellen.")

        Dim createRef As Boolean = False
        Dim refLangID As Integer = -1
        Dim strOut As String

        ' If the object is not published in the target language, it is switched to that language
        ' and must name a reference language; a missing or non-numeric ReferenceLangID aborts the
        ' delivery.
        If Not isObjectEnableInLang(Task.Workflow.Obj, langId) Then
            createRef = True
            Task.Workflow.Obj.LanguageCode = langId
            If Task.Workflow.Obj.Properties("ReferenceLangID").Value = "" Or Not Integer.TryParse(Task.Workflow.Obj.Properties("ReferenceLangID").Value, refLangID) Then
                WriteMessage(String.Format("Sprache '{0}' nicht zugeordnet für Newsletter Versand.", Utility.getLanguageName(langId.ToString)))
                Exit Sub
            End If
        End If

        strOut = ""
        Dim createDelivery As Boolean = False

        If createRef Then
            ' The reference delivery is created only once per workflow, and only if the object is
            ' published in the reference language; otherwise strOut stays empty and no delivery is
            ' created for the target language.
            If Not Me.Workflow.WorkflowInfo.IsDeliveryExists(Task.Workflow.Obj.Id, refLangID, mailDelivery.Type) Then
                If isObjectEnableInLang(Task.Workflow.Obj, refLangID) Then
                    createRefDelivery(mailDelivery.Type, refLangID)
                    If Not Me.Workflow.WorkflowInfo.IsDeliveryExists(Task.Workflow.Obj.Id(), langId, mailDelivery.Type) Then
                        Me.Workflow.WorkflowInfo.AddDelivery(Task.Workflow.Obj.Id(), langId, mailDelivery.Type, "")
                    End If
                    strOut = mailDelivery.CreateDelivery(langId, 0, refLangID)
                End If
            Else
                If Not Me.Workflow.WorkflowInfo.IsDeliveryExists(Task.Workflow.Obj.Id(), langId, mailDelivery.Type) Then
                    Me.Workflow.WorkflowInfo.AddDelivery(Task.Workflow.Obj.Id(), langId, mailDelivery.Type, "")
                End If
                strOut = mailDelivery.CreateDelivery(langId, 0, refLangID)
            End If
        Else
            ' Without a reference language, a delivery that is already registered is skipped
            ' entirely, and createDelivery stays False so no template is built again further down.
            If Not Me.Workflow.WorkflowInfo.IsDeliveryExists(Task.Workflow.Obj.Id, langId, mailDelivery.Type) Then
                Me.Workflow.WorkflowInfo.AddDelivery(Task.Workflow.Obj.Id, langId, mailDelivery.Type, "")
                strOut = mailDelivery.CreateDelivery(langId, 0)
                createDelivery = True
            End If
        End If

        mailDelivery.LanguageID = langId

        WriteMessageDebug(strOut)

        Dim newsletterKey As String = String.Format("{0}-{1}-{2}", Task.Workflow.Obj.Id, langId, mailDelivery.Type)
        Dim newsletterCaption As String = "[No caption]"
        Dim newsletterRecipients As String = "[No recipients]"

        ' Tracer entries have the form "caption###recipients###...", so
        ' "Spring###120###DeliveryID=7" gives caption "Spring" and recipients "120". A caption
        ' that is empty (pos 0) or has no "###" keeps the placeholder texts.
        If Me.Workflow.WorkflowInfo.DeliveryTracer.ContainsKey(newsletterKey) AndAlso Not String.IsNullOrEmpty(Me.Workflow.WorkflowInfo.DeliveryTracer(newsletterKey)) Then
            Dim tracer As String = Me.Workflow.WorkflowInfo.DeliveryTracer(newsletterKey)
            Dim pos As Integer = tracer.IndexOf("###")
            If pos > 0 Then
                newsletterCaption = tracer.Substring(0, pos)
                newsletterRecipients = tracer.Substring(pos + 3)
                newsletterRecipients = newsletterRecipients.Split(New String() {"###"}, StringSplitOptions.None)(0)
            End If

            WriteMessage("Mail: " & newsletterCaption)
        Else
            WriteMessage("Mail: " & mailDelivery.Caption)
        End If

        Try
            WriteMessage("Mailtemplate erstellen.")
            ' With a reference language, the template is built from the reference language unless
            ' a newsletter task is scheduled and the NewsletterStartControl setting is true; in
            ' that case the parameterless overload is used.
            If createRef Then
                If Not Me.Workflow.IsNewsletterTaskScheduled() Then
                    mailDelivery.CreateMailTemplate(refLangID)
                Else
                    If Not UtilCommon.IsSettingTrue("NewsletterStartControl") Then
                        mailDelivery.CreateMailTemplate(refLangID)
                    Else
                        mailDelivery.CreateMailTemplate()
                    End If
                End If
            Else
                If createDelivery Then mailDelivery.CreateMailTemplate()
            End If

            ' A recipient count parsed from the tracer is logged in preference to asking the
            ' delivery.
            If newsletterRecipients <> "[No recipients]" Then
                WriteMessage("Recipients: " & newsletterRecipients)
            Else
                WriteMessage("Recipients: " & mailDelivery.NrOfRecipients())
            End If

            mailDelivery.Status = DeliveryStatus.vergabe
        Catch ex As Exception
            Dim lbl As New Renmenex.Labelling.Labelling(mailDelivery.LanguageID)
            WriteMessage(lbl.getString("NewsletterFriendlyErrorMessage"))
            WriteMessageDebug("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the object has a language with this id that is also marked for
    ''' publishing.
    ''' </summary>
    Private Function isObjectEnableInLang(ByVal checkObj As Obj, ByVal langID As Integer) As Boolean
        For Each lang As Language In checkObj.Languages
            If lang.Id = langID And lang.Publish Then
                Return True
            End If
        Next
        Return False
    End Function

#Region "createRefDelivery"
    ''' <summary>
    ''' Creates and registers the delivery in the reference language. Its tracer string feeds the
    ''' caption and recipient logging in PrepareDelivery.
    ''' </summary>
    Private Sub createRefDelivery(ByVal mailDeliveryType As DeliveryType, ByVal refLangID As Integer)
        Dim workflowAction As Integer
        If mailDeliveryType = DeliveryType.Test Then
            workflowAction = Renmenex.ContentUpdate.ObjWorkflowAction.createTstDelivery
        Else
            workflowAction = Renmenex.ContentUpdate.ObjWorkflowAction.createNewsletterDelivery
        End If
        Dim SQLParams(2) As SqlParameter
        SQLParams(0) = New SqlParameter("@obj_id", Task.Workflow.Obj.Id)
        SQLParams(1) = New SqlParameter("@lang_id", refLangID)
        SQLParams(2) = New SqlParameter("@delivery_type", workflowAction)
        ' The stored procedure is given the workflow action that matches the delivery type; its
        ' scalar result decides the status set below.
        Dim deliveryTaskClosed As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, "exec udsp_NL_Delivery_IsTaskActivated @obj_id, @lang_id, @delivery_type", SQLParams)


        Dim newDelivery As New Delivery(Task.Workflow.Obj)
        newDelivery.Type = mailDeliveryType
        newDelivery.CreateDelivery(refLangID, 0)
        newDelivery.LanguageID = refLangID
        newDelivery.CreateMailTemplate()
        Dim deliveryCaption As String = newDelivery.Caption
        Dim nrOfRecipients As Integer = newDelivery.NrOfRecipients()
        newDelivery.Status = DeliveryStatus.vergabe

        ' If no row comes back, the status stays vergabe. A result of 0 sets bearbeitung, and only
        ' then is the DeliveryID appended to the tracer string.
        If Not deliveryTaskClosed Is Nothing Then
            Dim DeliveryTaskStatus As Integer = CInt(deliveryTaskClosed)
            If DeliveryTaskStatus = 0 Then
                newDelivery.Status = DeliveryStatus.bearbeitung
            End If
        End If

        If newDelivery.Status = DeliveryStatus.bearbeitung Then
            Me.Workflow.WorkflowInfo.AddDelivery(Task.Workflow.Obj.Id, refLangID, mailDeliveryType, String.Format("{0}###{1}###DeliveryID={2}", deliveryCaption, nrOfRecipients, newDelivery.DeliveryID))
        Else
            Me.Workflow.WorkflowInfo.AddDelivery(Task.Workflow.Obj.Id, refLangID, mailDeliveryType, String.Format("{0}###{1}###", deliveryCaption, nrOfRecipients))
        End If
    End Sub
#End Region
End Class
