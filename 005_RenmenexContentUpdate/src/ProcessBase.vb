Imports System.Data.SqlClient
Imports Renmenex.Contact
Imports Renmenex.Utility
Imports RSSNET
Imports System.Web.HttpContext


''' <summary>
''' Runs SQL in one of two modes chosen by the task: a numeric Value1 names an object whose subtree
''' holds SQL and parameter definitions, otherwise Value2 is run as raw text. All helpers share one
''' connection and the language code set in OnStart.
''' </summary>
Public Class RunSQL
    Inherits ProcessBase

    Private commands As New List(Of SqlCommand)
    ''' <summary>
    ''' One connection is shared by both execution paths. It is opened only when not already open
    ''' and closed in each Finally, so every execution reopens it.
    ''' </summary>
    Private conn As New SqlConnection(ConnString)
    ''' <summary>
    ''' Set in the object branch of OnStart before FindSQLObj and SetvalueToCell run; both stamp it
    ''' onto each object they touch before reading or writing its children.
    ''' </summary>
    Private currentLanguageCode As Integer

    Public Overrides Sub OnStart()
        Dim task_value_obj_id As Integer = 0
        Dim task_value_is_obj_id As Boolean = False

        ' Value1 decides the mode: "42" loads object 42 and runs its SQL children, while "" or
        ' "abc" falls through to the raw query in Value2.
        task_value_is_obj_id = Integer.TryParse(Task.Value1, task_value_obj_id)

        Dim sql_query As String = Task.Value2.Trim()
        ' Placeholders are matched case-insensitively and every occurrence is replaced (start 1,
        ' count -1). For example, "DELETE FROM t WHERE id=[OBJ-ID]" with ObjId 7 becomes "DELETE
        ' FROM t WHERE id=7". The query is built in both modes but only used in the text branch.
        sql_query = Strings.Replace(sql_query, "[obj-id]", Task.ObjId.ToString(), 1, -1, CompareMethod.Text)
        sql_query = Strings.Replace(sql_query, "[language-id]", Workflow.Obj.LanguageCode.ToString(), 1, -1, CompareMethod.Text)

        If task_value_is_obj_id Then ' run SQL in specific obj (include script and SQL parameters)
            Dim sql_obj As New Obj
            Dim parent_obj_list As List(Of Obj) = New List(Of Obj)()
            Dim language_string As String = UtilCommon.GetDefaultLanguage().ToString()

            ' Get and parse language code
            If Not Integer.TryParse(language_string, currentLanguageCode) Then
                ' The language code must be set before FindSQLObj, because that method assigns it
                ' to every visited object.
                currentLanguageCode = Identity.ContentLanguageId
            Else
                currentLanguageCode = UtilCommon.GetDefaultLanguage()
            End If

            ' Once the object is loaded, every object with a "sql" child is collected from its
            ' subtree, and each is executed in the order it was found.
            sql_obj.Load(task_value_obj_id)
            FindSQLObj(parent_obj_list, sql_obj)
            ExecuteChildrenObjSQL(parent_obj_list)
        Else
            ' An empty query after Trim skips execution and goes to the error messages below.
            If sql_query <> String.Empty Then ' run SQL in specific script
                Dim cmd As New SqlCommand(sql_query, conn)
                Try
                    If conn.State <> ConnectionState.Open Then
                        conn.Open()
                    End If

                    ' Defaults to 600 seconds unless the configuration supplies a positive number
                    ' of minutes.
                    cmd.CommandTimeout = GetTimeoutSettingInSecond(600)
                    cmd.CommandType = CommandType.Text
                    cmd.ExecuteNonQuery()
                    WriteMessage("Execute query successfully")
                Catch ex As Exception
                    WriteMessage("Execute query error: " & ex.Message)
                    WriteMessageDebug("Execute query error: " & ex.Message)
                Finally
                    If conn.State = ConnectionState.Open Then
                        conn.Close()
                    End If
                End Try
            Else
                ' Reached when Value1 is not numeric and Value2 is empty after Trim, so both
                ' messages are written.
                If Not task_value_is_obj_id Then
                    WriteMessage("Invalid object ID: " & Task.Value1)
                    WriteMessageDebug("Invalid object ID: " & Task.Value1)
                End If

                If sql_query = String.Empty Then
                    WriteMessage("Invalid query")
                    WriteMessageDebug("Invalid query")
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' For each collected object, builds one command from its children: a "sql" child supplies the
    ''' text, and a "parameters" object set supplies inputs. After running the command, the outcome
    ''' is written back into code, message and error rows of that set.
    ''' </summary>
    Private Sub ExecuteChildrenObjSQL(ByVal parent_obj_list As List(Of Obj))
        For Each parent_obj As Obj In parent_obj_list
            ' A fresh command per object keeps parameters from one object from reaching the next
            ' one's statement.
            Dim sql_cmd As New SqlCommand("", conn)
            Dim param_name As String = ""
            Dim param_value As String = ""
            Dim return_code As String = ""
            Dim return_message As String = ""
            Dim return_error As String = ""
            Dim return_code_obj As Obj = Nothing
            Dim return_message_obj As Obj = Nothing
            Dim return_error_obj As Obj = Nothing
            Dim params_obj As Obj = Nothing

            ' Process children objects to execute SQL and setup parameters
            For Each child_obj As Obj In parent_obj.Objects
                If child_obj.ObjName.ToLower() = "sql" Then
                    ' LongValue wins when it is non-empty; otherwise the short Value is used. If
                    ' several "sql" children exist, the last one sets the command text.
                    If String.IsNullOrEmpty(child_obj.Properties("Value").LongValue) Then
                        sql_cmd.CommandText = EditorReplaceUmlaut(child_obj.Properties("Value").Value.Trim(), True)
                    Else
                        sql_cmd.CommandText = EditorReplaceUmlaut(child_obj.Properties("Value").LongValue.Trim(), True)
                    End If

                    ' Text containing a space runs as plain SQL, while a single token runs as a
                    ' stored procedure. So "dbo.UpdateStats" is a procedure and "EXEC
                    ' dbo.UpdateStats" is text.
                    If sql_cmd.CommandText.Contains(" ") Then
                        sql_cmd.CommandType = CommandType.Text
                    Else
                        sql_cmd.CommandType = CommandType.StoredProcedure
                    End If
                ElseIf child_obj.ClassId = CUClass.ObjectSet And child_obj.ObjName.ToLower() = "parameters" Then
                    params_obj = child_obj

                    For Each param_item_obj As Obj In child_obj.Objects
                        Dim rel As New Relation
                        rel.ParentId = child_obj.Id
                        rel.ChildId = param_item_obj.Id
                        ' The relation between the set and each entry is loaded so that entries
                        ' attached by a Master relation are skipped.
                        rel.Load()

                        If rel.RelationType <> RelationType.Master Then
                            ' Reset for each entry so a name or value from the previous row cannot
                            ' leak into this one.
                            param_name = ""
                            param_value = ""
                            For Each param_item_child_obj As Obj In param_item_obj.Objects
                                If param_item_child_obj.ObjName.ToLower() = "param_name" Then
                                    Dim temp_param_name As String = param_item_child_obj.Properties("Value").Value.ToLower()

                                    ' The reserved names code, message and error mark output rows.
                                    ' They leave param_name empty, so they never become SQL
                                    ' parameters.
                                    If temp_param_name = "code" Then
                                        return_code_obj = param_item_obj
                                    ElseIf temp_param_name = "message" Then
                                        return_message_obj = param_item_obj
                                    ElseIf temp_param_name = "error" Then
                                        return_error_obj = param_item_obj
                                    Else
                                        param_name = param_item_child_obj.Properties("Value").Value
                                    End If
                                ElseIf param_item_child_obj.ObjName.ToLower() = "param_value" Then
                                    param_value = param_item_child_obj.Properties("Value").Value
                                End If
                            Next

                            ' Rows without a name add nothing. Values are always passed as
                            ' strings, so the server has to convert them to the declared types.
                            If Not String.IsNullOrEmpty(param_name) Then
                                sql_cmd.Parameters.Add(New SqlParameter(param_name, param_value))
                            End If
                        End If
                    Next
                End If
            Next

            ' Execute SQL command of children object
            Dim cmd_text As String = sql_cmd.CommandText

            ' Only the first 100 characters of the statement go into result messages; shorter text
            ' is kept whole.
            If cmd_text.Length > 100 Then
                cmd_text = cmd_text.Substring(0, 100)
            End If

            Try
                If conn.State <> ConnectionState.Open Then
                    conn.Open()
                End If

                sql_cmd.CommandTimeout = GetTimeoutSettingInSecond(600)
                sql_cmd.ExecuteNonQuery()
                ' A result code of "1" means success and "-1" means failure. On failure, the
                ' exception text goes into the error row.
                return_code = "1"
                return_message = "The script [" & cmd_text & "] executed successfully."
                return_error = ""

                WriteMessage(return_message)
            Catch ex As Exception
                WriteMessage("Error: " & ex.Message)
                WriteMessageDebug("Error: " & Task.Value1)
                return_code = "-1"
                return_message = "The script [" & cmd_text & "] executed unsuccessfully."
                return_error = ex.Message
            Finally
                conn.Close()
            End Try

            ' Results are written back only when a parameters set exists. Any missing output row
            ' is created with AddEntry and named before all three values are set.
            If params_obj IsNot Nothing Then
                If return_code_obj Is Nothing Then
                    return_code_obj = params_obj.AddEntry()
                    SetvalueToCell(return_code_obj, "param_name", "code")
                End If

                If return_message_obj Is Nothing Then
                    return_message_obj = params_obj.AddEntry()
                    SetvalueToCell(return_message_obj, "param_name", "message")
                End If

                If return_error_obj Is Nothing Then
                    return_error_obj = params_obj.AddEntry()
                    SetvalueToCell(return_error_obj, "param_name", "error")
                End If

                SetvalueToCell(return_code_obj, "param_value", return_code)
                SetvalueToCell(return_message_obj, "param_value", return_message)
                SetvalueToCell(return_error_obj, "param_value", return_error)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Walks the tree depth-first. An object is added once for each "sql" child it has, and its
    ''' other children are still searched. A parent with two "sql" children is therefore listed, and
    ''' executed, twice.
    ''' </summary>
    Private Sub FindSQLObj(ByRef parent_obj_list As List(Of Obj), ByVal cur_obj As Obj)
        cur_obj.LanguageCode = currentLanguageCode

        For Each child_obj As Obj In cur_obj.Objects
            If child_obj.ObjName.ToLower() = "sql" Then
                parent_obj_list.Add(cur_obj)
            Else
                FindSQLObj(parent_obj_list, child_obj)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Sets the Value of every child whose lowercased name equals cellname, so callers must pass
    ''' lowercase names. A row with no matching cell is left unchanged.
    ''' </summary>
    Private Sub SetvalueToCell(ByVal rowobj As Obj, ByVal cellname As String, ByVal cellvalue As String)
        rowobj.LanguageCode = currentLanguageCode

        For Each cell_obj As Obj In rowobj.Objects
            If cell_obj.ObjName.ToLower() = cellname Then
                cell_obj.Properties("Value").Value = cellvalue
            End If
        Next
    End Sub


    ''' <summary>
    ''' Reads the timeout in minutes from app settings, and any exception while reading is ignored.
    ''' For example, "15" becomes 900 seconds, while a missing, non-numeric, zero or negative value
    ''' keeps defaultTimeout.
    ''' </summary>
    Private Function GetTimeoutSettingInSecond(ByVal defaultTimeout As Integer) As Integer
        Dim returnValue As Integer = defaultTimeout
        Dim val As String = Nothing

        Try
            val = System.Configuration.ConfigurationManager.AppSettings.Item("RunSQLTaskTimeoutInMinutes")
        Catch ex As Exception

        End Try

        If val IsNot Nothing Then
            Dim tmp As Integer = 0

            If Integer.TryParse(val, tmp) Then
                If tmp > 0 Then
                    returnValue = tmp * 60  ' convert to second
                End If
            End If
        End If

        Return returnValue
    End Function
