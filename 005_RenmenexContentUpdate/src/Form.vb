' Builds the client-side handling for a content form: the submit target URL, hidden inputs for
' redirect, post URL and encoding, and a JavaScript block that checks each child question before
' the form is posted. Script walks the form's question children and reads each one's
' semicolon-separated Validate list. For each rule it emits a named check function, a call to it
' from formTest and, in inline mode, a blur handler; ValidateEmptyText, ValidateScript,
' ValidateRadioButton and ValidateCheckBox build the check bodies. Two instance flags, set at the
' start of Script, choose between a central summary box and inline per-field messages, and between
' literal message text and client-side validationLanguages lookups; the helpers and ErrorMessage
' read them, so they must be set before the helpers run. AlertScript builds an alert-based
' formTest named after the form's Id, mostly from the AlertValidate* helpers, and ErrorMessage
' turns every message key into text.
Imports System.Text
Imports Renmenex.ContentUpdate.UtilCommon
Imports Renmenex.Labelling

Public Class Form
    Inherits Container

    ''' <summary>
    ''' When True, failed checks add list items to a summary string that formTest writes into the
    ''' element 'Summary' + form id; when False, each field shows its own message span. Script sets
    ''' it on every call; AlertScript does not assign it, so its helper calls see False unless
    ''' Script ran earlier on the same instance.
    ''' </summary>
    Private IsDisplayValidationCentral As Boolean = False
    ''' <summary>
    ''' When True, ErrorMessage emits a JavaScript expression that reads the text from
    ''' validationLanguages at run time instead of the text from ScriptMessage. It is set at the
    ''' start of Script, like the flag above.
    ''' </summary>
    Private IsDisplayJsValidationMessage As Boolean = False


    ''' <summary>
    ''' A configured Action wins, with each "[id]" token replaced by the form Id; for example
    ''' "send.aspx?f=[id]" on form 42 gives "send.aspx?f=42".
    ''' </summary>
    Public ReadOnly Property Action() As String
        Get
            If Properties("Action").Value <> "" Then
                Return Properties("Action").Value.Replace("[id]", Id.ToString)
            Else
                ' With no Action set, the form posts to the mailer page under the template server
                ' and application path, passing the form id and language code in the query string.
                Return Web.TemplateServer & Web.ApplicationPath & _
                 "tool/mailer.aspx?form_id=" & Id & _
                 "&Lang=" & LanguageCode
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a ready-made hidden input for the page markup, or an empty string so that nothing is
    ''' rendered when no Redirect is configured; "[id]" is replaced as in Action.
    ''' </summary>
    Public ReadOnly Property Redirect() As String
        Get
            If Properties("Redirect").Value <> "" Then
                Return "<input type=""hidden"" name=""Redirect"" value=""" & _
                    (Properties("Redirect").Value.Replace("[id]", Id.ToString) & """ />")
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as Redirect: a hidden PostURL input with "[id]" replaced, or an empty string
    ''' when the property is blank.
    ''' </summary>
    Public ReadOnly Property PostURL() As String
        Get
            If Properties("PostURL").Value <> "" Then
                Return "<input type=""hidden"" name=""PostURL"" value=""" & _
                    (Properties("PostURL").Value.Replace("[id]", Id.ToString) & """ />")
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike Redirect and PostURL, the value is copied without any "[id]" replacement.
    ''' </summary>
    Public ReadOnly Property PostEncoding() As String
        Get
            If Properties("PostEncoding").Value <> "" Then
                Return "<input type=""hidden"" name=""PostEncoding"" value=""" & _
                    (Properties("PostEncoding").Value & """ />")
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a JavaScript member function "this.&lt;field&gt;ErrorMessage" that returns the text
    ''' of one of the question's properties. It is only used in onSubmit mode, where the functions
    ''' become members of CuFormValidation. A question whose Validate property is blank gets an
    ''' empty string, so no function is emitted for it.
    ''' </summary>
    Private Function MakeErrorMessageFunction(ByVal fieldName As String, ByVal field As Question, ByVal validation As String) As String
        If field.Properties("Validate").Value.Trim <> "" Then
            If String.IsNullOrEmpty(validation) Then
                ' An empty property name falls back to the question's "Value" property; Script
                ' normally passes "Name" through its overloads.
                validation = "Value"
            End If
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(String.Format("this.{0}ErrorMessage = function(){{", fieldName))
            ' Decoding before encoding keeps already-encoded text from being encoded twice: "a
            ' & b" and "a &amp; b" both give "a &amp; b". Double quotes become &quot;, so they
            ' cannot end the string literal.
            sb.AppendLine(String.Format("return ""{0}"";", System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.HtmlDecode(field.Properties(validation).Value.Trim()))))
            sb.AppendLine("};")
            Return sb.ToString()
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Passing "" selects the String overload, so no onSubmit function is used and the message
    ''' property defaults to "Name".
    ''' </summary>
    Public Overloads Function Script(ByVal webForm As String, ByVal formTest As Boolean) As String
        Return Script(webForm, formTest, "")
    End Function

    ''' <summary>
    ''' Forwards with an empty onSubmit function and "Name" as the message property.
    ''' </summary>
    Public Overloads Function Script(ByVal webForm As String, ByVal formTest As Boolean, ByVal validationMessage As Boolean) As String
        Return Script(webForm, formTest, "", "Name")
    End Function
    Public Overloads Function Script(ByVal webForm As String, ByVal FormTest As Boolean, ByVal onSubmitFunction As String) As String
        Return Script(webForm, FormTest, onSubmitFunction, "Name")
    End Function
    ''' <summary>
    ''' Assembles one script block from four builders. vScriptStart takes the prologue, each field's
    ''' check functions and the shared helpers. vScript takes the body of formTest, timeScript takes
    ''' the blur handlers, and timeResetValidate takes the date picker setup. They are joined at the
    ''' end in that order. With an onSubmit function, everything becomes members of the global
    ''' CuFormValidation object and the form's submit event returns the value of that expression;
    ''' without one, the code runs in a private closure and formTest is attached to form.onsubmit.
    ''' </summary>
    Public Overloads Function Script(ByVal webForm As String, ByVal FormTest As Boolean, ByVal onSubmitFunction As String, ByVal validationMessage As String) As String
        Dim timeScript As StringBuilder
        Dim timeResetValidate As StringBuilder

        Dim i As Integer
        Dim vScript As New StringBuilder
        Dim vScriptStart As New StringBuilder
        Dim fieldName As String
        Dim caption As String
        Dim Answers As Objects
        Dim AnswerId As Integer
        Dim answerQuestion As Question
        Dim declareElements As New System.Text.StringBuilder()

        Dim delim = ";"
        Dim delimiters = delim.ToCharArray

        ' Both flags must be set before any Validate* helper or ErrorMessage call below, because
        ' those read the instance fields and not parameters.
        IsDisplayValidationCentral = DisplayValidationCentral(Me)
        IsDisplayJsValidationMessage = DisplayJsValidationMessage(Me)

        vScriptStart.AppendLine(vbCrLf & "<script type='text/javascript' >" & vbCrLf)
        ' Declared outside the closure so the apply call at the end can make it the closure's
        ' "this" and so the page can reach formTest and the message functions through it.
        If Not String.IsNullOrEmpty(onSubmitFunction) Then
            vScriptStart.AppendLine("var CuFormValidation = {};")
        End If
        vScriptStart.AppendLine(" (function () {")
        vScriptStart.AppendLine("var val = true;")
        ' Every emitted check refers to this "form" variable, so all field lookups are scoped to
        ' the element whose id is webForm.
        vScriptStart.AppendLine("var form = document.getElementById('" & webForm & "');")
        If String.IsNullOrEmpty(onSubmitFunction) Then
            If FormTest Then
                ' formTest is emitted later as a function declaration inside the same closure, and
                ' function declarations are hoisted in JavaScript, so the handler can reference it
                ' here.
                vScriptStart.AppendLine("form.onsubmit = function () { return formTest(); };")
            End If
        End If
        vScriptStart.AppendLine("var summary = '';")

        ' In closure mode formTest is a local function; in onSubmit mode it is assigned to "this"
        ' so that it becomes CuFormValidation.formTest once the closure is applied.
        If String.IsNullOrEmpty(onSubmitFunction) Then
            vScript.Append("function formTest()" & vbCrLf)
        Else
            vScript.Append("this.formTest = function()" & vbCrLf)
        End If

        vScript.Append("{" & vbCrLf)
        ' summary is reset with the header paragraph on every run, so messages from an earlier
        ' submit attempt do not pile up.
        vScript.AppendLine("summary = '<p>" & ErrorMessage("Header") & "<//p><ul>';")

        timeScript = New StringBuilder
        ' Collects per-field blur handlers inside a jQuery ready callback, so they bind only once
        ' the document has loaded; the callback is closed near the end and emitted only in inline
        ' mode.
        timeScript.AppendLine("jQuery(document).ready(function($){")

        ' Each child question is reloaded by Id with HTML encoding off, so the caption placed into
        ' messages is the raw question text in the form's language.
        Answers = GetChildObjects(CUClass.Question)
        For Each answer As Obj In Answers
            fieldName = answer.ObjName
            AnswerId = answer.Id
            answerQuestion = New Question
            answerQuestion.LanguageCode = LanguageCode
            answerQuestion.HtmlEncode = False
            answerQuestion.Load(AnswerId)
            caption = answerQuestion.Value

            If Not String.IsNullOrEmpty(onSubmitFunction) Then
                ' Message functions are gathered separately and emitted after formTest, only in
                ' onSubmit mode.
                declareElements.AppendLine(MakeErrorMessageFunction(fieldName, answerQuestion, validationMessage))
            End If

            If answer.Properties("Validate").Value <> "" Then
                ' Validate holds rule names separated by ";", such as "RequiredTextbox;Email";
                ' each token is handled on its own, so one field can get several checks.
                Dim validate As String() = answer.Properties("Validate").Value.Split(delimiters)
                Dim msgValueValidate = answer.Properties("ValidationMessage").Value

                If msgValueValidate <> "" Then
                    ' The "customized::" prefix and "##" end marker tell ErrorMessage to use this
                    ' text as it stands. For example, "Enter your mail" becomes "customized::Enter
                    ' your mail##", and adding "Email" later still yields just "Enter your mail".
                    msgValueValidate = "customized::" + msgValueValidate + "##"
                End If

                vScript.Append(vbCrLf)
                Dim declareElement = String.Empty

                ' Single-answer fields get a local variable bound to form.<field>, which the check
                ' functions test. Multiple-answer fields leave it empty, which makes the helpers
                ' emit bare if-blocks, except ValidateCheckBox, which always wraps a function.
                If answer.Properties("MultipleAnswer").Value <> "1" Then
                    declareElement += "var " + fieldName + " = form." + fieldName + ";"
                End If

                'get validation

                For i = 0 To validate.Length - 1

                    ' Each recognised token adds three things: a check function in the prologue, a
                    ' call in formTest, and a blur handler that re-runs the same check. Tokens
                    ' that match no case are ignored.
                    Select Case validate(i)
                        Case "RequiredTextbox"
                            vScriptStart.Append(ValidateEmptyText(fieldName, caption, msgValueValidate, declareElement))
                            vScript.AppendFormat("CheckValidateEmpty{0}();", fieldName)

                            ' The opening brace is passed as a format argument because a literal
                            ' "{" in a .NET format string would have to be written as "{{".
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidateEmpty{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "EmptyText"
                            ' If Validate is exactly "RequiredTextbox;EmptyText", the empty check
                            ' is emitted again. If it contains "None;EmptyText", nothing is
                            ' emitted for this token. Any other list with EmptyText emits the
                            ' empty check.
                            If answer.Properties("Validate").Value = "RequiredTextbox;EmptyText" Then
                                'validate require
                                vScriptStart.Append(ValidateEmptyText(fieldName, caption, msgValueValidate, declareElement))

                                vScript.AppendFormat("CheckValidateEmpty{0}();", fieldName)

                                timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                                timeScript.AppendFormat("CheckValidateEmpty{0}();", fieldName)
                                timeScript.AppendLine("});")
                            ElseIf answer.Properties("Validate").Value.IndexOf("None;EmptyText") > -1 Then
                            Else
                                vScriptStart.Append(ValidateEmptyText(fieldName, caption, msgValueValidate, declareElement))
                                vScript.AppendFormat("CheckValidateEmpty{0}();", fieldName)
                                timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                                timeScript.AppendFormat("CheckValidateEmpty{0}();", fieldName)
                                timeScript.AppendLine("});")
                            End If
                        Case "Email"
                            ' The rule name is appended to the message key, so with no custom
                            ' message the key is just "Email" and ErrorMessage looks it up in
                            ' ScriptMessage; a custom message stops at its "##" marker, and the
                            ' suffix is dropped.
                            vScriptStart.Append(ValidateScript("ValidateEmail", _
                            fieldName, caption, msgValueValidate + "Email", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Digits"
                            vScriptStart.Append(ValidateScript("ValidateDigits", _
                            fieldName, caption, msgValueValidate + "Digits", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Integers"
                            vScriptStart.Append(ValidateScript("ValidateIntegers", _
                            fieldName, caption, msgValueValidate + "Integers", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Decimal"
                            vScriptStart.Append(ValidateScript("ValidateDecimal", _
                            fieldName, caption, msgValueValidate + "Decimal", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Phone"
                            vScriptStart.Append(ValidateScript("ValidatePhone", _
                            fieldName, caption, msgValueValidate + "Phone", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Date"
                            vScriptStart.Append(ValidateScript("ValidateDate", _
                            fieldName, caption, msgValueValidate + "Date", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Currency"
                            vScriptStart.Append(ValidateScript("ValidateCurrency", _
                            fieldName, caption, msgValueValidate + "Currency", declareElement))
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                        Case "Boxes"
                            ' Checkbox groups (MultipleAnswer = "1") need one test per answer,
                            ' while radio groups are tested through ValidateRadio with the answer
                            ' count; both paths produce a function named CheckValidate<field>.
                            If answer.Properties("MultipleAnswer").Value = "1" Then
                                vScriptStart.AppendLine(ValidateCheckBox(caption, answerQuestion, declareElement))
                            Else
                                vScriptStart.AppendLine(ValidateRadioButton(fieldName, caption, answerQuestion.Answers.Count, answerQuestion, declareElement))
                            End If
                            vScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendFormat("$('[name={0}]').blur(function() {1}", fieldName, "{")
                            timeScript.AppendFormat("CheckValidate{0}();", fieldName)
                            timeScript.AppendLine("});")
                    End Select


                Next
            End If
        Next
        ' Closes the list that each failed check appended an item to.
        vScript.AppendLine(vbCrLf + "summary += '<//ul>';" + vbCrLf)


        ' In central mode the summary is shown only when at least one check set val to false; an
        ' element with id 'Summary' + webForm must exist in the page.
        If IsDisplayValidationCentral Then
            vScript.AppendLine("var validationSummary = document.getElementById('Summary" & webForm & "');")
            vScript.AppendLine("if (val == false){")
            vScript.AppendLine("validationSummary.innerHTML = summary;")
            vScript.AppendLine("validationSummary.style.display = 'block';")
            vScript.AppendLine("}" + vbCrLf)
            ' Keeps the red class on a field while the summary still lists it under either check.
            ' For a field with RequiredTextbox and Email that is left empty, the empty check adds
            ' msgEmpty_<field>; the email check may pass and clear the class, but this call finds
            ' msgEmpty_<field> in summary and adds 'Validate' back.
            vScriptStart.Append("function checkValidateStatus(fieldname) {" + vbCrLf)
            vScriptStart.Append("    if( summary.indexOf('msgEmpty_' + fieldname) >= 0  || summary.indexOf('msg_' + fieldname) >= 0 ) {" + vbCrLf)
            vScriptStart.Append("         jQuery(form).find('[name='+fieldname+']').addClass('Validate');" + vbCrLf)
            vScriptStart.Append("    } else {" + vbCrLf)
            vScriptStart.Append("         jQuery(form).find('[name='+fieldname+']').removeClass('Validate');" + vbCrLf)
            vScriptStart.Append("}}" + vbCrLf)
        Else
            ' In inline mode the class is removed only when both the empty-text element
            ' vldEmpty<field> and the format element vld<field> report display 'none'; if either
            ' message is shown, nothing changes.
            vScriptStart.Append("function checkValidateStatus(fieldname) {" + vbCrLf)
            vScriptStart.Append("    if( ( jQuery(form).find('#vldEmpty' + fieldname) == null ||  jQuery(form).find('#vldEmpty' + fieldname).css('display') != 'none') || " + vbCrLf)
            vScriptStart.Append("        ( jQuery(form).find('#vld' + fieldname) == null ||  jQuery(form).find('#vld' + fieldname).css('display') != 'none') ) {" + vbCrLf)
            vScriptStart.Append("    } else {" + vbCrLf)
            vScriptStart.Append("         jQuery(form).find('[name='+fieldname+']').removeClass('Validate');" + vbCrLf)
            vScriptStart.Append("}}" + vbCrLf)
        End If


        ' The result is copied before val is reset below, so the return value reflects this run.
        vScript.AppendLine("var tempVal = val;" + vbCrLf)

        vScript.AppendLine("if(tempVal){" + vbCrLf)
        ' Text inputs and textareas are entity-encoded only after every check has passed, so the
        ' checks see the raw user input.
        vScript.AppendLine("userDataEncode();" + vbCrLf)
        If Not IsDisplayValidationCentral Then
            If String.IsNullOrEmpty(onSubmitFunction) Then
                ' In inline mode without an onSubmit function, the form is posted directly and
                ' false is returned. A programmatic form.submit() does not fire onsubmit again,
                ' and the false return cancels the original event, so the form is posted once.
                vScript.AppendLine(" tempVal = false ;" + vbCrLf)
                vScript.AppendLine("form.submit(); " + vbCrLf)
            End If
        End If
        vScript.AppendLine("}" + vbCrLf)
        ' val is shared by all checks, which only ever set it to false, so it must go back to true
        ' before the next run.
        vScript.AppendLine("val = true;" + vbCrLf)
        vScript.AppendLine("return tempVal;" + vbCrLf)
        vScript.AppendLine("}" + vbCrLf)


        ' Shows the captcha message in the summary element when the argument is non-blank after
        ' trimming; it replaces the summary contents, not appending to them.
        vScriptStart.AppendLine("function CheckCaptcha(aSwitch){")
        vScriptStart.AppendLine("     if(aSwitch.replace(/^\s+|\s+$/g, '') != ''){")
        vScriptStart.AppendLine("         document.getElementById('Summary" & webForm & _
                        "').innerHTML = '<p>" & ErrorMessage("Header") & "<//p><ul>';")
        vScriptStart.AppendLine("         document.getElementById('Summary" & webForm & _
                        "').innerHTML += '<li>" & ErrorMessage("Captcha").Replace("#", " ") & "<//li><//ul>';")
        vScriptStart.AppendLine("         document.getElementById('Summary" & webForm & "').style.display = 'block';}}")

        'Encode data function
        vScriptStart.AppendLine("function userDataEncode(text) {")
        ' Rewrites each text input and textarea value in place through encodeData before posting.
        vScriptStart.AppendLine("      jQuery(form).find('input[type=text], textarea').each(function(){")
        vScriptStart.AppendLine("           jQuery(this).val( encodeData(jQuery(this).val()));")
        vScriptStart.AppendLine("       });")
        vScriptStart.AppendLine("   }")
        ' Replaces <, >, single quote and double quote with their HTML entities, in that order.
        vScriptStart.AppendLine("   function encodeData(text) {")
        vScriptStart.AppendLine("       text = text.replace(/</g, '&lt;');")
        vScriptStart.AppendLine("       text = text.replace(/>/g, '&gt;');")
        vScriptStart.AppendLine("       text = text.replace(/'/g, '&apos;');")
        vScriptStart.AppendLine("       text = text.replace(/""/g, '&quot;');")
        vScriptStart.AppendLine("       return text;")
        vScriptStart.AppendLine("   }")


        timeScript.AppendLine(" });")

        ' Blur handlers are only installed in inline mode; in central mode the checks run only
        ' when formTest runs.
        If Not IsDisplayValidationCentral Then
            vScriptStart.AppendLine(timeScript.ToString())
        End If

        ' formTest is emitted after the check functions and helpers, inside the still-open
        ' closure, so it can see form, val and summary.
        vScriptStart.AppendLine(vScript.ToString())

        ' Without an onSubmit function, the closure runs immediately with the global "this".
        If String.IsNullOrEmpty(onSubmitFunction) Then
            vScriptStart.AppendLine(" })();")
        Else
            vScriptStart.AppendLine("//Error message functions")
            vScriptStart.AppendLine("this.headerErrorMessage = function(){")
            vScriptStart.AppendLine(String.Format("return ""{0}"";", ErrorMessage("Header")))
            vScriptStart.AppendLine("};")

            vScriptStart.AppendLine(declareElements.ToString())
            ' apply runs the closure with CuFormValidation as "this", so the "this.x = function"
            ' assignments become its members.
            vScriptStart.AppendLine(" }).apply(CuFormValidation);")
            vScriptStart.AppendLine(" ")
            vScriptStart.AppendLine("(function ($) {")
            ' The submit handler returns the value of the onSubmitFunction string evaluated as
            ' JavaScript, so that string must be an expression, such as a call, and not a
            ' statement block.
            vScriptStart.AppendLine(String.Format("$('#{0}').submit(function () {{", webForm))
            vScriptStart.AppendLine(String.Format("return {0};", onSubmitFunction))
            vScriptStart.AppendLine("});")
            vScriptStart.AppendLine("})(jQuery);")

        End If

        timeResetValidate = New StringBuilder
        timeResetValidate.AppendLine("jQuery( function()" & vbTab & "{ // first")
        ' The date picker is set up only when the jQuery UI datepicker plugin is loaded, so pages
        ' without it get no script error.
        timeResetValidate.AppendLine("    if (jQuery.isFunction(jQuery.fn.datepicker)) { //if ")
        timeResetValidate.AppendLine(vbTab & vbTab & "    // Date picker")
        timeResetValidate.AppendLine(vbTab & vbTab & "    jQuery('.TxtDatePicker').datepicker({")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    inline: true,")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    changeMonth: true,")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    changeYear: true,")
        ' In jQuery UI, "yy" is a four-digit year, so dates read as day.month.year.
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    dateFormat: ""dd.mm.yy"",")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    showOn: 'button',")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    firstDay: 1," & vbTab & "// monday")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    buttonImage: '../img/calendar.gif',")
        timeResetValidate.AppendLine(vbTab & vbTab & vbTab & "    buttonImageOnly: true,")
        ' UI language id 0 selects German day and month abbreviations; any other id gets English
        ' ones.
        If Identity.UILanguageId = 0 Then
            timeResetValidate.AppendLine("dayNamesMin: ['So', 'Mo', 'Di', 'Mi', 'Do', 'Fr', 'Sa'],")
            timeResetValidate.AppendLine("monthNamesShort: ['Jan', 'Feb', 'M&#228;rz', 'Apr', 'Mai', 'Juni', 'Juli', 'Aug', 'Sept', 'Okt', 'Nov', 'Dez']")
        Else
            timeResetValidate.AppendLine("dayNamesMin: ['Su', 'Mo', 'Tu', 'We', 'Th', 'Fr', 'Sa'],")
            timeResetValidate.AppendLine("monthNamesShort: ['Jan', 'Feb', 'Mar', 'Apr', 'May', 'Jun', 'Jul', 'Aug', 'Sep', 'Oct', 'Nov', 'Dec']")
        End If
        timeResetValidate.AppendLine(vbTab & vbTab & "    });" & vbTab)
        timeResetValidate.AppendLine("   } // end if")
        timeResetValidate.AppendLine("}) // end-first;")
        vScriptStart.AppendLine(timeResetValidate.ToString())

        vScriptStart.AppendLine("</script>" + vbCrLf)

        Return vScriptStart.ToString()
    End Function


    ''' <summary>
    ''' Emits the "not blank" check for one field; a value made only of whitespace counts as empty.
    ''' With a declareElement it wraps the check in CheckValidateEmpty&lt;field&gt;, the name that
    ''' Script calls from formTest and from blur handlers. In central mode it adds to summary; in
    ''' inline mode it shows the vldEmpty&lt;field&gt; element and fills its
    ''' vldSpanEmpty&lt;field&gt; span.
    ''' </summary>
    Public Function ValidateEmptyText(ByVal field As String, ByVal caption As String, ByVal customizeMessage As String, ByVal declareElement As String) As String

        Dim tmp As String = ""

        ' An empty declareElement means there is no variable to bind, so a bare if-block is
        ' returned instead of a function. AlertScript always takes this path, which puts the check
        ' directly inside its formTest function.
        If declareElement <> "" Then

            tmp &= "function CheckValidateEmpty" & field & "(){" & vbCrLf

            tmp &= declareElement

            If IsDisplayValidationCentral Then

                tmp &= vbCrLf & _
                   "if(" & field & ".value.replace(/^\s+|\s+$/g, '') == """")" & vbCrLf
                tmp &= "{" & vbCrLf
                ' The li id msgEmpty_<field> is what checkValidateStatus searches the summary for.
                tmp &= "summary += '<li id=""msgEmpty_" & field & """>" & caption & "<//li>';" & vbCrLf
                tmp &= "val = false;" & vbCrLf
                tmp &= field & ".className='Validate';" & vbCrLf
                tmp &= "}" + vbCrLf
                tmp &= " else { " & field & ".className='';"
                ' Clearing the class alone would hide an error still reported for the field by its
                ' other check, so checkValidateStatus decides whether 'Validate' comes back.
                tmp &= "checkValidateStatus('" & field & "');"
                tmp &= "} " + vbCrLf

            Else

                Dim errMessageElementId As String
                ' This JavaScript variable name carries an "Emt" suffix, so it does not clash with
                ' the errMessage<field> variable that ValidateScript declares for the same field.
                errMessageElementId = "errMessageEmt" & field

                tmp &= vbCrLf + _
                    "var " & errMessageElementId & " = jQuery(form).find('#vldEmpty" + field + "')[0];" & vbCrLf
                tmp &= "if(" & field & ".value.replace(/^\s+|\s+$/g, '') == """")" & vbCrLf
                tmp &= "{" & vbCrLf
                ' customizeMessage is the "customized::...##" text or an empty string;
                ' ErrorMessage turns it into the shown text, which is placed inside a
                ' single-quoted JavaScript string.
                tmp &= "jQuery(form).find('#vldSpanEmpty" & field & "')[0].innerHTML = ' " & ErrorMessage(customizeMessage) & "';" & vbCrLf
                tmp &= errMessageElementId & ".style.display = 'inline';" & vbCrLf
                tmp &= errMessageElementId & ".className='InLineValidate';" & vbCrLf
                tmp &= "val = false;" & vbCrLf
                tmp &= field & ".className='Validate';" & vbCrLf
                tmp &= "}" & vbCrLf


                tmp &= "else" & vbCrLf
                tmp &= "{" & vbCrLf
                tmp &= errMessageElementId & ".style.display = 'none';" & vbCrLf
                tmp &= field & ".className='';" & vbCrLf
                tmp &= "checkValidateStatus('" & field & "');"
                tmp &= "}" & vbCrLf

            End If

            tmp &= "}" + vbCrLf

        Else
            ' No wrapper function: the test reads the field variable directly and reports only to
            ' summary.
            tmp &= "if(" & field & ".value.replace(/^\s+|\s+$/g, '') == """")" & vbCrLf

            tmp &= "{" & vbCrLf
            tmp &= "summary += '<li>" & caption & "<//li>';" & vbCrLf
            tmp &= "val = false;" & vbCrLf
            tmp &= field & ".className='Validate';" & vbCrLf
            tmp &= "}" + vbCrLf

        End If

        Return tmp

    End Function

    ''' <summary>
    ''' Emits a required check for a radio group by calling a page-level ValidateRadio function with
    ''' the group element and the answer count; a false result marks the group invalid. In inline
    ''' mode the message element ids are vld&lt;field&gt; and vldSpan&lt;field&gt;.
    ''' </summary>
    Public Function ValidateRadioButton(ByVal field As String, ByVal caption As String, _
        ByVal AnswerCount As Integer, ByVal question As Question, ByVal declareElement As String) As String

        Dim tmp As String = ""
        If declareElement <> "" Then

            tmp &= "function CheckValidate" & field & "(){" & vbCrLf

            tmp &= declareElement

            If IsDisplayValidationCentral Then

                tmp &= "if(ValidateRadio(" & field & "," & _
                   AnswerCount.ToString & ") == false)" & vbCrLf
                tmp &= "{" & vbCrLf
                tmp &= "summary += '<li>" & caption & "<//li>';" & vbCrLf
                tmp &= "val = false;" & vbCrLf
                tmp &= "}" & vbCrLf

            Else

                ' The message comes from the question itself, not from the caller: a blank
                ' ValidationMessage falls back to the "general" key, and any other text is wrapped
                ' as a customized message.
                Dim tmpMsg As String = question.Properties("ValidationMessage").Value

                If tmpMsg.Trim = "" Then
                    tmpMsg = "general"
                Else
                    tmpMsg = "customized::" + tmpMsg + "##"
                End If


                Dim errMessageElementId As String
                errMessageElementId = "errMessage" & field

                tmp &= "var " & errMessageElementId & " = document.getElementById('vld" & field + "');" & vbCrLf
                tmp &= "if(ValidateRadio(" & field & "," & _
                   AnswerCount.ToString & ") == false)" & vbCrLf
                tmp &= "{" & vbCrLf
                tmp &= "document.getElementById('vldSpan" & field & "').innerHTML = '" & ErrorMessage(tmpMsg) & "';" & vbCrLf
                tmp &= errMessageElementId & ".style.display = 'inline';" & vbCrLf
                tmp &= errMessageElementId & ".className='InLineValidate';" & vbCrLf

                tmp &= "val = false;" & vbCrLf
                tmp &= field & ".className='Validate';" & vbCrLf
                tmp &= "}" & vbCrLf
                tmp &= "else" & vbCrLf
                tmp &= "{" & vbCrLf
                tmp &= errMessageElementId & ".style.display = 'none';" & vbCrLf
                tmp &= "}"
            End If

            tmp &= "}" + vbCrLf

        Else

            tmp &= "if(ValidateRadio(" & field & "," & _
               AnswerCount.ToString & ") == false)" & vbCrLf
            tmp &= "{" & vbCrLf
            tmp &= "summary += '<li>" & caption & "<//li>';" & vbCrLf
            tmp &= "val = false;" & vbCrLf
            tmp &= "}" & vbCrLf

        End If

        Return tmp

    End Function

    ''' <summary>
    ''' Emits a check that fails only when every checkbox of the question is unchecked. The function
    ''' is always named CheckValidate plus the question's ObjName, matching the call Script emits,
    ''' whether or not declareElement is empty.
    ''' </summary>
    Public Function ValidateCheckBox(ByVal caption As String, ByVal question As Question, ByVal declareElement As String) As String

        Dim tmp As String = ""
        tmp &= "function CheckValidate" & question.ObjName & "(){" & vbCrLf

        tmp &= declareElement

        If IsDisplayValidationCentral Then
            tmp &= vbCrLf & "if("
            ' Answers are read with 1-based indexes. Checkbox names join the question and answer
            ' ObjNames; a question "Q1" with answers "A" and "B" gives "form.Q1A.checked == false
            ' && form.Q1B.checked == false".
            For i As Integer = 1 To question.Answers.Count
                tmp &= "form." & question.ObjName & question.Answers(i).ObjName & ".checked == false"

                If i < question.Answers.Count Then
                    tmp &= " && "
                End If

            Next
            tmp &= "){" & vbCrLf
            tmp &= "summary += '<li>" & caption & "<//li>';" & vbCrLf
            tmp &= "val = false;" & vbCrLf
            tmp &= "}" & vbCrLf
        Else
            Dim tmpMsg As String = question.Properties("ValidationMessage").Value
            If tmpMsg.Trim = "" Then
                tmpMsg = "general"
            Else
                tmpMsg = "customized::" + tmpMsg + "##"
            End If

            Dim errMessageElementId As String
            errMessageElementId = "errMessage" + question.ObjName

            tmp &= "var " & errMessageElementId & " = document.getElementById('vld" & question.ObjName + "');" & vbCrLf
            tmp &= "if("

            For i As Integer = 1 To question.Answers.Count
                tmp &= "form." & question.ObjName & question.Answers(i).ObjName & ".checked == false"

                If i < question.Answers.Count Then
                    tmp &= " && "
                End If

            Next
            tmp &= "){" & vbCrLf
            tmp &= "document.getElementById('vldSpan" & question.ObjName & "').innerHTML = '" & ErrorMessage(tmpMsg) & "';" & vbCrLf
            tmp &= errMessageElementId & ".style.display = 'inline';" & vbCrLf
            tmp &= errMessageElementId & ".className='InLineValidate';" & vbCrLf

            tmp &= "val = false;" & vbCrLf
            tmp &= "}" & vbCrLf

            tmp &= "else" & vbCrLf
            tmp &= "{" & vbCrLf
            tmp &= errMessageElementId & ".style.display = 'none';" & vbCrLf
            tmp &= "}"
        End If

        tmp &= "}" + vbCrLf


        Return tmp
    End Function

    ''' <summary>
    ''' Emits a format check that calls the named page function, such as ValidateEmail, with the
    ''' field element and treats false as a failure. With a declareElement the check is wrapped in
    ''' CheckValidate&lt;field&gt;, which Script calls; without one a bare if-block is returned that
    ''' names the caption and message in the summary.
    ''' </summary>
    Public Function ValidateScript(ByVal functionName As String, _
        ByVal field As String, ByVal caption As String, ByVal messageID As String, ByVal declareElement As String) As String

        Dim tmp As String = ""
        If declareElement <> "" Then

            tmp &= vbNewLine & "function CheckValidate" & field & "(){" & vbCrLf
            tmp &= declareElement

            If IsDisplayValidationCentral Then


                tmp &= vbCrLf & _
                "if(" & functionName & "(" & field & ") == false)" & vbCrLf
                tmp &= "{" & vbCrLf
                ' The li id msg_<field> lets checkValidateStatus tell that this field still has a
                ' format error.
                tmp &= "summary += '<li id=""msg_" & field & """>" & caption & "<//li>';" & vbCrLf
                tmp &= "val = false;" & vbCrLf
                tmp &= field & ".className='Validate';" & vbCrLf
                tmp &= "}" + vbCrLf
                tmp &= " else { " & field & ".className='';"
                tmp &= "checkValidateStatus('" & field & "');"
                tmp &= "} " + vbCrLf


            Else
                Dim errMessageElementId As String
                errMessageElementId = "errMessage" & field

                tmp &= vbCrLf + _
                    "var " & errMessageElementId & " = jQuery(form).find('#vld" + field + "')[0];" & vbCrLf
                tmp &= "if(" & functionName & "(" & field & ") == false)" & vbCrLf
                tmp &= "{" & vbCrLf
                ' messageID is either a plain key such as "Email" or a customized message followed
                ' by the rule name; ErrorMessage resolves both.
                tmp &= "jQuery(form).find('#vldSpan" & field & "')[0].innerHTML = ' " & ErrorMessage(messageID) & "';" & vbCrLf
                tmp &= errMessageElementId & ".style.display = 'inline';" & vbCrLf
                tmp &= errMessageElementId & ".className='InLineValidate';" & vbCrLf

                tmp &= "val = false;" & vbCrLf
                tmp &= field & ".className='Validate';" & vbCrLf
                tmp &= "}" & vbCrLf
                tmp &= "else" & vbCrLf
                tmp &= "{" & vbCrLf
                tmp &= errMessageElementId & ".style.display = 'none';" & vbCrLf
                tmp &= "checkValidateStatus('" & field & "');"
                tmp &= "}"
            End If
            tmp &= "}" + vbCrLf
        Else
            ' Unlike the central branch, the list item here holds the caption followed by the
            ' resolved message.
            tmp &= "if(" & functionName & "(" & field & ") == false)" & vbCrLf
            tmp &= "{" & vbCrLf
            tmp &= "summary += '<li>" & caption & " " & ErrorMessage(messageID) & "<//li>';" & vbCrLf
            tmp &= "val = false;" & vbCrLf
            tmp &= field & ".className='Validate';" & vbCrLf
            tmp &= "}" + vbCrLf
        End If
        Return tmp

    End Function

    ''' <summary>
    ''' The parameterless overload returns the alert-based script for an element with id "form".
    ''' </summary>
    Public Overloads Function Script() As String
        Return AlertScript("form")
    End Function

    ''' <summary>
    ''' Builds a formTest function named with the form Id, such as formTest42, so several forms on
    ''' one page do not collide. Rules are matched by name or by a numeric code, and most of them
    ''' use AlertValidate* helpers, which alert the first failure, focus the field and return false.
    ''' Required and empty-text rules go through ValidateEmptyText with no declareElement.
    ''' </summary>
    Public Function AlertScript(ByVal webForm As String) As String
        Dim i As Integer
        Dim vScript As New System.Text.StringBuilder
        Dim fieldName As String
        Dim caption As String
        Dim Answers As Objects
        Dim AnswerId As Integer
        Dim answerQuestion As Question

        Dim delim = ";"
        Dim delimiters = delim.ToCharArray

        vScript.Append(vbCrLf & "<script type='text/javascript'  >" & vbCrLf)
        ' The script body is wrapped in HTML comment markers.
        vScript.Append("<!--" & vbCrLf)
        vScript.Append("function formTest" & Id & "()" & vbCrLf)
        vScript.Append("{" & vbCrLf)
        vScript.Append("var form = document.getElementById('" & webForm & "');")

        Answers = GetChildObjects(CUClass.Question)
        For Each answer As Obj In Answers
            fieldName = answer.ObjName
            AnswerId = answer.Id
            answerQuestion = New Question
            answerQuestion.LanguageCode = LanguageCode
            answerQuestion.HtmlEncode = False
            answerQuestion.Load(AnswerId)
            caption = answerQuestion.Value
            If answer.Properties("Validate").Value <> "" Then
                Dim validate As String() = answer.Properties("Validate").Value.Split(delimiters)

                If answer.Properties("MultipleAnswer").Value <> "1" Then
                    vScript.Append(vbCrLf & "var " & fieldName & " = form." & fieldName & ";")
                End If

                'get validation
                For i = 0 To validate.Length - 1

                    Select Case validate(i)
                        ' A RequiredTextbox token emits nothing when the whole list is exactly
                        ' "RequiredTextbox;EmptyText", because the EmptyText token that follows
                        ' emits the same check and then stops the loop.
                        Case "1", "RequiredTextbox"
                            If answer.Properties("Validate").Value = "RequiredTextbox;EmptyText" Then
                            Else
                                vScript.Append(ValidateEmptyText(fieldName, caption, "", ""))
                            End If
                        Case "EmptyText"
                            ' Exit For stops reading any further rule tokens for this field after
                            ' the empty-text check; "None;EmptyText" stops the loop without
                            ' emitting anything.
                            If answer.Properties("Validate").Value = "RequiredTextbox;EmptyText" Then
                                vScript.Append(ValidateEmptyText(fieldName, caption, "", ""))
                                Exit For
                            ElseIf answer.Properties("Validate").Value.IndexOf("None;EmptyText") > -1 Then
                                Exit For
                            Else
                                vScript.Append(ValidateEmptyText(fieldName, caption, "", ""))
                            End If
                        Case "2", "Email"
                            ' Numeric message keys are passed here: "2" for email, "3" for digits,
                            ' integers and decimals, "4" for phone and "5" for currency.
                            vScript.Append(AlertValidateScript("ValidateEmail", fieldName, caption, "2"))
                        Case "3", "Digits"
                            vScript.Append(AlertValidateScript("ValidateDigits", fieldName, caption, "3"))
                        Case "Integers"
                            vScript.Append(AlertValidateScript("ValidateIntegers", fieldName, caption, "3"))
                        Case "Decimal"
                            vScript.Append(AlertValidateScript("ValidateDecimal", fieldName, caption, "3"))
                        Case "4", "Phone"
                            vScript.Append(AlertValidateScript("ValidatePhone", fieldName, caption, "4"))
                        Case "5", "Currency"
                            vScript.Append(AlertValidateScript("ValidateCurrency", fieldName, caption, "5"))
                        Case "6", "Boxes"
                            If answer.Properties("MultipleAnswer").Value = "1" Then
                                vScript.Append(AlertValidateCheckBox(caption, answerQuestion))
                            Else
                                vScript.Append(AlertValidateRadioButton(fieldName, caption, answerQuestion.Answers.Count))
                            End If
                        ' Code "7" or "Date" follows the same branches as EmptyText and emits the
                        ' empty-text check, not a format check.
                        Case "7", "Date"
                            If answer.Properties("Validate").Value = "RequiredTextbox;EmptyText" Then
                                vScript.Append(ValidateEmptyText(fieldName, caption, "", ""))
                                Exit For
                            ElseIf answer.Properties("Validate").Value.IndexOf("None;EmptyText") > -1 Then
                                Exit For
                            Else
                                vScript.Append(ValidateEmptyText(fieldName, caption, "", ""))
                            End If
                    End Select


                Next
            End If
        Next
        ' Closes formTest<Id> once every question has been processed.
        vScript.Append(vbCrLf & "}" + vbCrLf)

        vScript.AppendLine("function CheckCaptcha(aSwitch){")
        ' Unlike Script's version, the captcha argument is compared without trimming, so
        ' whitespace alone still shows the message.
        vScript.AppendLine("     if(aSwitch != ''){")
        vScript.AppendLine("         document.getElementById('Summary" & webForm & _
                        "').innerHTML = '<p>" & ErrorMessage("Header") & "<//p><ul>';")
        vScript.AppendLine("         document.getElementById('Summary" & webForm & _
                        "').innerHTML += '<li>" & ErrorMessage("Captcha").Replace("#", " ") & "<//li><//ul>';")
        vScript.AppendLine("         document.getElementById('Summary" & webForm & "').style.display = 'block';}}")
        vScript.Append("-->" & vbCrLf)
        vScript.Append(" </script>" & vbCrLf)
        Return vScript.ToString()
    End Function

    ''' <summary>
    ''' Returns an alert-based empty check using message key "1"; unlike ValidateEmptyText,
    ''' whitespace is not trimmed before comparing.
    ''' </summary>
    Public Function AlertValidateEmptyText(ByVal field As String, ByVal caption As String) As String

        Dim tmp As String = ""
        tmp &= "if(" & field & ".value == '')"
        tmp &= "{"
        tmp &= "alert('" & caption & " " & ErrorMessage("1") & "'); "
        tmp &= field & ".focus();"
        tmp &= "return false;"
        tmp &= "}"

        Return tmp

    End Function

    ''' <summary>
    ''' Alerts the caption with message "1" and returns false when ValidateRadio reports no valid
    ''' choice.
    ''' </summary>
    Public Function AlertValidateRadioButton(ByVal field As String, ByVal caption As String, _
        ByVal AnswerCount As Integer) As String

        Dim tmp As String = ""

        tmp &= "if(ValidateRadio(" & field & "," & _
           AnswerCount.ToString & ") == false)"
        tmp &= "{"
        tmp &= "alert('" & caption & " " & ErrorMessage("1") & "'); "
        tmp &= "return false;"
        tmp &= "}"


        Return tmp

    End Function

    ''' <summary>
    ''' Checkbox names here are the answer ObjNames alone, with no question prefix; answers "A" and
    ''' "B" give "form.A.checked == false &amp;&amp; form.B.checked == false".
    ''' </summary>
    Public Function AlertValidateCheckBox(ByVal caption As String, ByVal question As Question) As String

        Dim tmp As String = ""
        tmp &= "if("
        For i As Integer = 1 To question.Answers.Count
            tmp &= "form." & question.Answers(i).ObjName & ".checked == false"

            If i < question.Answers.Count Then
                tmp &= " && "
            End If

        Next
        tmp &= "){"
        tmp &= "alert('" & caption & " " & ErrorMessage("1") & "'); "
        tmp &= "return false;"
        tmp &= "}"

        Return tmp
    End Function

    ''' <summary>
    ''' Calls the named page function on the field; on false it alerts the caption with the given
    ''' message, focuses the field and returns false, so later checks in formTest do not run.
    ''' </summary>
    Public Function AlertValidateScript(ByVal functionName As String, _
        ByVal field As String, ByVal caption As String, ByVal messageID As String) As String

        Dim tmp As String = ""
        tmp &= "if(" & functionName & "(" & field & ") == false)"
        tmp &= "{"
        tmp &= "alert('" & caption & " " & ErrorMessage(messageID) & "'); "
        tmp &= field & ".focus();"
        tmp &= "return false;"
        tmp &= "}"
        Return tmp

    End Function

    ''' <summary>
    ''' Turns a message key into the text placed inside single-quoted JavaScript strings. Customized
    ''' keys return their own text; otherwise, in literal mode the key is looked up in
    ''' ScriptMessage, and in JS-message mode the lookup is deferred to the browser.
    ''' </summary>
    Public Function ErrorMessage(ByVal number As String) As String

        Dim errMsg As String = ""
        ' The key passes through Utility.EditorReplaceUmlaut before any matching, so the keys
        ' written in ScriptMessage must match its output.
        number = Utility.EditorReplaceUmlaut(number)
        If Not IsDisplayJsValidationMessage Then
            ' A customized key returns the text between the prefix and the first "##":
            ' "customized::Fill this##Email" becomes "customized::Fill this", then "Fill this".
            If number.IndexOf("customized::") >= 0 Then
                errMsg = number
                If number.IndexOf("##") > 0 Then
                    number = number.Substring(0, number.IndexOf("##"))
                End If

                Return number.Replace("customized::", "")
            End If

            Dim tmp As Integer
            Dim arrMsg As String()
            Dim delim = ";"
            Dim delimiters = delim.ToCharArray
            Dim delimMsg = Properties("ScriptMessage").Value
            ' ScriptMessage holds "key#text" entries separated by ";". For "1#is required;2#is not
            ' an email" and key "2", the second entry is the first to contain "2#", so errMsg
            ' becomes "2#is not an email".
            arrMsg = delimMsg.Split(delimiters)
            For tmp = 0 To arrMsg.Length - 1
                If arrMsg(tmp).IndexOf(number + "#") > -1 Then
                    errMsg = arrMsg(tmp)
                    Exit For
                End If
            Next

            ' When "general#" occurs past the first character of ScriptMessage, every key except
            ' "Header" returns all text after it (8 is the length of "general#"). For
            ' "Header#Please check;general#Invalid input", the key "Email" gives "Invalid input",
            ' while "Header" goes on to the lookup.
            If delimMsg.IndexOf("general#") > 0 AndAlso number <> "Header" Then
                Return delimMsg.Substring(delimMsg.IndexOf("general#") + 8)
            End If

            Dim arrTemp As String()

            ' The text is the part between the first and second "#", so "2#is not an email" gives
            ' "is not an email".
            If errMsg.Contains("#") Then
                arrTemp = errMsg.Split(Convert.ToChar("#"))
                Return arrTemp(1)
            End If

            ' A key with no matching entry shows as "Error: " plus the key.
            Return "Error: " + number
        Else
            If number.IndexOf("customized::") >= 0 Then
                errMsg = number
                If number.IndexOf("##") > 0 Then
                    number = number.Substring(0, number.IndexOf("##"))
                End If

                Return number.Replace("customized::", "")
            End If

            ' An empty key, as passed by a required field with no custom message, yields no text
            ' in this mode.
            If number = "" Then
                Return ""
            End If

            ' For language code 1 and key "Email", the result is "' +
            ' (validationLanguages[1].Email!=null?validationLanguages[1].Email:'Error:Email') +
            ' '". The outer quotes close and reopen the surrounding single-quoted JavaScript
            ' string, so the text is read when the script runs.
            errMsg = "validationLanguages[" + LanguageCode.ToString() + "]." + number
            Return "' + (" & errMsg & "!=null?" & errMsg & ":'Error:" & number & "') + '"
        End If
    End Function

End Class
