Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.Labelling
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.Mail
Imports System.Net.Mail

Partial Public Class ContainerEditor
    Inherits System.Web.UI.WebControls.WebControl

    Public Sub QuestionList(ByVal questions As Questions, ByVal writer As HtmlTextWriter)

        ' The writer is checked before the questions, so a call with both arguments Nothing
        ' reports "writer". Both checks run before any markup is written, so a failed call leaves
        ' nothing half-rendered in the output.
        If writer Is Nothing Then Throw New ArgumentNullException("writer")
        If questions Is Nothing Then Throw New ArgumentNullException("questions")

        ' This opening cell spans two columns and is closed at the end of the method. The caller
        ' must therefore call this while a table is open in the output.
        writer.Write("<tr><td colspan=""2"">")
        writer.Write("<fieldset class=""FormProperties"">")
        writer.Write("<legend>" & CULabelling.getString("FormfieldsLabel") & "</legend>")
        ' Echoing the posted ActiveQuestion back into the form keeps the same question's detail
        ' panel open on the next postback. HtmlEncode keeps quotes or angle brackets in the
        ' request value from ending the attribute early.
        writer.Write("<input type=""hidden"" name=""ActiveQuestion"" value=""" & HttpUtility.HtmlEncode(HttpContext.Current.Request.Item("ActiveQuestion")) & """ />") ' für dynamisches form feld editing als hidden field anzeigen welche frage momentan bearbeitet wird
        ' ActiveAnswer and PreviousActiveAnswer start empty on every render, so no answer
        ' selection carries over from one request to the next through these fields.
        writer.Write("<input type=""hidden"" name=""ActiveAnswer"" value="""" />")
        writer.Write("<input type=""hidden"" name=""PreviousActiveAnswer"" value="""" />")

        ' Everything up to the matching closing tag after the loop is one list item per question.
        ' When a question is active, a second list item holds its detail panel.
        writer.Write("<ul>") 'start form fields

        'Display a header for field name and field type
        writer.Write("<li><label>" & CULabelling.getString("FieldlabelLabel") & "</label><label>" & CULabelling.getString("FieldTypeLabel") & "</label></li>")

        ' The prefix built in the loop makes every posted field name unique per container and
        ' question. For example, container Id 12 and question Id 7 give "CT12QId7", so the type
        ' select posts as "CT12QId7QuestionType".
        Dim selectID As String

        ' Questions are written in the collection's enumeration order. The Position value shown in
        ' a detail panel does not reorder them here.
        For Each q As Question In questions

            selectID = "CT" & mContainer.Id & "QId" & q.Id

            ' An empty Cols property is set to "30" on the question object before anything for
            ' that question is written. Later reads of Cols during this request therefore see 30
            ' instead of an empty string.
            If q.Properties("Cols").Value = "" Then
                q.Properties("Cols").Value = "30"
            End If
            writer.Write("<li>") ' start formfield
            ' Every occurrence of "Id" followed by the question Id in the MaskBox markup is
            ' replaced by the full prefix. For example, with question 7 in container 12, "Id7"
            ' becomes "CT12QId7", so its field names match the other inputs of this question.
            writer.Write(q.MaskBox.Replace("Id" & q.Id, selectID))

            ' The type codes are 1 text box, 8 text only, 0 checkbox, 2 dropdown, 3 hidden, 4
            ' date, 5 topic, 6 topic list and 7 captcha. The Select Case for the detail panel
            ' branches on these same strings. The options are listed in display order, not in
            ' numeric order.
            writer.Write("<select name=""" & selectID & "QuestionType"" >")
            writer.Write(MakeOption(CULabelling.getString("TextBoxLabel"), "1", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("Text-Only"), "8", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("CheckboxLabel"), "0", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("DropdownListLabel"), "2", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("HiddenLabel"), "3", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("DateLabel"), "4", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("FF_Topic"), "5", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("FF_TopicList"), "6", q.Properties("QuestionType").Value))
            writer.Write(MakeOption(CULabelling.getString("FF_Captcha"), "7", q.Properties("QuestionType").Value))
            writer.Write("</select>")
            ' This is a submit button, so after questionDetail runs with this question's Id the
            ' whole form posts back.
            writer.Write(" <input type=""submit"" name=""button"" OnClick=""questionDetail(" & q.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ class=""button"" />")
            ' Request.Item returns Nothing when no ActiveQuestion was posted. In VB string
            ' comparison Nothing equals "", so it never matches a numeric Id and no delete button
            ' appears.
            If HttpContext.Current.Request.Item("ActiveQuestion") = CStr(q.Id) Then
                writer.Write(" <input type=""button"" name=""Delete"" OnClick=""sendButton('DeleteQuestion',this)"" value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /> ")
            End If

            ' The information text is trimmed only for the emptiness test. When it has content, it
            ' is written out untrimmed.
            Dim information As String = q.Properties("Information").Value

            If information.Trim() <> String.Empty Then
                writer.Write("<div class=""FieldInfo"">" & information & "</div>")
            End If

            ' The line break after each field only formats the page source. It has no effect on
            ' the rendered layout.
            writer.Write("</li>" & vbNewLine) ' end of formfield

            ' This is the same active-question test used for the delete button. When it holds, the
            ' detail panel is a separate list item placed right after the field's own item.
            If HttpContext.Current.Request.Item("ActiveQuestion") = CStr(q.Id) Then

                writer.Write("<li class=""detail""><ul>")

                selectID = "CT" & mContainer.Id & "QId" & q.Id
                'detail fields codes
                If q.Properties("QuestionType").Value <> "8" Then
                    ' Name and placeholder are written only for types other than 8, because
                    ' text-only fields have neither. Only the caption is HtmlEncoded here; the
                    ' labels and the placeholder go into the format arguments as they are.
                    writer.Write("<li><label>{0}</label><input type=""text"" class=""double"" name=""{1}Name""  value=""{2}"" /></li>", CULabelling.getString("FormFieldNameLabel"), selectID, HttpUtility.HtmlEncode(q.Caption))
                    writer.Write("<li><label>{0}</label><input type=""text"" name=""{1}Placeholder"" value=""{2}"" class=""double"" /></li>", CULabelling.getString("PlaceholderLabel"), selectID, q.Properties("Placeholder").Value)
                End If

                ' The position comes from the question's relation to this particular container. A
                ' question linked to several containers can therefore show a different position in
                ' each one.
                writer.Write("<li><label>" & CULabelling.getString("PositionLabel") & "</label><input type=""text"" size=""4"" name=""" & selectID & "Pos""  value=""" & q.GetRelationTo(mContainer.Id).Position & """  class=""xs"" /></li>")
                ' Max length and the individual validation message are also skipped for text-only
                ' fields. This is the same type-8 test as above.
                If q.Properties("QuestionType").Value <> "8" Then
                    writer.Write("<li><label>{0}</label><input type=""text"" name=""{1}MaxLength"" size=""4""  value=""{2}"" class=""xs"" /></li>", CULabelling.getString("MaxLengthLabel"), selectID, q.Properties("MaxLength").Value)

                    writer.Write("<li><label>{0}</label><textarea rows=""1"" name=""{1}ValidationMessage"" class=""triple"">{2}</textarea></li>", CULabelling.getString("IndividualValidateMessage"), selectID, q.Properties("ValidationMessage").Value)
                End If

                ' The type value picks the type-specific controls. A code that matches no case
                ' reaches Case Else, which adds nothing, so only the common fields above appear.
                Select Case q.Properties("QuestionType").Value
                    ' Text boxes read Cols and Rows from the question's answer at index 1, not
                    ' from the question itself. Cols here is the answer's own property and is
                    ' separate from the question-level default set earlier.
                    Case "1" ' text box

                        'check if in Q is a only a  textbox stored (cols & rows)

                        writer.Write("<li><label>{0}</label><input type=""text"" size=""4"" name=""{1}Cols""  value=""{2}"" class=""xs"" /></li>", CULabelling.getString("LengthLabel"), selectID, q.Answers(1).Properties("Cols").Value)
                        writer.Write("<li><label>{0}</label><input type=""text"" size=""4"" name=""{1}Rows""  value=""{2}"" class=""xs"" /></li>", CULabelling.getString("RowsLabel"), selectID, q.Answers(1).Properties("Rows").Value)
                        ' This opens a list item that holds both the mandatory checkbox and the
                        ' format select. The select's closing markup ends it.
                        writer.Write("<li><label>{0} {1}</label>", CULabelling.getString("ValidationLabel"), CULabelling.getString("MandatoryTypeLabel"))
                        Dim ValidateTextbox As String = q.Properties("Validate").Value

                        ' The field counts as mandatory when Validate contains "1" anywhere or
                        ' contains "RequiredTextbox". For example, "RequiredTextbox;Email" gives a
                        ' checked box and "Email" an unchecked one.
                        If q.Properties("Validate").Value.IndexOf("1") > -1 Or q.Properties("Validate").Value.IndexOf("RequiredTextbox") > -1 Then
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateTextBox"" value=""RequiredTextbox"" checked=""checked"" class=""checkbox"" />")
                        Else
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateTextBox"" value=""RequiredTextbox"" class=""checkbox"" />")
                        End If

                        Dim validatetxt As String = q.Properties("Validate").Value
                        ' The mandatory markers are stripped so that what remains matches a format
                        ' option value. "1;2" is removed before "1;" so that it does not leave a
                        ' stray "2". For example, "RequiredTextbox;Email" becomes "Email", and
                        ' "1;Digits" becomes "Digits".
                        validatetxt = validatetxt.Replace("1;2", "").Replace("1;", "").Replace("1", "").Replace("EmptyText", "").Replace("None;", "").Replace("RequiredTextbox;", "")
                        ' The format choice posts as "Validate" and the mandatory flag posts as
                        ' "ValidateTextBox". They are two separate form fields.
                        writer.Write("<Select Name=""" & selectID & "Validate"" class=""m"" >")
                        writer.Write(MakeOption(CULabelling.getString("NoneLabel"), "EmptyText", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("EMailAddressLabel"), "Email", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("DigitsLabel"), "Digits", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("IntegersLabel"), "Integers", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("DecimalLabel"), "Decimal", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("PhoneLabel"), "Phone", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("CurrencyLabel"), "Currency", validatetxt))

                        writer.Write("</Select></li>")

                    ' Date fields reuse the text-box controls but offer only a length (Cols, no
                    ' Rows). Their format choices are limited to none or date.
                    Case "4" ' date
                        writer.Write("<li><label>" & CULabelling.getString("LengthLabel") & "</label><input type=""text"" size=""4"" name=""" & selectID & "Cols""  value=""" & q.Answers(1).Properties("Cols").Value & """ class=""xs"" /></li>")

                        writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryTypeLabel") & "</label>")
                        Dim ValidateTextbox As String = q.Properties("Validate").Value
                        ' This uses the same mandatory test and marker stripping as the text-box
                        ' case, so the same stored Validate strings produce the same checkbox
                        ' state.
                        If q.Properties("Validate").Value.IndexOf("1") > -1 Or q.Properties("Validate").Value.IndexOf("RequiredTextbox") > -1 Then
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateTextBox"" value=""RequiredTextbox"" checked=""checked"" class=""checkbox"" />")
                        Else
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateTextBox"" value=""RequiredTextbox"" class=""checkbox"" />")
                        End If
                        Dim validatetxt As String = q.Properties("Validate").Value
                        validatetxt = validatetxt.Replace("1;2", "").Replace("1;", "").Replace("1", "").Replace("EmptyText", "").Replace("None;", "").Replace("RequiredTextbox;", "")
                        writer.Write("<Select Name=""" & selectID & "Validate"" class=""m"" >")
                        writer.Write(MakeOption(CULabelling.getString("NoneLabel"), "EmptyText", validatetxt))
                        writer.Write(MakeOption(CULabelling.getString("DateLabel"), "Date", validatetxt))
                        writer.Write("</Select></li>")

                    ' For checkbox questions the mandatory flag posts the value "Boxes" under
                    ' "ValidateCheckBox". A stored Validate containing "Boxes" or "1" shows it
                    ' checked.
                    Case "0" ' checkbox
                        writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & "(" & CULabelling.getString("MandatoryLabel") & ")" & "</label>")
                        If q.Properties("Validate").Value.IndexOf("1") > -1 Or q.Properties("Validate").Value.IndexOf("Boxes") > -1 Then
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateCheckBox"" value=""Boxes"" checked=""checked"" class=""checkbox"" />")
                        Else
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateCheckBox"" value=""Boxes"" class=""checkbox"" />")
                        End If
                        writer.Write("</li>")

                        writer.Write("<li><label>" & CULabelling.getString("QuestionDesignLabel") & ":</label>")
                        writer.Write("<Select Name=""" & selectID & "QuestionDesign"" class=""m"" >")

                        ' The design codes are "2" for vertical and "1" for horizontal. The
                        ' current QuestionDesign value is passed as the value to compare against.
                        writer.Write(MakeOption(CULabelling.getString("VerticalLabel"), "2", q.Properties("QuestionDesign").Value))
                        writer.Write(MakeOption(CULabelling.getString("HorizontalLabel"), "1", q.Properties("QuestionDesign").Value))
                        writer.Write("</Select>")
                        writer.Write("</li>")

                        'write option multiple answer
                        If q.Answers.Count > 1 Then
                            ' When there is more than one answer, the multiple-answer choice is
                            ' offered as a checkbox that reflects whether MultipleAnswer is "1".
                            If q.Properties("MultipleAnswer").Value = "1" Then
                                writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & selectID & "MultipleAnswer""  value=""1"" checked=""true"" class=""checkbox"" /></li>")
                            Else
                                writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & selectID & "MultipleAnswer""  value=""1"" class=""checkbox"" /></li>")
                            End If
                        Else
                            ' With zero or one answer no checkbox is shown. This hidden field
                            ' posts MultipleAnswer "1" instead.
                            writer.Write("<input type=""hidden"" name=""" & selectID & "MultipleAnswer"" value=""1"" />")

                        End If

                        ' The detail list is closed and a second list is opened for the answer
                        ' options. The closing markup written after the Select Case ends this
                        ' second list.
                        writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label></li>")

                        ' The description-equals-value row is hidden yet pre-checked. A hidden
                        ' checked checkbox is still submitted, so DetailQuestion posts "1" unless
                        ' client script unchecks it.
                        Dim checked_v As String = "checked=""checked"""
                        Dim hide As String = "style=""display: none;"""

                        writer.Write("<li " & hide & "><label>" & CULabelling.getString("DescEqualValueLabel") & "</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""" & selectID & "DetailQuestion"" value=""1"" " & checked_v & "></li>")

                        ' The "Value" header span shares the TxtAnswerInput class and hidden style
                        ' with the per-answer value inputs below, so both are styled and addressed
                        ' by the same class.
                        writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span " & hide & " class=""TxtAnswerInput"">{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel")))

                        ' Each answer posts three fields: "BId" plus the answer Id for its checked
                        ' box, "AId" plus the Id plus "Caption" for its text, and "AId" plus the
                        ' Id for its value. For example, answer 3 of CT12QId7 gives CT12QId7BId3,
                        ' CT12QId7AId3Caption and CT12QId7AId3. An unchecked box posts nothing at
                        ' all.
                        For Each ans As Answer In q.Answers

                            writer.Write("<li><label class=""xs"">" & CULabelling.getString("CheckedLabel") & "</label>")
                            ' An answer's Checked property of "1" makes its box pre-checked. Any
                            ' other value, including empty, leaves it unchecked.
                            If ans.Properties("Checked").Value = "1" Then
                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                            Else
                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" class=""checkbox"" />")
                            End If
                            'text
                            writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Caption) & "' );"" name=""" & selectID & "AId" & ans.Id & "Caption""  value=""" & HttpUtility.HtmlEncode(ans.Caption) & """ />")

                            ' The stored value goes into the onchange call through ScriptArg,
                            ' because it sits inside a JavaScript string inside an attribute. The
                            ' value attribute itself only needs HtmlEncode.
                            writer.Write("<input type=""text"" class=""TxtAnswerInput"" " & hide & " onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Value) & "' );"" name=""" & selectID & "AId" & ans.Id & """  value=""" & HttpUtility.HtmlEncode(ans.Value) & """ />")
                            ' deleteAnswer receives the numeric answer Id directly in the script,
                            ' without quoting.
                            writer.Write("<input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & ans.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /></li>")

                        Next
                        ' Add new answer button
                        writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                        ' These scripts are written inside the active question's detail panel.
                        ' Since only the question whose Id matches ActiveQuestion gets a panel,
                        ' one active question writes them once.
                        writer.Write(Script_HideValueInput())
                        writer.Write(Script_CheckCaptionValueInput())

                    ' Dropdowns share the option editor of the checkbox type but have no design or
                    ' multiple-answer settings. Their mandatory flag posts "EmptyText" under
                    ' "ValidateDropDown".
                    Case "2" 'dropdown
                        writer.Write("<li><label>" & CULabelling.getString("ObjectNameLabel") & "</label><label>" & CULabelling.getString("ValueLabel") & "</label></li>")
                        writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryLabel") & "</label>")
                        ' Validate counts as mandatory here when it contains "1" or "EmptyText".
                        ' This differs from the text-box case, where "EmptyText" is stripped and
                        ' means no format.
                        If q.Properties("Validate").Value.IndexOf("1") > -1 Or q.Properties("Validate").Value.IndexOf("EmptyText") > -1 Then
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateDropDown""  value=""EmptyText"" checked=""checked"" class=""checkbox"" />")
                        Else
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateDropDown""  value=""EmptyText"" class=""checkbox"" />")
                        End If
                        writer.Write("</li>")
                        writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label>")

                        Dim checked_v As String = "checked=""checked"""
                        Dim hide As String = "style=""display: none;"""

                        writer.Write("<li " & hide & "><label>" & CULabelling.getString("DescEqualValueLabel") & "</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""" & selectID & "DetailQuestion"" value=""1"" " & checked_v & "></li>")

                        writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span class=""TxtAnswerInput"" " & hide & ">{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel")))

                        For Each ans As Answer In q.Answers

                            'textbox editing for each possible answer
                            writer.Write("<li><label class=""xs"">" & CULabelling.getString("CheckedLabel") & "</label>")

                            If ans.Properties("Checked").Value = "1" Then

                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                            Else
                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" class=""checkbox"" />")
                            End If

                            'text
                            writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Caption) & "' );"" name=""" & selectID & "AId" & ans.Id & "Caption""  value=""" & HttpUtility.HtmlEncode(ans.Caption) & """ /> ")

                            writer.Write("<input type=""text"" class=""TxtAnswerInput"" " & hide & "onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Value) & "' );"" name=""" & selectID & "AId" & ans.Id & """  value=""" & HttpUtility.HtmlEncode(ans.Value) & """ >")

                            'value delete button
                            writer.Write("<input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & ans.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /> </li>")
                        Next
                        ' Add new answer button
                        writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                        writer.Write(Script_HideValueInput())
                        writer.Write(Script_CheckCaptionValueInput())

                    ' A topic list is built like a dropdown. In addition, each answer gets a
                    ' send-to address row.
                    Case "6" 'FF_TopicList
                        writer.Write("<li><label>" & CULabelling.getString("ObjectNameLabel") & "</label><label>" & CULabelling.getString("ValueLabel") & "</label></li>")
                        writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryLabel") & "</label>")
                        If q.Properties("Validate").Value.IndexOf("1") > -1 Or q.Properties("Validate").Value.IndexOf("EmptyText") > -1 Then
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateDropDown""  value=""EmptyText"" checked=""checked"" class=""checkbox"" />")
                        Else
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateDropDown""  value=""EmptyText"" class=""checkbox"" />")

                        End If
                        writer.Write("</li>")
                        writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label>")

                        Dim checked_v As String = "checked=""checked"""
                        Dim hide As String = "style=""display: none;"""

                        writer.Write("<li " & hide & "><label>" & CULabelling.getString("DescEqualValueLabel") & "</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""" & selectID & "DetailQuestion"" value=""1"" " & checked_v & "></li>")

                        writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span class=""TxtAnswerInput"" " & hide & ">{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel")))

                        For Each ans As Answer In q.Answers
                            'textbox editing for each possible answer
                            writer.Write("<li><label class=""xs"">" & CULabelling.getString("CheckedLabel") & "</label>")

                            If ans.Properties("Checked").Value = "1" Then

                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                            Else
                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" class=""checkbox"" />")
                            End If
                            'text

                            writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Caption) & "' );"" name=""" & selectID & "AId" & ans.Id & "Caption""  value=""" & HttpUtility.HtmlEncode(ans.Caption) & """ /> ")

                            writer.Write("<input type=""text"" " & hide & " class=""TxtAnswerInput""  onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Value) & "' );"" name=""" & selectID & "AId" & ans.Id & """  value=""" & HttpUtility.HtmlEncode(ans.Value) & """ >")

                            'value delete button
                            writer.Write("<input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & ans.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /> </li>")
                            ' The send-to address is stored in the answer's TextAnswer property
                            ' but posts under "AId" plus the answer Id plus "Email". For example,
                            ' answer 3 posts as CT12QId7AId3Email.
                            writer.Write("<li><label style=""text-align: right;"">" & CULabelling.getString("FF_Sendto") & "</label><input type=""text"" name=""" & selectID & "AId" & ans.Id & "Email""  value=""" & HttpUtility.HtmlEncode(ans.Properties("TextAnswer").Value) & """ style=""width: 284px; margin-left: 20px;""/></li>")
                        Next
                        ' Add new answer button
                        writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                        writer.Write(Script_HideValueInput())
                        writer.Write(Script_CheckCaptionValueInput())

                    ' Hidden fields edit one value only, taken from the answer at index 1. The
                    ' input name is built from that answer's Id, not from a fixed suffix.
                    Case "3" 'Hidden

                        ' The stored value passes through UtilWysiwyg.EditorEmailDecrypt before it
                        ' is placed in the input.
                        writer.Write("<li><label>" & CULabelling.getString("ValueLabel") & " </label><input type=""text"" name=""" & selectID & "AId" & q.Answers(1).Id & """  value=""" & UtilWysiwyg.EditorEmailDecrypt(q.Answers(1).Value) & """ ></li>")

                    ' The topic type combines the checkbox type's mandatory flag, design select
                    ' and multiple-answer handling with the topic list's per-answer send-to
                    ' address.
                    Case "5" 'FF_TopicCheckbox

                        writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & "(" & CULabelling.getString("MandatoryLabel") & ")" & "</label>")
                        If q.Properties("Validate").Value.IndexOf("1") > -1 Or q.Properties("Validate").Value.IndexOf("Boxes") > -1 Then
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateCheckBox"" value=""Boxes"" checked=""checked"" class=""checkbox"" />")
                        Else
                            writer.Write("<input type=""checkbox"" name=""" & selectID & "ValidateCheckBox"" value=""Boxes"" class=""checkbox"" />")
                        End If

                        writer.Write("</li>")
                        ' set the Question Design
                        writer.Write("<li><label>" & CULabelling.getString("QuestionDesignLabel") & ":</label>")
                        writer.Write("<Select Name=""" & selectID & "QuestionDesign"" class=""m"" >")

                        writer.Write(MakeOption(CULabelling.getString("VerticalLabel"), "2", q.Properties("QuestionDesign").Value))
                        writer.Write(MakeOption(CULabelling.getString("HorizontalLabel"), "1", q.Properties("QuestionDesign").Value))
                        writer.Write("</Select>")
                        writer.Write("</li>")
                        ' end set the Question Design

                        'write option multiple answer
                        If q.Answers.Count > 1 Then
                            ' This is the same rule as the checkbox type: a real checkbox appears
                            ' only when there is more than one answer, otherwise a hidden
                            ' MultipleAnswer "1" is posted.
                            If q.Properties("MultipleAnswer").Value = "1" Then
                                writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & selectID & "MultipleAnswer""  value=""1"" checked=""true"" class=""checkbox"" /></li>")
                            Else
                                writer.Write("<li><label>" & CULabelling.getString("MultipleAnswersLabel") & "</label><input type=""checkbox"" name=""" & selectID & "MultipleAnswer""  value=""1"" class=""checkbox"" /></li>")

                            End If
                        Else
                            writer.Write("<input type=""hidden"" name=""" & selectID & "MultipleAnswer"" value=""1"" />")
                        End If

                        writer.Write("</ul><ul><li><label class=""xl"">" & CULabelling.getString("OptionsLabel") & "</label></li>")

                        Dim checked_v As String = "checked=""checked"""
                        Dim hide As String = "style=""display: none;"""

                        writer.Write("<li " & hide & "><label>" & CULabelling.getString("DescEqualValueLabel") & "</label><input onchange=""hide_TxtAnswerInput(this);"" type=""checkbox"" name=""" & selectID & "DetailQuestion"" value=""1"" " & checked_v & "></li>")

                        writer.Write(String.Format("<li><label>&nbsp;</label><span style=""width:147px; padding-left: 25px;"">{0}</span><span class=""TxtAnswerInput"" " & hide & ">{1}</span></li>", CULabelling.getString("DescriptionLabel"), CULabelling.getString("ValueLabel")))

                        For Each ans As Answer In q.Answers
                            'Answer textbox, checkbox

                            writer.Write("<li><label>" & CULabelling.getString("CheckedLabel") & "</label>")
                            If ans.Properties("Checked").Value = "1" Then
                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" checked=""true"" class=""checkbox"" />")
                            Else
                                writer.Write("<input type=""checkbox"" name=""" & selectID & "BId" & ans.Id & """  value=""1"" class=""checkbox"" />")
                            End If

                            writer.Write("<input type=""text"" class=""TxtCaptionInput"" onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Caption) & "' );"" name=""" & selectID & "AId" & ans.Id & "Caption""  value=""" & HttpUtility.HtmlEncode(ans.Caption) & """ />")

                            writer.Write("<input type=""text"" class=""TxtAnswerInput"" " & hide & " onchange=""check_TxtInputValue(this,'" & ScriptArg(ans.Value) & "' );"" name=""" & selectID & "AId" & ans.Id & """  value=""" & HttpUtility.HtmlEncode(ans.Value) & """ />")

                            writer.Write("<input type=""button"" name=""DeleteAnswer"" OnClick=""deleteAnswer(" & ans.Id & ",this)""  value=""" & CULabelling.getString("DeleteButton") & """ class=""button"" /></li>")
                            ' This posts under the same "Email" field name pattern as the topic
                            ' list, so the answer's TextAnswer is edited the same way for both
                            ' topic types.
                            writer.Write("<li><label style=""text-align: right;"">" & CULabelling.getString("FF_Sendto") & "</label><input type=""text"" name=""" & selectID & "AId" & ans.Id & "Email""  value=""" & HttpUtility.HtmlEncode(ans.Properties("TextAnswer").Value) & """ style=""width: 284px; margin-left: 20px;""/></li>")

                        Next

                        ' Add new answer button
                        writer.Write("<div class=""action""><input type=""button"" name=""AddAnswer"" OnClick=""sendButton('AddAnswer',this)""  value=""" & CULabelling.getString("AddAnswerButton") & """ /></div>")
                        writer.Write(Script_HideValueInput())
                        writer.Write(Script_CheckCaptionValueInput())

                    ' The captcha reuses the answer's Cols as the input length and its Rows as the
                    ' error page entry. Its fields post under the same "Cols" and "Rows" names as
                    ' a text box.
                    Case "7" ' captcha

                        writer.Write("<li><label>" & CULabelling.getString("LengthLabel") & "</label><input type=""text"" size=""4"" name=""" & selectID & "Cols""  value=""" & q.Answers(1).Properties("Cols").Value & """ class=""xs"" /></li>")

                        writer.Write("<li><label>" & CULabelling.getString("CaptchaErrorSite") & "</label><input type=""text"" size=""40"" name=""" & selectID & "Rows""  value=""" & q.Answers(1).Properties("Rows").Value & """ /></li>")
                        ' The ", Typ" part is removed from the mandatory-type label because the
                        ' captcha offers no type choice.
                        writer.Write("<li><label>" & CULabelling.getString("ValidationLabel") & " " & CULabelling.getString("MandatoryTypeLabel").Replace(", Typ", "") & "</label>")

                        ' No checkbox is offered. The hidden ValidateTextBox "1" makes every
                        ' posted captcha mandatory.
                        writer.Write("<input type=""hidden"" name=""" & selectID & "ValidateTextBox"" value=""1"" />")

                    ' Text-only fields keep their spacing and format on the answer at index 1, not
                    ' on the question.
                    Case "8" ' only text

                        ' Both spacing values are written into the inputs as stored. The posted
                        ' names drop the hyphens of the property names.
                        writer.Write(String.Format("<li><label>{0}</label><input type=""text"" name=""{1}TopDistanceInPixels"" value=""{2}"" " & " /></li>", CULabelling.getString("Top-DistanceInPixels"), selectID, q.Answers(1).Properties("Top-DistanceInPixels").Value))
                        writer.Write(String.Format("<li><label>{0}</label><input type=""text"" name=""{1}BottomDistanceInPixels"" value=""{2}"" " & " /></li>", CULabelling.getString("Bottom-DistanceInPixels"), selectID, q.Answers(1).Properties("Bottom-DistanceInPixels").Value))
                        Dim selected As String = q.Answers(1).Properties("FormatTitle").Value
                        writer.Write(String.Format("<li><label>{0}</label>", CULabelling.getString("Format")))
                        writer.Write(String.Format("<Select Name=""{0}FormatTitle"" class=""m"" >", selectID))
                        ' An empty FormatTitle means normal text and "1" means paragraph. Codes
                        ' "2" to "4" are headings whose level is the code minus one, so "3" shows
                        ' as Heading 2.
                        writer.Write(MakeOption(CULabelling.getString("Normal"), "", selected))
                        writer.Write(MakeOption(CULabelling.getString("Paragraph"), "1", selected))
                        writer.Write(MakeOption(String.Format("{0} 1", CULabelling.getString("Heading")), "2", selected))
                        writer.Write(MakeOption(String.Format("{0} 2", CULabelling.getString("Heading")), "3", selected))
                        writer.Write(MakeOption(String.Format("{0} 3", CULabelling.getString("Heading")), "4", selected))
                        writer.Write("</Select>")
                        writer.Write("</li>")

                    Case Else
                End Select
                ' This closes the options or detail list and the detail list item. It runs for
                ' every type, including codes handled by Case Else.
                writer.Write("</ul></li>" & vbNewLine)

            End If ' if activequestion
        Next

        writer.Write("</ul>") 'end formfields

        ' Adding a question posts the fixed command name "AddQuestion" through sendButton. The
        ' button is not tied to any question prefix.
        writer.Write("<div class=""action""><input type=""button"" name=""button"" OnClick=""sendButton('AddQuestion',this)"" value=""" & CULabelling.getString("AddNewFormfieldButton") & """ class=""button"" /></div>")
        writer.Write("</fieldset>")

        ' The mail settings belong to the container's parent object, not to the container.
        ' LanguageCode is copied from the container before any of the parent's properties are read
        ' below.
        Dim FormList As Obj = mContainer.Parent
        FormList.LanguageCode = mContainer.LanguageCode

        'MailSettings
        writer.Write("<fieldset class=""FormProperties"">")
        writer.Write("<legend>" & CULabelling.getString("FormPropertiesLabel") & "</legend>")
        writer.Write("<ol>")
        ' These four form-level fields use fixed names without the container prefix, so one set is
        ' posted per rendered form. Each stored value is HtmlEncoded into its attribute.
        writer.Write("<li><label>" & CULabelling.getString("SenderLabel") & "</label><input type=""text"" name=""FormSenderBox"" " & " value=""" & HttpUtility.HtmlEncode(FormList.Properties("sender").Value) & """ class=""xl"" /></li>")

        writer.Write("<li><label>" & CULabelling.getString("RecipientLabel") & "</label><input type=""text"" name=""FormRecipientBox"" " & " value=""" & HttpUtility.HtmlEncode(FormList.Properties("Recipient").Value) & """ class=""xl"" /></li>")

        writer.Write("<li><label>" & CULabelling.getString("SubjectLabel") & "</label><input type=""text"" name=""FormSubjectBox"" " & " value=""" & HttpUtility.HtmlEncode(FormList.Properties("Subject").Value) & """ class=""xl"" /></li>")

        writer.Write("<li><label>" & CULabelling.getString("SendButtonLabel") & "</label><input type=""text"" name=""FormButtonBox"" " & " value=""" & HttpUtility.HtmlEncode(FormList.Properties("ButtonLabelling").Value) & """ class=""xl"" /></li>")

        writer.Write("</ol></fieldset>")
        ' This closes the row and cell opened at the start, so the caller's table stays balanced.
        writer.Write("</td></tr>")

    End Sub

    ''' <summary>
    ''' The text is encoded in two layers because it ends up as a JavaScript string literal inside a
    ''' double-quoted HTML attribute. The browser first decodes the attribute entities and then runs
    ''' the script, so the JavaScript escaping must be applied first. For example, a"b becomes a\"b
    ''' and then a\&amp;quot;b, which the browser turns back into a\"b and the script reads as a"b.
    ''' </summary>
    Private Shared Function ScriptArg(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value))
    End Function

End Class