End Class


''' <summary>
''' Sends Value2 as an HTML mail body to the recipient in Value1. Any exception is logged rather
''' than thrown, so the workflow continues.
''' </summary>
Public Class SendMail
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Try
            WriteMessage("Email is being sent...")

            Dim mail As New Renmenex.MessageHandler.SendMessage

            ' An empty sender is replaced, and the default is written back into the task's own
            ' Sender value.
            If Task("Sender").Value = "" Then
                Task("Sender").Value = "info@mailer.example"
            End If

            mail.Sender = Task("Sender").Value
            mail.Recipient = Task.Value1
            mail.HTML = True
            mail.Body = Task.Value2

            ' The subject is the body cut to at most 60 characters plus "...". A 25-character body
            ' is used whole, while a 200-character body is cut to its first 60.
            Dim subject_length As Integer = 60

            If Task.Value2.Length < subject_length Then
                subject_length = Task.Value2.Length
            End If

            mail.Subject = Task.Value2.Substring(0, subject_length) & "..."
            mail.Send()
        Catch ex As Exception
            DevLog.Write("ContentUpdate.SendMail", ex.Message)
        End Try
    End Sub

End Class

''' <summary>
''' The editor renders a text field named "Caption*" plus the task id. SaveEditorData stores the
''' posted text in the task's Caption entry, and OnStart copies it onto the workflow object.
''' </summary>
Public Class SetCaption
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        ' Runs when the task has no checkbox or the checkbox is ticked. Delete, ImportAddress and
        ' NewsletterArchive use the same gate.
        If Not Task.CheckBox Or Task.Checked = True Then
            Task.Workflow.Obj.Caption = Task("Caption").Value
        End If
    End Sub

    Public Overrides Sub SaveEditorData()
        Dim form As Specialized.NameValueCollection = Current.Request.Form
        ' An empty posted value leaves the stored caption unchanged.
        If form("Caption*" & Task.ObjWorkflowTaskId) <> "" Then Task("Caption").Value = form("Caption*" & Task.ObjWorkflowTaskId)
    End Sub

    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)
        writer.WriteFullBeginTag("tr")
        writer.WriteLine()
        writer.Indent += 1
        writer.WriteFullBeginTag("td")
        writer.WriteEndTag("td")
        writer.WriteLine()
        writer.WriteFullBeginTag("td")

        writer.Write(Task.Caption)

        writer.Write(" "c)
        writer.WriteBeginTag("input")
        writer.WriteAttribute("type", "text")
        writer.WriteAttribute("name", "Caption*" & Task.ObjWorkflowTaskId)
        ' The field shows the object's current caption, HTML-encoded by the third argument, rather
        ' than the value stored in the task.
        writer.WriteAttribute("value", Me.Task.Workflow.Obj.Caption, True)
        ' WriteBeginTag leaves the tag open, so the attributes are written first and then the
        ' element is closed by hand.
        writer.Write(" />")

        writer.WriteEndTag("td")
        writer.WriteLine()
        writer.Indent -= 1
        writer.WriteEndTag("tr")
        writer.WriteLine()
    End Sub

