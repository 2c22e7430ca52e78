' Sends a workflow notification mail whose settings are captured through an editor form.
' RenderEditorHtml writes the form fields and SaveEditorData reads them back from the posted form
' into the task's RecipientRoleId, Recipient, Mailtext and Sender values. OnStart later reads
' those values, expands the role into member addresses, appends a link to the workflow object and
' sends the mail as HTML. Every form field name ends in "*" plus the task's ObjWorkflowTaskId, so
' render and save have to build names the same way.
Imports System.Web
Imports System.Web.UI
Public Class SendMessage
    Inherits ProcessBase
    Public Overrides Sub OnStart()
        Dim recipients As String = ""

        ' "-1" is the value of the "Rolle auswählen" placeholder option, so it means no role was
        ' picked and is skipped like an empty value.
        If Not Task("RecipientRoleId").Value = "" And Not Task("RecipientRoleId").Value = "-1" Then
            Dim roleUsers As New Users
            roleUsers.RoleId = CInt(Task("RecipientRoleId").Value)
            For Each roleUser As User In roleUsers
                ' Each role member's address is followed by ";", so the free-text recipient
                ' appended below joins the list as the last entry, e.g. "a@x;b@x;c@x".
                recipients &= roleUser.Email & ";"
            Next
        End If

        If Not (Task("Recipient").Value = "") Then
            recipients &= Task("Recipient").Value
        End If

        ' A task saved without a sender falls back to a fixed address, and that address is written
        ' back into the task.
        If Task("Sender").Value = "" Then
            Task("Sender").Value = "info@mailer.example"
        End If

        Dim objSendMessage As New Renmenex.MessageHandler.SendMessage
        objSendMessage.Sender = Task("Sender").Value
        objSendMessage.Recipient = recipients
        objSendMessage.HTML = True
        ' The mail text and the generated link are encoded together, and the result is wrapped in
        ' a single Verdana paragraph.
        objSendMessage.Body = String.Format("<p style=""font-family:Verdana"">{0}</p>", Utility.EncodeToHtml(Task("Mailtext").Value & ControlChars.CrLf &
                                                                                                          GenerateLink()))
        ' The subject comes from Task.Value2, which this editor does not write.
        objSendMessage.Subject = Task.Value2
        objSendMessage.Send()
    End Sub
    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)
        If Not writer Is Nothing Then
            writer.WriteFullBeginTag("tr")
            writer.Indent += 1

            writer.WriteFullBeginTag("td")
            writer.Write("Empfänger")
            writer.WriteEndTag("td")

            writer.WriteFullBeginTag("td")
            writer.Write("")
            writer.WriteEndTag("td")
            writer.WriteLine()

            writer.WriteFullBeginTag("td")

            writer.WriteBeginTag("input")
            ' SaveEditorData reads this field back under the same name, "Recipient*" plus the task
            ' id.
            writer.WriteAttribute("name", "Recipient*" & CStr(Task.ObjWorkflowTaskId))
            writer.Write(" />")

            ' The role select sits in the same cell as the free-text recipient input, so both can
            ' be filled and OnStart combines them.
            recipientDropDown(writer)

            writer.WriteEndTag("td")
            writer.WriteLine()

            writer.Indent -= 1
            writer.WriteEndTag("tr")


            writer.WriteFullBeginTag("tr")
            writer.Indent += 1

            writer.WriteBeginTag("td")
            writer.WriteAttribute("colspan", "3")
            writer.Write(" />")
            mailText(writer)

            writer.WriteEndTag("td")

            writer.Indent -= 1
            writer.WriteEndTag("tr")
            writer.WriteLine()

        End If
    End Sub
    ''' <summary>
    ''' Runs on form post. It overwrites all four task values on every save, so a field left empty
    ''' clears what was stored before.
    ''' </summary>
    Public Overrides Sub SaveEditorData()
        Dim roleId As String = ""
        Dim recipient As String = ""
        Dim mailtext As String = ""

        ' The sender is always reset to the email of the contact who saves the form, not to a
        ' value from the form.
        Dim currentUser As New User(Identity.ContactId)

        Dim params As System.Collections.Specialized.NameValueCollection = HttpContext.Current.Request.Form

        If Not params("Recipient*" & CStr(Task.ObjWorkflowTaskId)) = "" Then
            recipient = params("Recipient*" & CStr(Task.ObjWorkflowTaskId))
        End If
        If Not params("RecipientRoleId*" & CStr(Task.ObjWorkflowTaskId)) = "" Then
            roleId = params("RecipientRoleId*" & CStr(Task.ObjWorkflowTaskId))
        End If

        ' Only the posted text is stored in Mailtext. OnStart appends the link when the mail
        ' is sent.
        mailtext = params("mailtext*" & CStr(Task.ObjWorkflowTaskId))

        ' The placeholder role "-1" is stored as posted, and OnStart treats it as no role.
        Task("RecipientRoleId").Value = roleId
        Task("Recipient").Value = recipient
        Task("Mailtext").Value = mailtext
        Task("Sender").Value = currentUser.Email
    End Sub
    ''' <summary>
    ''' Builds an HTML anchor for the workflow object. A page links directly; any other object walks
    ''' up its parents until it reaches a Page or Web object and collects the ids on the way.
    ''' </summary>
    Private Function GenerateLink() As String
        Dim Link As String = ""
        Dim pageObj As New Obj
        pageObj.Load(Task.ObjId)
        If pageObj.ClassId = CUClass.Page Then
            Link = pageObj.Web.AbsoluteApplicationPath & "?page_id=" & pageObj.Id & "&WebId=" & pageObj.Web.Id & "&Lang=" & pageObj.LanguageCode
            Link = "<a href=""" & Link & """ >" & Link & "</a>" & ControlChars.CrLf
        Else
            Dim path As String = ""
            Dim parent As Obj = pageObj
            While Not parent.ClassId = CUClass.Page And Not parent.ClassId = CUClass.Web
                path = "-" & parent.Id & path
                parent = parent.Parent
            End While
            path = parent.Id & path
            ' page_id, WebId and Lang come from the page or web object where the walk stopped,
            ' while the base URL comes from the original object's web.
            Link = pageObj.Web.AbsoluteApplicationPath & "?page_id=" & parent.Id & "&WebId=" & parent.Web.Id & "&Lang=" & parent.LanguageCode & "&Path=" & path
            Link = "<a href=""" & Link & """ >" & Link & "</a>" & ControlChars.CrLf
        End If
        Return Link
    End Function

    ''' <summary>
    ''' Writes the role select whose posted value SaveEditorData stores as RecipientRoleId.
    ''' </summary>
    Private Sub recipientDropDown(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim allRoles As New Roles
        writer.WriteBeginTag("select")
        writer.WriteAttribute("name", "RecipientRoleId*" & CStr(Task.ObjWorkflowTaskId))
        writer.Write(" />")
        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", "-1")
        writer.Write(" />")
        writer.Write("Rolle auswählen")
        writer.WriteEndTag("option")
        For Each currentRole As Role In allRoles
            writer.WriteBeginTag("option")
            writer.WriteAttribute("value", currentRole.Id.ToString)
            ' The option is preselected by comparing it with Task.Value1.
            If Task.Value1 = currentRole.Id.ToString Then
                writer.WriteAttribute("selected", "selected")
            End If
            writer.Write(" />")
            writer.Write(currentRole.Name)
            writer.WriteEndTag("option")

        Next
        writer.WriteEndTag("select")
    End Sub

    ''' <summary>
    ''' Writes an empty textarea. SaveEditorData reads it back as "mailtext*" plus the task id.
    ''' </summary>
    Private Sub mailText(ByVal writer As System.Web.UI.HtmlTextWriter)
        writer.WriteBeginTag("textarea")
        writer.WriteAttribute("name", "mailtext*" & CStr(Task.ObjWorkflowTaskId))
        writer.WriteAttribute("rows", "10")
        writer.WriteAttribute("cols", "65")
        writer.Write(" />")
        writer.WriteEndTag("textarea")
    End Sub
End Class
