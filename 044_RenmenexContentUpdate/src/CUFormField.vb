Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Renders one question of a form as HTML, finding that question at render time by walking up its
''' ancestor controls. The nearest CUControl supplies a question collection, optionally from a named
''' child container. An enclosing CUFormFields repeater item supplies both the collection and the
''' question at that item's position; otherwise Name picks the question. Render writes an optional
''' wrapper tag, then either one question property or the form field itself, then inline validation
''' placeholders. Type "8" questions go to RenderOnlyText, and type "2" questions tied to an object
''' set are drawn by ObjectSetDropDown as a select with an optional dependent-list script.
''' </summary>
Public Class CUFormField
    Inherits System.Web.UI.WebControls.WebControl

    ''' <summary>
    ''' The question being rendered, either set directly or resolved by getParentContainer; nothing
    ''' is rendered while it stays Nothing.
    ''' </summary>
    Private mQuestion As Question
    Private mTag As String
    Private mClass As String
    Private mName As String
    ''' <summary>
    ''' When not empty, Render writes this property of the question instead of its form field.
    ''' </summary>
    Private mProperty As String
    Private mHtmlID As String
    ''' <summary>
    ''' Names a child container of the CUControl's container whose questions are used; when empty,
    ''' the CUControl's own container is used.
    ''' </summary>
    Private mContainer As String

    ''' <summary>
    ''' Starts as an empty collection so the Count test in getParentContainer still works when no
    ''' suitable ancestor is found.
    ''' </summary>
    Private mQuestions As New Questions

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    ''' <summary>
    ''' Walks upward from the parent and stops at the first CUControl or at the first repeater item
    ''' owned by a CUFormFields; items of other repeaters are passed over.
    ''' </summary>
    Private Sub getParentContainer()
        Dim ctl As System.Web.UI.Control = Me.Parent
        Do While (Not ctl Is Nothing)

            If TypeOf ctl Is CUControl Then
                Dim cuCtl As CUControl = CType(ctl, CUControl)
                If mContainer <> "" Then
                    mQuestions = cuCtl.Container.Containers(mContainer).Questions
                Else
                    mQuestions = cuCtl.Container.Questions
                End If
                Exit Do
            ElseIf TypeOf ctl Is RepeaterItem Then
                Dim itm As RepeaterItem = CType(ctl, RepeaterItem)
                If TypeOf itm.Parent Is CUFormFields Then
                    Dim frmFields As CUFormFields = CType(itm.Parent, CUFormFields)
                    mQuestions = frmFields.Questions
                    ' ItemIndex counts from zero while Item is read from one here, so the third
                    ' repeater item (ItemIndex 2) gets question 3; this replaces any question
                    ' assigned through the Question property.
                    mQuestion = mQuestions.Item(itm.ItemIndex + 1)
                    Exit Do
                End If
            End If
            ctl = ctl.Parent
        Loop

        ' Name is used only when no question has been found yet, so a question set through the
        ' property or by the repeater wins over Name.
        If mQuestions.Count > 0 And mQuestion Is Nothing And mName <> "" Then
            ' A numeric Name such as "3" picks the third question by position; any other text is
            ' used as a key.
            If IsNumeric(mName) Then
                mQuestion = CType(mQuestions.Item(CInt(mName)), Question)
            Else
                mQuestion = CType(mQuestions.Item(mName), Question)
            End If
        End If

    End Sub


    Public Property Question() As Question
        Get
            Return mQuestion
        End Get
        Set(ByVal Value As Question)
            mQuestion = Value
        End Set
    End Property

    Public Property HtmlID() As String
        Get
            Return mHtmlID
        End Get
        Set(ByVal Value As String)
            mHtmlID = Value
        End Set
    End Property

    Public Property Container() As String
        Get
            Return mContainer
        End Get
        Set(ByVal Value As String)
            mContainer = Value
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return mTag
        End Get
        Set(ByVal Value As String)
            mTag = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property [Property]() As String
        Get
            Return mProperty
        End Get
        Set(ByVal value As String)
            mProperty = value
        End Set
    End Property

    <Bindable(True), _
    Category("Appearance"), _
    DefaultValue("")> _
    Public Property TagClass() As String
        Get
            Return mClass
        End Get

        Set(ByVal Value As String)
            mClass = Value
        End Set

    End Property

    ''' <summary>
    ''' Resolving runs on every render, so Container, Name and the control's place in the tree must
    ''' be set before rendering; if no question is found, nothing is written.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        getParentContainer()
        If Not mQuestion Is Nothing Then
            'if question type = text, render only text
            If mQuestion.Properties("QuestionType").Value = "8" Then
                RenderOnlyText(writer)
                Exit Sub
            End If
            ' For "li", only the opening tag with the question's CssClass is written and the
            ' method returns, so no property, field or validation markup follows.
            If mTag = "li" Then
                writer.WriteBeginTag("li")
                If mQuestion.Properties("CssClass").Value <> "" Then
                    writer.WriteAttribute("class", mQuestion.Properties("CssClass").Value)
                End If
                writer.Write(HtmlTextWriter.TagRightChar)
                Exit Sub
            Else
                If mTag <> "" Then
                    writer.WriteBeginTag(mTag)
                    If HtmlID <> "" Then writer.WriteAttribute("id", HtmlID)
                    If TagClass <> "" Then writer.WriteAttribute("class", TagClass)
                    ' The for target, "cu" plus the question Id, matches the id that
                    ' ObjectSetDropDown gives its select; type "0" questions get no for attribute.
                    If mTag = "label" And mQuestion.Properties("QuestionType").Value <> "0" Then writer.WriteAttribute("for", "cu" & mQuestion.Id)
                    writer.Write(HtmlTextWriter.TagRightChar)
                End If
            End If
            '*******************************************************
            'render Property
            '*******************************************************
            If Me.mProperty <> "" Then
                Select Case Me.mProperty.ToLower
                    Case "caption"
                        writer.Write(mQuestion.Caption)
                    Case "id"
                        writer.Write(mQuestion.Id)
                    Case "objname", "name"
                        writer.Write(mQuestion.ObjName)
                    Case "value"
                        writer.Write(Utility.EditorReplaceUmlaut(CType(mQuestion, Field).Value))
                    Case Else
                        writer.Write(mQuestion.Properties(mProperty).Value)
                End Select
                ' Whichever property was printed, a space and the result of mandatoryField are
                ' appended after it.
                writer.Write(" " & mQuestion.mandatoryField())
            Else
                'render formfield
                If mQuestion.Properties("QuestionType").Value = "2" And (Me.Question.Properties("ObjectSet").Value) <> "" Then
                    ObjectSetDropDown(writer)
                Else
                    writer.Write(mQuestion.FormField)
                End If

            End If

            If mTag <> "" Then writer.WriteEndTag(mTag)

            '*******************************************************
            'render validation tags 
            '*******************************************************
            If mQuestions.ParentObj.Fields("DisplayValidationCentral").Value <> "1" And mQuestion.Properties("Validate").Value <> "" And mTag <> "label" Then
                ' Each ;-separated rule adds at most one hidden div: "RequiredTextbox;Email"
                ' writes a vldEmpty div for the first token and a vld div for the second.
                For Each validation As String In mQuestion.Properties("Validate").Value.Split(CChar(";"))
                    Select Case validation
                        Case "RequiredTextbox", "EmptyText"
                            ' When the whole value is exactly "RequiredTextbox;EmptyText", one
                            ' vldEmpty div is written and the loop ends before the second token; a
                            ' value containing "None;EmptyText" ends the loop with no div.
                            If mQuestion.Properties("Validate").Value = "RequiredTextbox;EmptyText" Then
                                writer.Write(String.Format("<div id=""vldEmpty{0}"" style=""display:none""><span id=""vldSpanEmpty{0}"" class=""InLineValidateCaption""></span></div>", mQuestion.ObjName))
                                Exit For 'do not render vlEmail
                            Else
                                If mQuestion.Properties("Validate").Value.IndexOf("None;EmptyText") > -1 Then
                                    Exit For 'do not render vlEmail
                                Else
                                    writer.Write(String.Format("<div id=""vldEmpty{0}"" style=""display:none""><span id=""vldSpanEmpty{0}"" class=""InLineValidateCaption""></span></div>", mQuestion.ObjName))
                                End If
                            End If

                        ' Format rules write a div whose id is vld plus the question's ObjName,
                        ' distinct from the vldEmpty id used for emptiness.
                        Case "Email", "Digits", "Integers", "Decimal", "Phone", "Currency", "Boxes", "Date"
                            writer.Write(String.Format("<div id=""vld{0}"" style=""display:none""><span id=""vldSpan{0}"" class=""InLineValidateCaption""></span></div>", mQuestion.ObjName))
                    End Select
                Next

            End If
        End If
    End Sub
    '*******************************************************
    'render ObjectSetDropDown 
    '*******************************************************
    Public Sub ObjectSetDropDown(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' Builds a select whose name is the question's ObjName and whose id is "cu" plus its Id;
        ' option contents come from the question's answers and from the resolved object set.
        Dim objSet As New ObjectSet
        Dim valField, captionField As String
        Dim ObjectSetDropDown As String = ""
        Dim ObjectSetDropDownValue As String = ""
        Dim ObjectSetDropDownCaption As String = ""
        Dim i As Integer = 0

        '*************************
        'get object set
        '*************************
        Dim hasDependendCombo As Boolean
        Dim objectSetTargetQuestion As Question
        Dim createObjArray As String = ""
        Dim resId As Integer
        If Me.Question.Properties("ObjectSet").Value <> "" Then
            'We have a resource attribute for the object set
            If Integer.TryParse(Me.Question.Properties("ObjectSet").Value, resId) Then
                objSet.Load(resId)
            Else
                objSet = Me.Question.Parent.ObjectSets(Me.Question.Properties("ObjectSet").Value)
                If objSet.Id = 0 Then objSet = Me.Question.GetParentObjects(ObjectType.ObjectForUpdate)(1).ObjectSets(Me.Question.Properties("ObjectSet").Value)
            End If

        End If

        '*************************
        'add filter
        '*************************
        If Me.Question.Properties("TargetDropDown").Value <> "" Then
            objectSetTargetQuestion = mQuestions(Me.Question.Properties("TargetDropDown").Value)
            ObjectSetDropDown = objectSetTargetQuestion.Properties("ObjectSet").Value
            If ObjectSetDropDown <> "" And objectSetTargetQuestion.Answers.Count > 0 Then
                ObjectSetDropDownCaption = objectSetTargetQuestion.Answers.Item(1).Caption
                ObjectSetDropDownValue = CType(objectSetTargetQuestion.Answers.Item(1), Field).Value
                hasDependendCombo = True
            End If
        End If

        '*************************
        'render dropdown tag
        '*************************
        writer.WriteBeginTag("select")
        writer.WriteAttribute("name", Me.Question.ObjName)
        writer.WriteAttribute("id", "cu" & Me.Question.Id)
        If hasDependendCombo = True Then
            createObjArray = String.Format("var {0}Array = new Array();", Me.Question.ObjName) + Environment.NewLine
            ' The handler receives the array built below, the chosen index and the target select's
            ' id, "cu" plus the target question's Id.
            writer.WriteAttribute("onchange", String.Format("DropDownChange({0}Array,this.selectedIndex,'cu{1}')", Me.Question.ObjName, objectSetTargetQuestion.Id))
        End If
        writer.Write(HtmlTextWriter.TagRightChar)

        ' Without a resolved set (Id 0) or without answers, the select is written with no options.
        If objSet.Id > 0 AndAlso Me.Question.Answers.Count > 0 Then
            ' The first answer is not shown as an option; its Caption and Value name the container
            ' fields used for option text and option value.
            captionField = CType(Me.Question.Answers.Item(1), Answer).Caption
            valField = CType(Me.Question.Answers.Item(1), Answer).Value
            ' Answers from the second one on become fixed options placed ahead of the set's
            ' entries.
            For answerIndex As Integer = 2 To Me.Question.Answers.Count
                writer.WriteBeginTag("option")
                writer.WriteAttribute("value", CType(Me.Question.Answers.Item(answerIndex), Field).Value, True)
                writer.Write(HtmlTextWriter.TagRightChar)
                writer.WriteEncodedText(CType(Me.Question.Answers.Item(answerIndex), Answer).Caption)
                writer.WriteEndTag("option")
                ' i counts the options already written so array slots line up with selectedIndex:
                ' with two fixed options, the first container's entries go to slot 2, which
                ' matches selectedIndex 2.
                i += 1
            Next
            For Each cont As Container In objSet.Containers
                writer.WriteBeginTag("option")
                writer.WriteAttribute("value", cont.Fields(valField).Value, True)
                writer.Write(HtmlTextWriter.TagRightChar)
                writer.WriteEncodedText(cont.Fields(captionField).Value)
                writer.WriteEndTag("option")
                If hasDependendCombo Then
                    createObjArray &= Me.Question.ObjName & "Array[" & CStr(i) & "] = new Object();" + Environment.NewLine
                    ' Each slot maps the dependent set's caption-field value to its value-field
                    ' value, both escaped for JavaScript strings.
                    For Each depCont As Container In cont.ObjectSets(ObjectSetDropDown).Containers
                        createObjArray &= Me.Question.ObjName & "Array[" & CStr(i) & "]" & "['" & System.Web.HttpUtility.JavaScriptStringEncode(depCont.Fields(ObjectSetDropDownCaption).Value) & "']" & " = '" & System.Web.HttpUtility.JavaScriptStringEncode(depCont.Fields(ObjectSetDropDownValue).Value) & "';" + Environment.NewLine
                    Next
                    i += 1
                End If
            Next

        End If

        writer.WriteEndTag("select")
        ' createObjArray only gets text when a dependent combo was set up, so the script block
        ' appears only in that case.
        If createObjArray <> "" Then
            writer.WriteBeginTag("script")
            writer.WriteAttribute("type", "text/javascript")
            writer.Write(HtmlTextWriter.TagRightChar)
            writer.Write(createObjArray)
            writer.WriteEndTag("script")
        End If

    End Sub
    ''' <summary>
    ''' Writes a text-only question as an li whose padding and inner element come from the first
    ''' answer's properties; for any tag other than "li" it writes nothing.
    ''' </summary>
    Private Sub RenderOnlyText(ByVal writer As System.Web.UI.HtmlTextWriter)
        If mTag = "li" AndAlso Not mQuestion Is Nothing Then
            Dim nTop, nBottom As Integer
            Dim formatTitle As String
            Dim formatTitleVal As String
            nTop = 0
            nBottom = 0
            formatTitle = ""
            formatTitleVal = ""
            ' TryParse leaves 0 for a missing or non-numeric distance, and only positive values
            ' produce padding.
            Integer.TryParse(CType(mQuestion.Answers.Item(1), Answer).Properties("Top-DistanceInPixels").Value, nTop) 'Abstand oben
            Integer.TryParse(CType(mQuestion.Answers.Item(1), Answer).Properties("Bottom-DistanceInPixels").Value, nBottom) 'Abstand unten

            formatTitle = CType(Me.Question.Answers.Item(1), Answer).Properties("FormatTitle").Value.Trim


            If nTop > 0 Then formatTitleVal = String.Format("padding-top:{0}px", nTop)
            ' Bottom padding is placed in front of top padding: top 10 and bottom 5 give
            ' "padding-bottom:5px;padding-top:10px".
            If nBottom > 0 Then formatTitleVal = String.Format("padding-bottom:{0}px;{1}", nBottom, formatTitleVal)

            writer.WriteBeginTag("li")
            If mQuestion.Properties("CssClass").Value <> "" Then writer.WriteAttribute("class", mQuestion.Properties("CssClass").Value)
            If formatTitleVal.Length > 0 Then
                writer.WriteAttribute("style", formatTitleVal)
            End If
            writer.Write(HtmlTextWriter.TagRightChar)
            Dim celltext As String = Utility.EditorReplaceUmlaut(CType(mQuestion, Field).Value)
            ' An empty value leaves only the li opening tag, with no inner element.
            If Not String.IsNullOrEmpty(celltext) Then
                ' FormatTitle "1" to "4" selects p, h1, h2 or h3; any other value, including
                ' empty, gives a span, and all of them carry the class formfield-text-only.
                Select Case formatTitle
                    Case "1" 'Normal
                        writer.Write(String.Format("<p class=""{1}"">{0}</p>", celltext, "formfield-text-only"))
                    Case "2" 'Überschrift 1
                        writer.Write(String.Format("<h1 class=""{1}"">{0}</h1>", celltext, "formfield-text-only"))
                    Case "3" 'Überschrift 2
                        writer.Write(String.Format("<h2 class=""{1}"">{0}</h2>", celltext, "formfield-text-only"))
                    Case "4" 'Überschrift 3
                        writer.Write(String.Format("<h3 class=""{1}"">{0}</h3>", celltext, "formfield-text-only"))
                    Case Else
                        writer.Write(String.Format("<span class=""{1}"">{0}</span>", celltext, "formfield-text-only"))

                End Select
            End If
        End If
    End Sub
End Class
