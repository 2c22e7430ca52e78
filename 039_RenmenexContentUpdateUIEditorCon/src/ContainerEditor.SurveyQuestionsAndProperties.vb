' Renders the HTML editing form for a survey's questions and answers, writing markup straight to
' an HtmlTextWriter. SurveyQuestionList walks the questions and shows a full header only for a
' question that starts a new matrix group or has no MatrixId; each header is followed by
' SurveyAnswerList for that question's answers. MakeOption builds every select option and
' preselects the current value. The request values ActiveQuestion and ActiveAnswer decide which
' detail panels and delete buttons appear, and hidden fields echo them back so an open panel stays
' open after the next postback. The properties expose the edited container, a session-stored entry
' id and a workflow editor that is built on first use.
Imports Renmenex.ContentUpdate
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports Renmenex.Labelling

Partial Public Class ContainerEditor
    Inherits System.Web.UI.WebControls.WebControl


#Region " public methods "
    'this is the questionList for a survey template
    Public Sub SurveyQuestionList(ByVal questions As Questions, ByVal writer As HtmlTextWriter)
        ' Writes the whole question fieldset. questionType and matrixId are declared outside the
        ' loop on purpose, because their values carry from one question to the next.
        Dim surveyQuestion As Question
        Dim ControlId As String
        Dim matrixId As String
        Dim questionType As Integer

        ' The empty start value makes the first question always take the full header branch.
        matrixId = ""

        If questions Is Nothing Then Throw New ArgumentNullException("questions")
        If writer Is Nothing Then Throw New ArgumentNullException("writer")

        writer.Write("<tr><td colspan=""2"">")

        writer.Write("<fieldset class=""FormProperties"">")
        writer.Write("<legend>" & CULabelling.getString("QuestionsLabel") & "</legend>")

        'needed for the QuestionDetail Dialog
        writer.Write("<input type=""hidden"" name=""ActiveQuestion"" value=""" & HttpUtility.HtmlAttributeEncode(Current.Request("ActiveQuestion")) & """ />")
        ' Both values are HTML-attribute-encoded before they are echoed back. An absent request
        ' value is written as an empty value.
        writer.Write("<input type=""hidden"" name=""ActiveAnswer"" value=""" & HttpUtility.HtmlAttributeEncode(Current.Request("ActiveAnswer")) & """ />")

        ' PreviousActiveAnswer and MatrixQuestion always start empty here and are left to
        ' client-side script to fill.
        writer.Write("<input type=""hidden"" name=""PreviousActiveAnswer"" value="""" />")
        writer.Write("<input type=""hidden"" name=""MatrixQuestion"" value="""" />")

        writer.Write("<ul>")
        Dim matrixQuestionCount As Integer = 0

        Dim questionTypeValue As String
        For Each surveyQuestion In questions
            ' Posted field names are built from this prefix. For container 7 and question 42 it
            ' gives "CT7QId42", so the question type select is posted as "CT7QId42QuestionType".
            ControlId = "CT" & mContainer.Id & "QId" & surveyQuestion.Id

            ' A question with no Cols value gets the default "68" on its in-memory property before
            ' any markup is written.
            If surveyQuestion.Properties("Cols").Value = "" Then surveyQuestion.Properties("Cols").Value = "68"

            ' for the Matrix
            If matrixId <> surveyQuestion.Properties("MatrixId").Value Or surveyQuestion.Properties("MatrixId").Value = "" Then

                matrixQuestionCount += 1

                writer.Write("<li><label class=""s"">" & CULabelling.getString("QuestionTypeLabel") & "</label>")

                'the QuestionType is a double-Value. For e.g: 1;0= TextField, 0 = normal, 1 = Multiple

                Dim multipleAnswer As String = "0"
                ' An empty MultipleAnswer is treated as "0".
                If Not surveyQuestion.Properties("MultipleAnswer").Value = "" Then
                    multipleAnswer = surveyQuestion.Properties("MultipleAnswer").Value
                End If

                questionType = 0
                If Not surveyQuestion.Properties("QuestionType").Value = "" Then
                    ' Only the first character of QuestionType is used, so "5" and "51" both give
                    ' 5. A non-numeric first character makes the Integer conversion throw. On
                    ' matrix rows this line is skipped, so questionType keeps the value from the
                    ' group's first question.
                    questionType = CType(Left(surveyQuestion.Properties("QuestionType").Value, 1), Integer)
                End If

                ' For QuestionType "5" and MultipleAnswer "1" this gives "5;1", which preselects
                ' the matrix checkbox option below. If the pair matches none of the options, no
                ' option is marked selected.
                questionTypeValue = questionType & ";" & multipleAnswer

                writer.Write("<Select name=""" & ControlId & "QuestionType"" class=""m"" >")
                writer.Write(MakeOption(CULabelling.getString("OptionFieldLabel"), "0;0", questionTypeValue))
                writer.Write(MakeOption(CULabelling.getString("CheckboxLabel"), "0;1", questionTypeValue))
                writer.Write(MakeOption(CULabelling.getString("DropdownListLabel"), "2;0", questionTypeValue))
                writer.Write(MakeOption(CULabelling.getString("TextAnswerLabel"), "1;0", questionTypeValue))

                ' Questions whose parent object is a PollQuestion are not offered the two matrix
                ' types.
                If Not questions.ParentObj.ObjName = "PollQuestion" Then
                    writer.Write(MakeOption(CULabelling.getString("MatrixOptionLabel"), "5;0", questionTypeValue))
                    writer.Write(MakeOption(CULabelling.getString("MatrixCheckboxLabel"), "5;1", questionTypeValue))
                End If

                writer.Write("</Select>")

                ' questionDetail receives the question id; the ActiveQuestion value that comes
                ' back from the request then opens this question's detail panel.
                writer.Write("<input type=""submit"" name=""button"" class=""button"" OnClick=""questionDetail(" & surveyQuestion.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ />")
                'add a deletebutton if the detail is showing.
                If Current.Request("ActiveQuestion") = CStr(surveyQuestion.Id) Then
                    writer.Write("<input type=""button"" name=""Delete"" class=""button"" OnClick=""sendButton('DeleteQuestion',this)""  value=""" & CULabelling.getString("DeleteButton") & """ />")
                End If

                writer.Write("</li>" & vbCrLf)

                'Detail begin
                If Current.Request("ActiveQuestion") = CStr(surveyQuestion.Id) Then

                    writer.Write("<li class=""detail""><ul>")

                    ' ControlId is rebuilt with the same value it already holds for this question.
                    ControlId = "CT" & mContainer.Id & "QId" & surveyQuestion.Id

                    'remember the position
                    writer.Write("<li>")
                    ' Uses HtmlTextWriter's format overload. The position is read from the
                    ' question's relation to the edited container, not from the question itself.
                    writer.Write("<label>{0}</label><input type=""text"" name=""{1}Pos""  value=""{2}"" class=""xs"" /></li>", _
                       CULabelling.getString("PositionLabel"), ControlId, CStr(surveyQuestion.GetRelationTo(mContainer.Id).Position))
                    ' questionTypeValue is reused here to hold the wysiwyg flag: "1" selects
                    ' Wysiwyg, and "0" or any other value selects the text field option.
                    questionTypeValue = surveyQuestion.Properties("wysiwyg").Value

                    writer.Write("<li><label>" & CULabelling.getString("FieldTypeLabel") & "</label>")
                    writer.Write("<Select name=""" & ControlId & "QuestionFieldType"" class=""m"" >")
                    writer.Write(MakeOption(CULabelling.getString("TextfieldLabel"), "0", questionTypeValue))
                    writer.Write(MakeOption("Wysiwyg", "1", questionTypeValue))
                    writer.Write("</Select>")
                    writer.Write("</li>")

                    'Matrix
                    If Not questionType = 5 Then
                        'mandatory property
                        writer.Write("<li><label>{0}</label><input class=""checkbox"" type=Checkbox name=""{1}AnswerRequired""", _
                           CULabelling.getString("MandatoryLabel"), ControlId)

                        ' The checkbox is rendered checked only for the exact value "1". An
                        ' unchecked box posts nothing, so the absence of the field means not
                        ' required.
                        If surveyQuestion.Properties("AnswerRequired").Value = "1" Then
                            writer.Write(" checked ")
                        End If
                        writer.Write(" value=""1"" /></li>")
                    End If

                    Select Case questionType
                        ' Length and rows for a text answer come from the first answer (the answer
                        ' list is indexed from 1, as in SurveyAnswerList), not from the question's
                        ' own Cols value set above.
                        Case 1 'case TextArea(1)
                            'GetLength and Height
                            writer.Write("<li><label>{0}</label><input type=""text"" name=""{1}Cols""  value=""{2}"" class=""xs"" /></li>", _
                               CULabelling.getString("LengthLabel"), ControlId, HttpUtility.HtmlAttributeEncode(CType(surveyQuestion.Answers(1), Answer).Properties("Cols").Value))
                            writer.Write("<li><label>{0}</label><input type=""text"" name=""{1}Rows""  value=""{2}"" class=""xs"" /></li>", _
                               CULabelling.getString("RowsLabel"), ControlId, HttpUtility.HtmlAttributeEncode(CType(surveyQuestion.Answers(1), Answer).Properties("Rows").Value))
                            writer.Write("</li>")

                        Case 0, 5

                            ' Min and max answer fields appear only when MultipleAnswer has a
                            ' value at all, including "0".
                            If Not surveyQuestion.Properties("MultipleAnswer").Value = "" Then
                                writer.Write("<li><label>" & CULabelling.getString("MinAnswersLabel") & ":</label>")
                                writer.Write("<input type=""text"" name=""" & ControlId & "MinAnswers""  value=""" & HttpUtility.HtmlAttributeEncode(surveyQuestion.Properties("MinAnswers").Value) & """ class=""xs"" /></li>")

                                writer.Write("<li><label>" & CULabelling.getString("MaxAnswersLabel") & ":</label>")
                                writer.Write("<input type=""text"" name=""" & ControlId & "MaxAnswers""  value=""" & HttpUtility.HtmlAttributeEncode(surveyQuestion.Properties("MaxAnswers").Value) & """ class=""xs"" /></li>")
                            End If

                            ' Plain option or checkbox questions get the vertical or horizontal
                            ' design choice. Matrix questions instead show their MatrixId in an
                            ' input with a disabled attribute.
                            If Not questionType = 5 Then

                                writer.Write("<li><label>" & CULabelling.getString("QuestionDesignLabel") & ":</label>")
                                writer.Write("<Select Name=""" & ControlId & "QuestionDesign"" class=""m"" >")
                                writer.Write(MakeOption(CULabelling.getString("VerticalLabel"), "1", surveyQuestion.Properties("QuestionDesign").Value))
                                writer.Write(MakeOption(CULabelling.getString("HorizontalLabel"), "2", surveyQuestion.Properties("QuestionDesign").Value))
                                writer.Write("</Select>")
                                writer.Write("</li>")
                            Else
                                writer.Write("<li><label>" & CULabelling.getString("MatrixNameLabel") & ":</label>")
                                writer.Write("<input type=""text"" disabled=""false"" name=""" & ControlId & "MatrixId""  value=""" & HttpUtility.HtmlAttributeEncode(surveyQuestion.Properties("MatrixId").Value) & """ class=""xs"" ></li>")

                            End If

                    End Select
                    writer.Write("</ul></li>" & vbCrLf)
                End If
                'Detail end on title level

                writer.Write("<li><label class=""s"">" & CULabelling.getString("NumberOptionalLabel") & "</label>")
                ' The question number and the question text are written for every header, outside
                ' the active-detail block.
                writer.Write("<input type=""text"" name=""" & ControlId & "QuestionNumber""  value=""" & HttpUtility.HtmlAttributeEncode(surveyQuestion.Properties("QuestionNumber").Value) & """ class=""xs"" /></li>")

                writer.Write("<li><label class=""s"">" & CULabelling.getString("QuestionLabel") & "</label>")
                If surveyQuestion.Properties("wysiwyg").Value = "1" Then
                    ' MaskBox markup has every "Id" plus question id replaced by ControlId. For
                    ' question 42 in container 7, "Id42" becomes "CT7QId42", so the posted names
                    ' match the other fields of this question.
                    writer.Write("<div class=""WYSIWYGQuestion"">" & CType(surveyQuestion, Field).MaskBox().Replace("Id" & surveyQuestion.Id, ControlId) & "</div>")
                Else
                    writer.Write(CType(surveyQuestion, Field).MaskBox().Replace("Id" & surveyQuestion.Id, ControlId))
                End If
                writer.Write("</li>")

                writer.Write("<li class=""answer"">")
                ' The answer list is rendered once per header, so a matrix group lists only the
                ' answers of its first question.
                SurveyAnswerList(surveyQuestion, writer)
                writer.Write("</li>")

                ' Remembering this MatrixId makes the next question skip the header when it
                ' belongs to the same matrix.
                matrixId = surveyQuestion.Properties("MatrixId").Value
            End If

            'Ausgabe der Matrix Fragen
            If questionType = 5 Then
                ' The nested row list opens only at matrix position 1. The close at the last
                ' position must balance it, or the surrounding list markup is left unbalanced.
                If GetActualMatrixPosition(questions, surveyQuestion.Properties("MatrixId").Value, surveyQuestion.Id) = 1 Then
                    writer.Write("<li class=""answer""><ul>")
                End If
                'question to matrix
                writer.Write("<li><label class=""s"">" & CULabelling.getString("DetailQuestionLabel") & " " & GetActualMatrixPosition(questions, surveyQuestion.Properties("MatrixId").Value, surveyQuestion.Id) & "</label>")
                writer.Write("<input type=""text"" size=""50"" name=""" & ControlId & "DetailQuestion""  value=""" & HttpUtility.HtmlAttributeEncode(surveyQuestion.Properties("DetailQuestion").Value) & """ />")
                writer.Write("<input type=""submit"" name=""button"" class=""button"" OnClick=""questionDetail(" & surveyQuestion.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ />")


                'add a deletebutton if the detail is showing.
                If Current.Request("ActiveQuestion") = CStr(surveyQuestion.Id) Then
                    ' Unlike the header delete button, MatrixButton is passed the row's own
                    ' question id, so the delete targets this row rather than the active header.
                    writer.Write("<input type=""button"" name=""Delete"" class=""button"" OnClick=""MatrixButton('DeleteQuestion','" & surveyQuestion.Id & "',this)"" value=""" & CULabelling.getString("DeleteButton") & """ /> ")

                    writer.Write("<div class=""MatrixQuestionDetail"">")

                    'mandatory property
                    writer.Write(CULabelling.getString("MandatoryLabel") & " <input class=""checkbox"" type=Checkbox name=""" & ControlId & "AnswerRequired""")

                    ' Each matrix row has its own required flag, because the header-level checkbox
                    ' is skipped for type 5.
                    If surveyQuestion.Properties("AnswerRequired").Value = "1" Then
                        writer.Write(" checked ")
                    End If
                    writer.Write(" value=""1"" />")

                    writer.Write("</div>")
                End If

                writer.Write("</li>")

                'close the Matrix
                If GetMatrixQuestionCount(questions, surveyQuestion.Properties("MatrixId").Value) = _
                                                GetActualMatrixPosition(questions, surveyQuestion.Properties("MatrixId").Value, surveyQuestion.Id) Then
                    writer.Write("</ul></li>")
                    writer.Write("<div class=""action""><input type=""button"" name=""button"" OnClick=""MatrixButton('CopyQuestion','" & surveyQuestion.Id & "',this)"" value=""" & CULabelling.getString("CopyQuestionButton") & """ /></div>")
                    writer.Write("<li><hr></li>")
                End If

            Else
                ' Non-matrix questions end with a separator right away.
                writer.Write("<li><hr></li>")

            End If


        Next

        writer.Write("</ul>")
        ' A QuickPoll parent gets no button to add questions.
        If Not questions.ParentObj.ObjName = "QuickPoll" Then
            writer.Write("<div class=""action""><input type=""button"" name=""button"" class=""button"" OnClick=""sendButton('AddQuestion',this)"" value=""" & CULabelling.getString("NewQuestionButton") & """ /></div>")
        End If
        writer.Write("</fieldset>")
    End Sub

    ''' <summary>
    ''' Lists the answers of one question, indexed from 1 to Count. A detail panel is shown only for
    ''' the active answer of a question that has no MatrixId.
    ''' </summary>
    Private Sub SurveyAnswerList(ByVal surveyQuestion As Question, ByVal writer As HtmlTextWriter)
        Dim surveyAnswer As Answer
        Dim i As Integer
        Dim ControlId As String
        Dim GotoQuestion As String
        Dim relatedContainers As Objects
        Dim blockSet As ObjectSet
        Dim count As Integer
        Dim iBlock As Integer
        Dim answerCount As Integer

        writer.Write("<ul>")
        answerCount = surveyQuestion.Answers.Count

        For i = 1 To answerCount
            surveyAnswer = surveyQuestion.Answers(i)
            ' Each answer's Css is set to "m" before MaskBox renders it, so its input box takes
            ' that class.
            surveyAnswer.Css = "m"
            ' Answer fields use the prefix "Id" plus the answer id. Unlike question fields, they
            ' carry no container prefix.
            ControlId = "Id" & surveyAnswer.Id
            writer.Write("<li><label class=""s"">" & CULabelling.getString("AnswerLabel") & " " & i & "</label>" & CType(surveyAnswer, Field).MaskBox())
            writer.Write("<input type=""submit"" name=""button"" class=""button"" OnClick=""answerDetail(" & surveyAnswer.Id & ",this)"" value=""" & CULabelling.getString("DetailButton") & """ />")
            'add a deletebutton if the detail is showing.
            If Current.Request("ActiveAnswer") = CStr(surveyAnswer.Id) Then
                writer.Write("<input type=""button"" name=""Delete"" class=""button"" OnClick=""sendButton('DeleteAnswer',this)""  value=""" & CULabelling.getString("DeleteButton") & """ />")
            End If

            writer.Write("</li>" & vbCrLf)

            If surveyQuestion.Properties("MatrixId").Value = "" Then
                If Current.Request("ActiveAnswer") = CStr(surveyAnswer.Id) Then
                    'show the answerDetail
                    writer.Write("<li class=""detail"">")
                    ' Calling answerDetail with 0 matches no answer id, which closes the panel on
                    ' the next round trip.
                    writer.Write("<p class=""close"" OnClick=""answerDetail(0,this)"" ></p>")
                    writer.Write("<ul>")
                    'position
                    writer.Write("<li><label>" & CULabelling.getString("PositionLabel") & "</label><input type=""text"" name=""" & ControlId & "Pos""  value=""" & surveyAnswer.GetRelationTo(surveyQuestion.Id).Position & """ class=""xs"" /></li>")

                    writer.Write("<li><label>" & CULabelling.getString("PointsLabel") & "</label><input type=""text"" name=""" & ControlId & _
                       "Points"" value=""" & HttpUtility.HtmlAttributeEncode(surveyAnswer.Properties("points").Value) & """ class=""xs"" /></li>")

                    writer.Write("<li><label>" & CULabelling.getString("TextBoxAnswerLabel") & "</label><input class=""checkbox"" type=Checkbox name=""" & ControlId & "TextAnswer""")
                    If surveyAnswer.Properties("TextAnswer").Value = "1" Then
                        writer.Write(" checked ")
                    End If
                    writer.Write(" value=""1"" /></li>")


                    'Sprungfragen:
                    'read the subtemplates from this question: all subtemplates which are at the moment in the question inserted are not set.
                    'are there subtemplates set?
                    relatedContainers = surveyQuestion.GetParentObjects(Enumerations.ObjectTypeEnum.CUContainer)

                    If relatedContainers.Count > 0 Then
                        'yes, fill a objectSet with these Containers
                        blockSet = New ObjectSet()
                        blockSet.Load(relatedContainers(1).Id)

                        GotoQuestion = surveyAnswer.Properties("GOTOQuestion").Value

                        writer.Write("<li><label>GOTO</label>")
                        writer.Write("<Select Name=""" & ControlId & "GOTOQuestion"" class=""m"" >")
                        ' The blank first option lets the user choose no jump; it is preselected
                        ' when GOTOQuestion is empty.
                        writer.Write(MakeOption("", "", GotoQuestion))

                        count = blockSet.Containers.Count

                        ' Labels start at 2 and each is paired with the entry one lower. With 3
                        ' containers this gives "2. Frageblock" for Containers(1) and "3.
                        ' Frageblock" for Containers(2). With one container or none, only the
                        ' blank option appears.
                        For iBlock = 2 To count
                            writer.Write(MakeOption(iBlock & ". Frageblock", blockSet.Containers(iBlock - 1).Id.ToString, GotoQuestion))
                        Next

                        writer.Write("</Select>")
                        writer.Write("</li>")
                        'GOTO Text
                        writer.Write("<li><label>GOTO Text</label><input type=""text"" class=""xs"" name=""" & ControlId & "GOTOText"" value=""" & HttpUtility.HtmlAttributeEncode(surveyAnswer.Properties("GOTOText").Value) & """ /></li>")

                        ' The client-side maxlength of 4 limits what can be typed in the browser;
                        ' the posted value itself is not checked here.
                        writer.Write("<li><label>" & CULabelling.getString("MaxLengthLabel") & "</label><input type=""text"" class=""xs"" maxlength=""4"" name=""" & ControlId & "MaxLength"" value=""" & HttpUtility.HtmlAttributeEncode(surveyAnswer.Properties("MaxLength").Value) & """ /></li>")
                    End If

                    writer.Write("</ul></li>")
                End If
            End If
        Next
        writer.Write("</ul>")
        ' Every question, including matrix heads, gets an add-answer button keyed by the question
        ' id.
        writer.Write("<div class=""action""><input type=""button"" name=""button"" OnClick=""AddSurveyAnswer('" & surveyQuestion.Id & "',this)"" value=""" & CULabelling.getString("NewAnswerButton") & """ /></div>")
    End Sub

    ''' <summary>
    ''' Builds one option tag and marks it selected only on an exact string match. For value "0;1"
    ''' and current value "0;1" it adds selected="selected"; "0;1 " would not match. Text and value
    ''' are written without encoding.
    ''' </summary>
    Private Function MakeOption(ByVal text As String, ByVal value As String, ByVal currentValue As String) As String
        Dim returnStr As String

        returnStr = "<option value=""" & value & """ "
        If currentValue = value Then
            returnStr = returnStr & "selected=""selected"""
        End If
        returnStr = returnStr & ">" & text & "</option>"

        MakeOption = returnStr

    End Function


#End Region

#Region "PropertyProcedures"

    Public Property EntryID_Inserted() As Integer
        Get
            ' The value lives in the session under a fixed key, so it is shared by every
            ' ContainerEditor in the same session. A missing entry reads as 0.
            If HttpContext.Current.Session("_EntryID_Inserted_") Is Nothing Then
                Return 0
            Else
                ' Convert.ToInt32 throws if the stored value cannot be converted.
                Return Convert.ToInt32(HttpContext.Current.Session("_EntryID_Inserted_"))
            End If
        End Get
        Set(ByVal value As Integer)
            HttpContext.Current.Session("_EntryID_Inserted_") = value
        End Set
    End Property

    Public Property Container() As Container
        Get
            Return mContainer
        End Get
        Set(ByVal Value As Container)
            mContainer = Value
        End Set
    End Property

    Public Property Containers() As Containers
        Get
            Return mContainers
        End Get
        Set(ByVal value As Containers)
            mContainers = value
        End Set
    End Property

    Public Property WorkflowWebUI() As WorkflowEditor
        Get
            ' Built on first read and bound to the Save event's workflow of mContainer. The
            ' Container property must therefore be set before the first read. Later changes to the
            ' container do not rebuild it.
            If mWorkflowWebUI Is Nothing Then
                mWorkflowWebUI = New WorkflowEditor
                mWorkflowWebUI.Workflow = mContainer.Events("Save").Workflow
                ' The current active flag is copied once here. IsActive's setter keeps it in step
                ' afterwards.
                mWorkflowWebUI.isActive = misActive
                mWorkflowWebUI.LoadData()
            End If

            Return mWorkflowWebUI
        End Get
        Set(ByVal value As WorkflowEditor)
            ' Assigning Nothing makes the next read build a new editor from the container.
            mWorkflowWebUI = value
        End Set
    End Property

    Public Property OpenPath() As String
        Get
            Return mOpenPath
        End Get
        Set(ByVal value As String)
            mOpenPath = value
        End Set
    End Property

    Public Property Level() As Integer
        Get
            Return mLevel
        End Get
        Set(ByVal value As Integer)
            mLevel = value
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return misActive
        End Get
        Set(ByVal value As Boolean)
            misActive = value
            ' Changes made after the workflow editor exists are passed on to it. Before it exists,
            ' the getter picks up misActive when it is built.
            If Not mWorkflowWebUI Is Nothing Then mWorkflowWebUI.isActive = value
        End Set
    End Property

#End Region

End Class
