' Copies the values posted by the container editor's form back onto the container's question and
' answer objects, keyed by field names built from the container id and question id. SaveQuestions
' handles form-style containers: captions and types for every posted question, type-specific
' settings only for the question marked active, and the mail settings of the first parent Sendmail
' object when isForm is set. SaveSurveyQuestions handles survey containers: question numbers,
' question types split from a "type;multiple" pair, matrix grouping through the MatrixId property,
' and answer details for the active answer. Both read the current HttpContext request directly and
' assume that the related fields of one question are posted together.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports HTMLEditor
Imports System.Web.HttpContext
Imports System.Net.Mail.MailMessage
Imports Renmenex.ContentUpdate.Components
Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling
Imports Renmenex.Contact.Components.Utility
Imports Renmenex.Contact
Imports Renmenex.Contact.Components
Imports Renmenex.ContentUpdate.UI.Utils
Imports System.Linq

Partial Public Class ContainerEditor
    Inherits WebControl

    ''' <summary>
    ''' Walks every question of mContainer and overwrites its properties from the posted form,
    ''' keeping stored values only where a field is absent or a check below skips it.
    ''' </summary>
    Public Sub SaveQuestions()
        Dim OneQuestion As Question
        For Each OneQuestion In mContainer.Questions
            ' Prefix for every per-question field name: container 12 and question 345 give
            ' "CT12QId345", and suffixes such as "QuestionType" or "Pos" are appended to it.
            Dim FieldId As String = "CT" & mContainer.Id & "QId" & OneQuestion.Id
            Dim QuestionCaption As String
            ' A question whose caption field was not posted is left unchanged, including its type
            ' and answers.
            If (Not HttpContext.Current.Request.Form(FieldId) Is Nothing) Then
                QuestionCaption = EditorReplaceUmlaut(HttpContext.Current.Request.Form(FieldId))
                OneQuestion.Properties("value").Value = QuestionCaption
                OneQuestion.Properties("QuestionType").Value = HttpContext.Current.Request.Form(FieldId & "QuestionType")
                ' Only objects whose ObjName contains "FormField" are renamed, and only with a
                ' non-empty caption; a 26-character caption is cut to its first 20 characters
                ' before it becomes the name.
                If QuestionCaption <> "" And OneQuestion.ObjName.IndexOf("FormField") > -1 Then
                    ' Let the name field of formfields just gain 20 chars length. The name has to fit in the database with other datarows
                    If QuestionCaption.Length > 20 Then
                        QuestionCaption = QuestionCaption.Substring(0, 20)
                    End If
                    OneQuestion.ObjName = QuestionCaption
                End If
                Dim eventName As String = Current.Request.Form("Event")
                ' Detail settings are written only for the question named in "ActiveQuestion". A
                ' non-8 type qualifies when its Name field was posted, while type "8" qualifies on
                ' a Save or SaveClose event, compared case-insensitively. The type tested here is
                ' the posted one, because QuestionType was just overwritten above.
                If (HttpContext.Current.Request.Form("ActiveQuestion") = CStr(OneQuestion.Id) And (Not HttpContext.Current.Request.Form(FieldId & "Name") Is Nothing Or (OneQuestion.Properties("QuestionType").Value = "8" AndAlso (eventName.Equals("SaveClose", StringComparison.OrdinalIgnoreCase) OrElse eventName.Equals("Save", StringComparison.OrdinalIgnoreCase))))) Then
                    ' Type "8" has no caption, length, message or placeholder fields, so its
                    ' stored values for these are kept.
                    If (OneQuestion.Properties("QuestionType").Value <> "8") Then
                        OneQuestion.Caption = HttpContext.Current.Request.Form(FieldId & "Name")
                        OneQuestion.Properties("MaxLength").Value = HttpContext.Current.Request.Form(FieldId & "MaxLength")
                        OneQuestion.Properties("ValidationMessage").Value = HttpContext.Current.Request.Form(FieldId & "ValidationMessage")
                        OneQuestion.Properties("Placeholder").Value = HttpContext.Current.Request.Form(FieldId & "Placeholder")
                    End If
                    ' In VB a missing field compares equal to "", so an absent or empty Pos leaves
                    ' the question's position within this container unchanged.
                    If (HttpContext.Current.Request.Form(FieldId & "Pos") <> "") Then OneQuestion.GetRelationTo(mContainer.Id).Position = HttpContext.Current.Request.Form(FieldId & "Pos")
                    Select Case OneQuestion.Properties("QuestionType").Value
                        Case "1"
                            ' Text box size is kept on the answer at index 1 of the question, not
                            ' on the question itself.
                            OneQuestion.Answers(1).Properties("Rows").Value = HttpContext.Current.Request.Form(FieldId & "Rows")
                            OneQuestion.Answers(1).Properties("Cols").Value = HttpContext.Current.Request.Form(FieldId & "Cols")
                            OneQuestion.Properties("MultipleAnswer").Value = ""
                            Dim CheckBoxesValue As String = ""
                            ' Validate is stored as a required marker followed by the posted rule
                            ' list: a checked box with Validate "Email" gives
                            ' "RequiredTextbox;Email", an unchecked one gives "None;Email".
                            If HttpContext.Current.Request(FieldId & "ValidateTextBox") = "RequiredTextbox" Then
                                CheckBoxesValue = "RequiredTextbox;"
                            Else
                                CheckBoxesValue = "None;"
                            End If
                            OneQuestion.Properties("Validate").Value = CheckBoxesValue & HttpContext.Current.Request.Form(FieldId & "Validate")
                        ' Same as type "1" except that only the column count is stored.
                        Case "4"
                            OneQuestion.Answers(1).Properties("Cols").Value = HttpContext.Current.Request.Form(FieldId & "Cols")
                            OneQuestion.Properties("MultipleAnswer").Value = ""
                            Dim CheckBoxesValue As String = ""
                            If HttpContext.Current.Request(FieldId & "ValidateTextBox") = "RequiredTextbox" Then
                                CheckBoxesValue = "RequiredTextbox;"
                            Else
                                CheckBoxesValue = "None;"
                            End If
                            OneQuestion.Properties("Validate").Value = CheckBoxesValue & HttpContext.Current.Request.Form(FieldId & "Validate")
                        ' Choice question: Validate holds "Boxes" when the checkbox was posted
                        ' with that value, otherwise it is empty.
                        Case "0"
                            Dim CheckBoxesValue As String = ""
                            If HttpContext.Current.Request(FieldId & "ValidateCheckBox") = "Boxes" Then
                                CheckBoxesValue = "Boxes"
                            End If
                            OneQuestion.Properties("Validate").Value = CheckBoxesValue
                            OneQuestion.Properties("QuestionDesign").Value = HttpContext.Current.Request.Form(FieldId & "QuestionDesign")
                            ' MultipleAnswer is normalised to "1" or "", so any other posted value
                            ' switches multiple answers off.
                            If HttpContext.Current.Request(FieldId & "MultipleAnswer") = "1" Then
                                OneQuestion.Properties("MultipleAnswer").Value = "1"
                            Else
                                OneQuestion.Properties("MultipleAnswer").Value = ""
                            End If
                            OneQuestion.Properties("DetailQuestion").Value = HttpContext.Current.Request(FieldId & "DetailQuestion")
                            Dim WorkAnswer As Answer
                            ' Every answer's Checked flag comes from the "BId<answerId>" field and
                            ' is Nothing when that field was not posted.
                            For Each WorkAnswer In OneQuestion.Answers
                                WorkAnswer.Properties("Checked").Value = HttpContext.Current.Request(FieldId & "BId" & WorkAnswer.Id)
                                If OneQuestion.Properties("DetailQuestion").Value = "1" Then
                                    ' With DetailQuestion "1", the answer's value is replaced by
                                    ' the posted caption only when
                                    ' CheckSameValueCaptionBeforeChanged returns True for the old
                                    ' value and caption; otherwise the stored value is kept and
                                    ' only the caption changes.
                                    If CheckSameValueCaptionBeforeChanged(WorkAnswer.Value, WorkAnswer.Caption) Then
                                        WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                    End If
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                Else
                                    ' Without detail mode, value and caption come from separate
                                    ' fields, "AId<answerId>" and "AId<answerId>Caption".
                                    WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id)
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                End If
                            Next

                        ' Drop-down question: Validate is "EmptyText;" or empty, and
                        ' QuestionDesign and MultipleAnswer are not written, so their stored
                        ' values stay.
                        Case "2"
                            Dim SelectValue As String = ""
                            If HttpContext.Current.Request(FieldId & "ValidateDropDown") = "EmptyText" Then
                                SelectValue = "EmptyText;"
                            End If
                            OneQuestion.Properties("Validate").Value = SelectValue

                            OneQuestion.Properties("DetailQuestion").Value = HttpContext.Current.Request(FieldId & "DetailQuestion")
                            Dim WorkAnswer As Answer
                            For Each WorkAnswer In OneQuestion.Answers
                                WorkAnswer.Properties("Checked").Value = HttpContext.Current.Request(FieldId & "BId" & WorkAnswer.Id)
                                If OneQuestion.Properties("DetailQuestion").Value = "1" Then
                                    If CheckSameValueCaptionBeforeChanged(WorkAnswer.Value, WorkAnswer.Caption) Then
                                        WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                    End If
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                Else
                                    WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id)
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                End If
                            Next
                        Case "3"
                            ' Type "3" stores only the value of the answer at index 1.
                            OneQuestion.Answers(1).Value = HttpContext.Current.Request(FieldId & "AId" & OneQuestion.Answers(1).Id)
                        ' Handled like type "0", but each answer also gets TextAnswer from its
                        ' "AId<answerId>Email" field.
                        Case "5"
                            Dim CheckBoxesValue As String = ""
                            If HttpContext.Current.Request(FieldId & "ValidateCheckBox") = "Boxes" Then
                                CheckBoxesValue = "Boxes"
                            End If
                            OneQuestion.Properties("Validate").Value = CheckBoxesValue
                            OneQuestion.Properties("QuestionDesign").Value = HttpContext.Current.Request.Form(FieldId & "QuestionDesign")
                            If HttpContext.Current.Request(FieldId & "MultipleAnswer") = "1" Then
                                OneQuestion.Properties("MultipleAnswer").Value = "1"
                            Else
                                OneQuestion.Properties("MultipleAnswer").Value = ""
                            End If
                            OneQuestion.Properties("DetailQuestion").Value = HttpContext.Current.Request(FieldId & "DetailQuestion")
                            Dim WorkAnswer As Answer
                            For Each WorkAnswer In OneQuestion.Answers
                                WorkAnswer.Properties("Checked").Value = HttpContext.Current.Request(FieldId & "BId" & WorkAnswer.Id)
                                WorkAnswer.Properties("TextAnswer").Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Email")
                                If OneQuestion.Properties("DetailQuestion").Value = "1" Then
                                    If CheckSameValueCaptionBeforeChanged(WorkAnswer.Value, WorkAnswer.Caption) Then
                                        WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                    End If
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                Else
                                    WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id)
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                End If
                            Next

                        ' Handled like type "2", but each answer also gets TextAnswer from its
                        ' "Email" field.
                        Case "6"
                            Dim SelectValue As String = ""
                            If HttpContext.Current.Request(FieldId & "ValidateDropDown") = "EmptyText" Then
                                SelectValue = "EmptyText;"
                            End If
                            OneQuestion.Properties("Validate").Value = SelectValue

                            OneQuestion.Properties("DetailQuestion").Value = HttpContext.Current.Request(FieldId & "DetailQuestion")
                            Dim WorkAnswer As Answer
                            For Each WorkAnswer In OneQuestion.Answers
                                WorkAnswer.Properties("Checked").Value = HttpContext.Current.Request(FieldId & "BId" & WorkAnswer.Id)
                                WorkAnswer.Properties("TextAnswer").Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Email")
                                If OneQuestion.Properties("DetailQuestion").Value = "1" Then
                                    If CheckSameValueCaptionBeforeChanged(WorkAnswer.Value, WorkAnswer.Caption) Then
                                        WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                    End If
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                Else
                                    WorkAnswer.Value = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id)
                                    WorkAnswer.Caption = HttpContext.Current.Request(FieldId & "AId" & WorkAnswer.Id & "Caption")
                                End If
                            Next
                        Case "7"
                            OneQuestion.Answers(1).Properties("Rows").Value = HttpContext.Current.Request.Form(FieldId & "Rows")
                            OneQuestion.Answers(1).Properties("Cols").Value = HttpContext.Current.Request.Form(FieldId & "Cols")
                            OneQuestion.Properties("MultipleAnswer").Value = ""
                            ' Type "7" is always required: the "RequiredTextbox;" prefix is set
                            ' whatever the checkbox holds, and the posted rules follow it.
                            Dim CheckBoxesValue As String = "RequiredTextbox;"
                            OneQuestion.Properties("Validate").Value = CheckBoxesValue & HttpContext.Current.Request.Form(FieldId & "Validate")
                        Case "8"
                            ' Spacing and title format for type "8" are stored on the answer at
                            ' index 1.
                            OneQuestion.Answers(1).Properties("Top-DistanceInPixels").Value = HttpContext.Current.Request.Form(FieldId & "TopDistanceInPixels")
                            OneQuestion.Answers(1).Properties("Bottom-DistanceInPixels").Value = HttpContext.Current.Request.Form(FieldId & "BottomDistanceInPixels")
                            OneQuestion.Answers(1).Properties("FormatTitle").Value = HttpContext.Current.Request.Form(FieldId & "FormatTitle")
                        Case Else
                    End Select
                ElseIf OneQuestion.Properties("QuestionType").Value = "7" Then
                    ' A type "7" question that does not take the detail branch gets Validate reset
                    ' to "RequiredTextbox", with no semicolon and no further rules.
                    OneQuestion.Properties("Validate").Value = "RequiredTextbox"
                End If
            End If
        Next
        If isForm Then
            ' Mail settings belong to the parent Sendmail objects of the container. Only the first
            ' one is updated, and nothing happens when there is none.
            Dim sendMail As Objects = mContainer.GetParentObjects(ObjectTypes.Sendmail)
            If (Not sendMail Is Nothing AndAlso sendMail.Count > 0) Then
                With sendMail.Item(1)
                    ' The mail object takes the container's language so that the values below are
                    ' written for that language.
                    .LanguageCode = mContainer.LanguageCode
                    ' Each box is applied only when present in the request, so absent boxes keep
                    ' their stored values, while a posted empty box clears the setting.
                    If (Not HttpContext.Current.Request("FormSenderBox") Is Nothing) Then .Properties("Sender").Value = HttpContext.Current.Request("FormSenderBox")
                    If (Not HttpContext.Current.Request("FormRecipientBox") Is Nothing) Then .Properties("Recipient").Value = HttpContext.Current.Request("FormRecipientBox")
                    If (Not HttpContext.Current.Request("FormSubjectBox") Is Nothing) Then .Properties("Subject").Value = HttpContext.Current.Request("FormSubjectBox")
                    If (Not HttpContext.Current.Request("FormButtonBox") Is Nothing) Then .Properties("ButtonLabelling").Value = HttpContext.Current.Request("FormButtonBox")
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Survey variant of the save. saveFromQuestionDetail marks a post from the question detail
    ''' view, where fields that were not posted keep their stored values instead of being cleared.
    ''' </summary>
    Public Sub SaveSurveyQuestions(Optional saveFromQuestionDetail As Boolean = False)
        Dim OneQuestion As Question
        For Each OneQuestion In mContainer.Questions
            Dim FieldId As String = "CT" & mContainer.Id & "QId" & OneQuestion.Id
            ' A non-empty QuestionNumber is stored, and for a matrix question it is spread to the
            ' other rows of the same matrix.
            If (HttpContext.Current.Request.Form(FieldId & "QuestionNumber") <> "") Then
                Dim aWorkQuestion As Question
                OneQuestion.Properties("QuestionNumber").Value = HttpContext.Current.Request.Form(FieldId & "QuestionNumber")
                ' This checks the type stored before this post, because the posted type is applied
                ' further down.
                If OneQuestion.Properties("QuestionType").Value = "5" And (OneQuestion.Properties("QuestionNumber").Value <> "") Then
                    For Each aWorkQuestion In mContainer.Questions
                        ' Every question with the same MatrixId, this one included, takes the
                        ' number and the caption as stored at this point, before this question's
                        ' posted caption is applied below.
                        If (aWorkQuestion.Properties("MatrixId").Value = OneQuestion.Properties("MatrixId").Value) Then
                            aWorkQuestion.Properties("QuestionNumber").Value = OneQuestion.Properties("QuestionNumber").Value
                            aWorkQuestion.Properties("value").Value = OneQuestion.Properties("value").Value
                        End If
                    Next
                End If
            End If
            ' DetailQuestion is rewritten for every question on every call, and becomes Nothing
            ' when its field was not posted.
            OneQuestion.Properties("DetailQuestion").Value = HttpContext.Current.Request.Form(FieldId & "DetailQuestion")
            Dim QuestionCaption As String
            If (Not HttpContext.Current.Request.Form(FieldId) Is Nothing) Then
                ' Appending "" turns a Nothing value into an empty string before CleanUp runs.
                QuestionCaption = CleanUp(HttpContext.Current.Request.Form(FieldId) & "")
                OneQuestion.Properties("value").Value = QuestionCaption
                ' The type field carries the type and the multiple-answer flag separated by ";",
                ' so "5;1" gives type "5" and MultipleAnswer "1". The posted value must contain
                ' the separator for the second element to exist.
                Dim arr() As String = HttpContext.Current.Request.Form(FieldId & "QuestionType").Split(";".ToCharArray)
                Dim aQuestionType = arr(0)
                Dim aMultipleAnswer = arr(1)
                ' Non-matrix questions lose their matrix data. A matrix question without a
                ' MatrixId becomes its own anchor, so question 40 gets MatrixId "40".
                If (aQuestionType <> "5") Then
                    OneQuestion.Properties("MatrixId").Value = ""
                    OneQuestion.Properties("MatrixRow").Value = ""
                Else
                    If (OneQuestion.Properties("MatrixId").Value = "") Then OneQuestion.Properties("MatrixId").Value = OneQuestion.Id
                End If
                OneQuestion.Properties("QuestionType").Value = aQuestionType
                OneQuestion.Properties("MultipleAnswer").Value = aMultipleAnswer
                Dim WorkAnswer As Answer
                For Each WorkAnswer In OneQuestion.Answers
                    ' Answer fields are named only "Id" plus the answer id, without the container
                    ' or question prefix.
                    Dim WorkId As String = "Id" & WorkAnswer.Id
                    ' Every answer's value is overwritten, and becomes Nothing when its field is
                    ' missing.
                    WorkAnswer.Value = HttpContext.Current.Request.Form(WorkId)

                    ' Both sides depend on whether Event is "AnswerDetail", so at most one can be
                    ' true and the Xor acts as an Or. Event "AnswerDetail" with
                    ' PreviousActiveAnswer "17" saves answer 17's details; Event "Save" with
                    ' ActiveAnswer "17" also saves answer 17.
                    If (HttpContext.Current.Request.Form("Event") = "AnswerDetail" AndAlso HttpContext.Current.Request.Form("PreviousActiveAnswer") = CStr(WorkAnswer.Id)) Xor (HttpContext.Current.Request.Form("ActiveAnswer") = CStr(WorkAnswer.Id) And Not HttpContext.Current.Request.Form("Event") = "AnswerDetail") Then
                        ' Unlike the question position, the answer position is written without an
                        ' empty check.
                        WorkAnswer.GetRelationTo(OneQuestion.Id).Position = HttpContext.Current.Request.Form(WorkId & "Pos")
                        WorkAnswer.Properties("Points").Value = HttpContext.Current.Request.Form(WorkId & "Points")
                        WorkAnswer.Properties("TextAnswer").Value = HttpContext.Current.Request.Form(WorkId & "TextAnswer")
                        WorkAnswer.Properties("GOTOQuestion").Value = HttpContext.Current.Request.Form(WorkId & "GOTOQuestion")
                        WorkAnswer.Properties("GOTOText").Value = HttpContext.Current.Request.Form(WorkId & "GOTOText")
                        WorkAnswer.Properties("MaxLength").Value = HttpContext.Current.Request.Form(WorkId & "MaxLength")
                    End If
                    ' Answers of matrix questions are also passed to SaveMatrixAnswer, together
                    ' with the container's full question list.
                    If (OneQuestion.Properties("MatrixId").Value <> "") Then SaveMatrixAnswer(mContainer.Questions, OneQuestion, WorkAnswer.Id, WorkAnswer.Value)
                Next
                ' Layout, validation and required settings are saved only for the question open in
                ' the modal.
                If HttpContext.Current.Request.Form("ActiveQuestion") = CStr(OneQuestion.Id) Then
                    ' Just in the modal the position of question just saves after change
                    If (HttpContext.Current.Request.Form(FieldId & "Pos") <> "") Then OneQuestion.GetRelationTo(mContainer.Id).Position = HttpContext.Current.Request.Form(FieldId & "Pos")
                    ' Field type "1" switches to the rich editor at 100 rows and 425 columns. Any
                    ' other non-empty value gives a plain field with 68 columns and empty rows,
                    ' and an empty value changes nothing.
                    If (HttpContext.Current.Request.Form(FieldId & "QuestionFieldType") <> "") Then
                        If HttpContext.Current.Request.Form(FieldId & "QuestionFieldType") = "1" Then
                            OneQuestion.Properties("wysiwyg").Value = "1"
                            OneQuestion.Properties("Rows").Value = "100"
                            OneQuestion.Properties("Cols").Value = "425"
                        Else
                            OneQuestion.Properties("wysiwyg").Value = ""
                            OneQuestion.Properties("Rows").Value = ""
                            OneQuestion.Properties("Cols").Value = "68"
                        End If
                    End If


                    Select Case OneQuestion.Properties("QuestionType").Value
                        Case "0"
                            OneQuestion.Properties("QuestionDesign").Value = HttpContext.Current.Request.Form(FieldId & "QuestionDesign")
                        Case "1"
                            ' Answer Values
                            OneQuestion.Properties("Validate").Value = HttpContext.Current.Request(FieldId & "Validate")
                            ' Not negates only the comparison. Rows and Cols are rewritten unless
                            ' the post comes from the detail view with neither field present. If
                            ' only one of them was posted, the other becomes Nothing on every
                            ' answer.
                            If Not (saveFromQuestionDetail = True) Or (Not IsNothing(HttpContext.Current.Request.Form(FieldId & "Rows")) Or Not IsNothing(HttpContext.Current.Request.Form(FieldId & "Cols"))) Then
                                Dim RowsAnswer As Answer
                                ' All answers of the question get the same size.
                                For Each RowsAnswer In OneQuestion.Answers
                                    RowsAnswer.Properties("Rows").Value = HttpContext.Current.Request.Form(FieldId & "Rows")
                                    RowsAnswer.Properties("Cols").Value = HttpContext.Current.Request.Form(FieldId & "Cols")
                                Next
                            End If
                    End Select
                    ' From the full editor, an absent AnswerRequired field clears the flag, which
                    ' matches a checkbox that the browser does not post when unchecked. From the
                    ' detail view, the flag changes only when its field was posted.
                    If Not (saveFromQuestionDetail = True) Or Not IsNothing(HttpContext.Current.Request.Form(FieldId & "AnswerRequired")) Then
                        If (HttpContext.Current.Request.Form(FieldId & "AnswerRequired") <> "") Then
                            OneQuestion.Properties("AnswerRequired").Value = HttpContext.Current.Request.Form(FieldId & "AnswerRequired")
                        Else
                            OneQuestion.Properties("AnswerRequired").Value = ""
                        End If
                    End If
                    ' SkipValidationError follows the same rule as AnswerRequired.
                    If Not (saveFromQuestionDetail = True) Or Not IsNothing(HttpContext.Current.Request.Form(FieldId & "SkipValidationError")) Then
                        If (HttpContext.Current.Request.Form(FieldId & "SkipValidationError") <> "") Then
                            OneQuestion.Properties("SkipValidationError").Value = HttpContext.Current.Request.Form(FieldId & "SkipValidationError")
                        Else
                            OneQuestion.Properties("SkipValidationError").Value = ""
                        End If
                    End If
                Else
                    If (HttpContext.Current.Request.Form("ActiveQuestion") = CStr(OneQuestion.Id)) Then
                        If (HttpContext.Current.Request.Form(FieldId & "AnswerRequired") <> "") Then
                            OneQuestion.Properties("AnswerRequired").Value = HttpContext.Current.Request.Form(FieldId & "AnswerRequired")
                        Else
                            OneQuestion.Properties("AnswerRequired").Value = ""
                        End If
                    End If
                End If
            Else
                ' Without a posted caption, the active question still gets AnswerRequired updated
                ' on Save or SaveClose. Here the Event names are compared case-sensitively.
                If (HttpContext.Current.Request.Form("ActiveQuestion") = CStr(OneQuestion.Id)) Then
                    If (HttpContext.Current.Request.Form("Event") = "Save" Or HttpContext.Current.Request.Form("Event") = "SaveClose") Then
                        If (HttpContext.Current.Request.Form(FieldId & "AnswerRequired") <> "") Then
                            OneQuestion.Properties("AnswerRequired").Value = HttpContext.Current.Request.Form(FieldId & "AnswerRequired")
                        Else
                            OneQuestion.Properties("AnswerRequired").Value = ""
                        End If
                    End If
                End If
            End If
        Next
    End Sub

End Class