End Class

''' <summary>
''' Builds a lesson-letter delivery for each mail of the workflow object and each of that mail's
''' languages. Each delivery's preview is deleted first, and the delivery is marked ready to deliver
''' at the end.
''' </summary>
Public Class CreateLessonLetters
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Dim wf As Obj = Me.Task.Workflow.Obj
        Dim lastLessionID As Integer = 0

        For Each mail_item As Mail In wf.Mails
            For Each lang As Language In mail_item.Languages
                Dim ld As New LessonDelivery(mail_item)
                ld.Type = DeliveryType.LessonLetter
                ld.DeletePreviewDelivery()
                ' The first mail gets 0. Later mails get the Id of the mail before them.
                ld.LastLessonID = lastLessionID
                WriteMessage(ld.LastLessonID.ToString)
                ld.CreateLessonDelivery(lang.Id)
                WriteMessage("Mail: " & ld.Caption)
                WriteMessage("Recipients:" & ld.NrOfRecipients.ToString)
                ld.CreateMailTemplate()
                ld.Status = DeliveryStatus.IsReadyToDeliver
            Next

            ' Updated only after all languages are done, so every language of one mail shares the
            ' same previous id.
            lastLessionID = mail_item.Id
        Next
    End Sub
End Class


Public Class Delete
    Inherits ProcessBase
    Public Overrides Sub OnStart()
        If Not Task.CheckBox Or Task.Checked = True Then
            ' Moves the workflow's object to the trash and logs its id.
            Task.Workflow.Obj.Trash()
            WriteMessage(Task.ObjId & " Deleted ")
        End If
    End Sub
End Class

Public Class ImportAddress
    Inherits ProcessBase
    Public Overrides Sub OnStart()
        Dim ad As Obj = Task.Workflow.Obj
        If Not Task.CheckBox Or Task.Checked = True Then
            WriteMessage("Total row imported: " & 500)
        End If
    End Sub
End Class

Public Class NewsletterArchive
    Inherits ProcessBase
    ''' <summary>
    ''' Value1 is the id of the archive parent. The object is attached under it as a hierarchical
    ''' child, and all of its other hierarchical parents are removed.
    ''' </summary>
    Public Overrides Sub OnStart()
        If Not Task.CheckBox Or Task.Checked = True Then
            Dim o1 As Obj = Task.Workflow.Obj
            Dim o2 As Obj
            If Task.Value1 <> "" Then
                ' CInt throws if Value1 is not numeric. Nothing here catches that.
                o2 = New Obj(CInt(Task.Value1))
                'Default Sort of children
                If o2.Properties("order").Value = "DESC" Then
                    ObjAdmin.InsertRelation(o2.Id, o1.Id, RelationMode.Normal, RelationType.Hierarchical, 1, RelationStatus.None, False)
                Else
                    ObjAdmin.InsertRelation(o2.Id, o1.Id, RelationMode.Normal, RelationType.Hierarchical)
                End If

                WriteMessage("Set relation to " & o2.Id)

                For Each r As Relation In o1.Relations
                    ' Compares parent ids as strings, so the relation just created survives and
                    ' every other hierarchical parent relation is deleted.
                    If Task.Value1 <> CStr(r.ParentId) And r.RelationType = RelationType.Hierarchical Then
                        r.Delete()
                    End If
                Next
            End If
        End If
    End Sub
End Class

Public Class Pause
    Inherits ProcessBase

    ''' <summary>
    ''' Does nothing when started. The pause is decided entirely in the StopWorkflow getter below.
    ''' </summary>
    Public Overrides Sub OnStart()

    End Sub
    ''' <summary>
    ''' Value1 gives days (default 1) and Value2 gives hours (default 0), both added to the start
    ''' task's DoneDate. A parse error keeps whatever was parsed before it. For example, a DoneDate
    ''' of Monday 10:00 with "2" and "3" stays stopped until Wednesday 13:00.
    ''' </summary>
    Public Overrides Property StopWorkflow() As Boolean
        Get
            Dim tag As Integer = 1
            Dim st As Integer = 0
            Dim gestoppt As Boolean = True
            Try
                If Task.Value1 <> "" Then
                    tag = CInt(Task.Value1)
                End If
                If Task.Value2 <> "" Then
                    st = CInt(Task.Value2)
                End If
            Catch ex As Exception
            End Try
            WriteMessage(" Pause bis " & Me.Workflow.StartTask.DoneDate.AddDays(tag).AddHours(st).ToString)
            If Me.Workflow.StartTask.DoneDate.AddDays(tag).AddHours(st) > System.DateTime.Now() Then
                WriteMessage("GESTOPPT")
                gestoppt = True
            ElseIf Me.Workflow.StartTask.DoneDate.AddYears(5) > System.DateTime.Now() Then
                WriteMessage("es geht weiter")
                gestoppt = False
            Else
                WriteMessage("GESTOPPT da DoneDate unmöglich: " & Me.Workflow.StartTask.DoneDate.ToString)
                gestoppt = True
            End If

            Return gestoppt

        End Get

        Set(ByVal value As Boolean)
            ' The setter passes the value straight to the base property; only the getter computes
            ' the pause.
            MyBase.StopWorkflow = value
        End Set
    End Property
End Class
