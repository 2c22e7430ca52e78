/*
 * Runs a multi-page survey: each page is one container from the SurveyQuestionList object set, and
 * the current page number is kept in the CurrentPosition hidden field. On the first request,
 * Page_Load moves from position 0 to page 1 and renders it. On a postback, Page_Load collects the
 * posted checkbox, radio button and text answers into lists, which the button click handlers then
 * use. Forward saves the answers, checks the mandatory questions and advances only when they pass;
 * Back saves and moves one page back without checking. MinEditableContainer, kept in ViewState,
 * records the furthest page reached, so earlier pages can be shown read-only when the survey
 * disables overwriting. Rendering a page loads its container, computes the progress bar and builds
 * the question HTML, in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class surveyquestion : CUControl
    {
        protected Obj SurveyContainer;
        protected Obj QuestionContainerList;
        protected Obj QuestionContainer;
        protected Obj ProgressObj;
        protected Answer Answer;
        /*parameters from the URI*/
        public int Language;
        public string Ticket;
        public string ContactID;
        public string SurveyID;

        /*properties not stored in ViewState*/
        protected string LabellingCode;
        /// <summary>
        /// Holds the MatrixID of the matrix question rendered last. GenerateMatrix compares against
        /// it to decide whether a new matrix table, with its header, must be opened.
        /// </summary>
        protected string LastMatrixQuestionID = "";
        /// <summary>
        /// The 1-based number of the next row within the current matrix table. It is reset to 1
        /// when the header is written and incremented after each row.
        /// </summary>
        protected int ActualMatrixQuestion;
        protected TextBox TicketID;
        /// <summary>
        /// The number of questions in the current container that share the current MatrixID,
        /// computed when a matrix header is written.
        /// </summary>
        protected int CountMatrixQuestion;
        /// <summary>
        /// A text template from the CurrentQuestion field. ProgressBar replaces its
        /// [CurrentQuestion] and [TotalQuestion] placeholders.
        /// </summary>
        protected string QuestionInfo;
        protected Survey Survey;
        protected HtmlGenericControl ProgressLabel;
        protected HtmlGenericControl PercentBar;
        protected HtmlGenericControl PercentLabel;
        protected HtmlGenericControl QuestionLabel;
        protected HtmlGenericControl WarningPart;
        protected HtmlGenericControl WarningPartText;
        protected HtmlGenericControl QuestionPart;
        protected Button BackButton;
        protected Button ForwardButton;
        /// <summary>
        /// These three lists are filled from the posted form on every postback in Page_Load.
        /// CheckQuestionIsAnsweredInRequestData reads them, so they must be filled before any click
        /// handler checks answers.
        /// </summary>
        protected List<int> selectedCheckboxAnswers = new List<int>();
        protected List<int> selectedRadiobuttonAnswers = new List<int>();
        protected List<KeyValuePair<int, string>> selectedTextboxAnswers = new List<KeyValuePair<int, string>>();
        /// <summary>
        /// The highest page position the user has reached, stored in ViewState so it survives
        /// postbacks. It reads as 0 until it is first set. Pages below it are locked when
        /// DisableOverwrite is "1".
        /// </summary>
        public int MinEditableContainer
        {
            get
            {
                // The boxed ViewState value is read as int?, so a missing or non-int entry falls
                // back to 0.
                return ViewState["MinEditableContainer"] as int? ?? 0;
            }
            set
            {
                ViewState["MinEditableContainer"] = value;
            }
        }

        protected void Page_Load(object sender, EventArgs e)
        {
            //The page contains hidden fields for the survey navigation. Now they are checked for consistency.

            //init
            Survey = new Survey();

            #region check hidden fields and fill if necessary
            /* Here hidden fields instead of Request.Cookies[] are used to fill local variables.
             * 
             * Note: Not using these hidden fields might result in an entire loss of information, since the code
             * below will not be executed properly without them
             * 
             */

            //CurrentPosition bzw. HiddenFields-Init prüfen:
            if (((HtmlInputHidden)this.Page.FindControl("CurrentPosition")).Value == "")
            {
                //Wenn auch hier kein Wert existiert, dann muss auf den ersten Container positioniert werden
                ((HtmlInputHidden)this.Page.FindControl("CurrentPosition")).Value = "0";
            }

            #endregion

            // The SurveyQuestionList object set supplies the ordered page containers that all
            // navigation and progress code indexes into.
            QuestionContainerList = Container.ObjectSets["SurveyQuestionList"];
            QuestionInfo = Container.Fields["CurrentQuestion"].Value;

            ProgressLabel.InnerText = this.Container.Fields["ProgressBar"].Value;

            BackButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(this.Container.Fields["BackButton"].Value, true);
            ForwardButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(this.Container.Fields["ForwardButton"].Value, true);

            // On the first request, CurrentPosition is "0", so Movement.Next gives page 1. Answers
            // are never disabled on this first render.
            if (!IsPostBack)
            {
                LoadQuestionContainerAndRenderProgressBarAndQuestion (GetContainerPosition (Movement.Next), false);
            }
            else
            {
                // The answer lists are collected here because Load runs before postback event
                // handlers such as ForwardButton_Click, which rely on them.
                selectedCheckboxAnswers = GetCheckboxAnswers();
                selectedRadiobuttonAnswers = GetRadiobuttonAnswers();
                selectedTextboxAnswers = GetTextboxAnswers();
            }
        }

        protected enum Movement
        {
            Stay, Next, Previous
        }

        #region navigation
        protected int GetContainerPosition(Movement movement)
        {
            // Stays 0 only when CurrentPosition is empty. Otherwise the result is always clamped
            // into the range 1 to the page count.
            int nextContainerPos = 0;

            string sNextContainerPos = ((HtmlInputHidden)this.Page.FindControl ("CurrentPosition")).Value;

            if (sNextContainerPos != "")
            {
                // Convert.ToInt32 throws if the hidden field holds non-numeric text.
                nextContainerPos = Convert.ToInt32(sNextContainerPos);
                switch (movement)
                {
                    case Movement.Next:
                        nextContainerPos++;
                        break;
                    case Movement.Previous:
                        nextContainerPos--;
                        break;
                    case Movement.Stay:
                    default:
                        break;
                }
                // Clamping example with 3 pages: from "3", Next gives 4, which becomes 3; from
                // "1", Previous gives 0, which becomes 1; from "0", Next gives 1.
                if (nextContainerPos <= 0)
                    nextContainerPos = 1;
                else if (nextContainerPos > QuestionContainerList.Containers.Count)
                    nextContainerPos = QuestionContainerList.Containers.Count;
             }
            return nextContainerPos;
        }

        /// <summary>
        /// prepares the next container for loading questions from
        /// </summary>
        /// <param name="ContainerPosition"></param>
        private void LoadQuestionContainer(int ContainerPosition)
        {
            // The default onclick for both buttons is NextContainer('0'). The first-page and
            // last-page cases below add the same attribute again, so their value replaces the
            // default.
            BackButton.Attributes.Add ("onclick", "NextContainer('0');");
            ForwardButton.Attributes.Add ("onclick", "NextContainer('0');");
            // Backbutton behaves differently on first page
            if (ContainerPosition == 1)
            {
                BackButton.Attributes.Add ("onclick", "NextContainer('2');");
            }

            // Forwardbutton behaves differently on last page
            if (ContainerPosition == QuestionContainerList.Containers.Count)
            {
                ForwardButton.Attributes.Add ("onclick", "NextContainer('1');");
            }

            // The container is looked up by the same position value that is stored in
            // CurrentPosition. SurveyContainer and QuestionContainer refer to the same object
            // after this.
            this.QuestionContainer = QuestionContainerList.Containers[ContainerPosition];
            this.SurveyContainer = this.QuestionContainer;

            // store ContainerPosition value

            ((HtmlInputHidden)this.Page.FindControl("CurrentPosition")).Value = ContainerPosition.ToString();
            ((HtmlInputHidden)this.Page.FindControl("ContainerID")).Value = this.QuestionContainerList.Containers[ContainerPosition].Id.ToString();

            try
            {
                // When the container has no MandatoryWarning field, a fixed German fallback text
                // is used; if that assignment also fails, both errors are logged and nothing else
                // happens.
                this.WarningPartText.InnerHtml = QuestionContainer.Fields["MandatoryWarning"].Value;

            }
            catch (Exception ex)
            {
                DevLog.Write ("surveyquestion.ascx.cs -> LoadQuestionContainer(int ContainerPosition)", "Fields[MandatoryWarning] probably does not exist. " + ex.Message);
                try
                {

                    this.WarningPartText.InnerHtml = "Wir bitten Sie alle Fragen zu beantworten. Herzlichen Dank!";
                }
                catch (Exception ex2)
                {
                    DevLog.Write ("surveyquestion.ascx.cs -> LoadQuestionContainer(int ContainerPosition)", "this.WarningPartText probably does not exist. " + ex2.Message);
                }
            }

        }

        /// <summary>
        /// Render Container questions into html code.
        /// Calculates if the container allows modifying: if overwriting is disabled
        /// for the survey and the container lies before the first editable container,
        /// no modifications are allowed.
        /// The result of the check is returned indirectly through the
        /// disableAnswers property of the correspondig radiobuttons and
        /// checkboxes
        /// 
        /// Each question is checked against the data sent through post.
        /// </summary>
        /// <param name="containerPos"></param>
        /// <returns>true if all questions were answered /false otherwise</returns>
        private bool GenerateQuestion(int containerPos)
        {
            ((HtmlInputHidden)this.Page.FindControl("ContainerID")).Value = this.SurveyContainer.Id.ToString();
            string HTMLCode = "";
            bool disableAnswers = false;
            bool answersValid = true;

            if (QuestionContainer != null)
            {
                if (QuestionContainer.Questions != null && QuestionContainer.Questions.Count > 0)
                {
                    if (this.CheckForLocking)
                    {
                        // Locking applies only when DisableOverwrite is "1" and the page lies
                        // before the furthest page reached. For example, with MinEditableContainer
                        // 4, page 2 is rendered disabled and page 4 is not.
                        disableAnswers = (containerPos < this.MinEditableContainer);
                    }

                    foreach (Question SurveyQuestion in this.SurveyContainer.Questions)
                    {
                        // answersValid ends up false if any question on the page, required or not,
                        // has no posted answer.
                        if (!CheckQuestionIsAnsweredInRequestData(SurveyQuestion))
                        {
                            answersValid = false;
                        }

                        //matrix-questions
                        if (SurveyQuestion.Properties["QuestionType"].Value == "5")
                            HTMLCode += GenerateMatrix(SurveyQuestion, disableAnswers);
                        //normal-questions
                        else
                        {
                            bool required = false;
                            try
                            {
                                // When AnswerRequired is missing, the question is logged and
                                // rendered as optional, without the mandatoryQuestion marker.
                                required = SurveyQuestion.Properties["AnswerRequired"].Value == "1";
                            }
                            catch
                            {
                                DevLog.Write ("surveyquestion.ascx -> GenerateQuestion(int containerPos)", "Surveyquestion.Properties[AnswerRequired] is not defined");
                            }
                            //question header
                            HTMLCode += "<div class=\"question\">";
                            if (required)
                            {
                                HTMLCode += "<div class=\"mandatoryQuestion\"> </div>";
                            }
                            HTMLCode += "<span>" + SurveyQuestion.Properties["QuestionNumber"].Value + "</span>";
                            HTMLCode += "<p>" + SurveyQuestion.Value + "</p>";

                            //possible answers
                            HTMLCode += "</div><div class=\"inner\">";
                            HTMLCode += SurveyQuestion.SurveyField (disableAnswers, required);
                            // end field
                            HTMLCode += "</div>";
                        }
                    }
                }
            }
            QuestionPart.InnerHtml = HTMLCode;
            return answersValid;
        }

        private bool CheckForLocking
        {
            get
            {
                // This is true only when the survey property DisableOverwrite is exactly "1".
                bool disableAns = this.Survey.Properties["DisableOverwrite"].Value == "1";
                return disableAns;
            }
        }

        protected bool CheckQuestionIsAnsweredInRequestData(Question question)
        {
            // Despite its name, errorFound becomes true when an answer is found. The method
            // returns true as soon as any of the question's answer ids is a posted checkbox or
            // radio value, or a posted text entry that is not empty. For example, answer 42 with
            // text field "Id42" set to "yes" gives true, while an empty text gives false.
            bool errorFound = false;
            foreach (Answer answer in question.Answers)
            {
                if (errorFound)
                    break;
                foreach (int checkboxSelectedAnswerId in selectedCheckboxAnswers)
                {
                    if (answer.Id == checkboxSelectedAnswerId)
                    {
                        errorFound = true;
                        break;
                    }
                }

                if (errorFound)
                    break;
                foreach (int radioSelectedAnswerId in selectedRadiobuttonAnswers)
                {
                    if (answer.Id == radioSelectedAnswerId)
                    {
                        errorFound = true;
                        break;
                    }
                }

                if (errorFound)
                    break;
                foreach (KeyValuePair<int, string> textSelectedAnswer in selectedTextboxAnswers)
                {
                    if (answer.Id == textSelectedAnswer.Key)
                    {
                        if (!string.IsNullOrEmpty(textSelectedAnswer.Value))
                        {
                            errorFound = true;
                            break;
                        }
                    }
                }
            }
            return errorFound;
        }

        private string GenerateMatrix(Question MatrixQuestion, bool disableInput)
        {
            string HTMLCode = "";
            int PositionCount = 0;
            string CurrentCSS = "";
            bool required = false;

            try
            {
                // A missing AnswerRequired property is logged and the row is treated as optional.
                required = MatrixQuestion.Properties["AnswerRequired"].Value == "1";
            }
            catch
            {
                DevLog.Write ("surveyquestion.ascx -> GenerateQuestion(int containerPos)", "Surveyquestion.Properties[AnswerRequired] is not defined");
            }
            #region Set Header
            // Generate Matrix-Question-Header if it's the first question of the matrix
            if (LastMatrixQuestionID != MatrixQuestion.Properties["MatrixID"].Value)
            {
                HTMLCode += "<div class=\"question\">";
                HTMLCode += "<span>" + MatrixQuestion.Properties["QuestionNumber"].Value + "</span>";
                HTMLCode += "<p>" + MatrixQuestion.Value + "</p>";
                HTMLCode += "</div><div class=\"inner\">";

                // for displaying question-number in table
                CountMatrixQuestion = this.CountMatrix(MatrixQuestion.Properties["MatrixID"].Value);

                HTMLCode += "<table class=\"matrix_table\">";
                HTMLCode += "<tr>";
                // A matrix with more than one row gets two extra leading columns, for the row
                // number and the detail question. A single-row matrix shows only the answer cells.
                if (CountMatrixQuestion != 1)
                {
                    HTMLCode += "<th></th><th></th>";
                }

                foreach (Answer MatrixAnswer in MatrixQuestion.Answers)
                {
                    // To display long columns and long tables fine
                    CurrentCSS = this.SetCSS(MatrixAnswer.Value);
                    HTMLCode += "<th class=\"" + CurrentCSS + "\">" + MatrixAnswer.Value + "</th>";
                }

                HTMLCode += "</tr>";
                ActualMatrixQuestion = 1;
            }
            #endregion
            // Generate Matrix-Question-Cells and input-fields
            HTMLCode += "<tr>";
            if (CountMatrixQuestion != 1)
            {
                HTMLCode += "<td class=\"ntd\">" + ActualMatrixQuestion + ".";
                if (required)
                {
                    HTMLCode += "<div class=\"mandatoryMatrixQuestionNumberPostfix\"></div>";
                }
                HTMLCode += "</td><td class=\"qtd\">" + MatrixQuestion.Properties["DetailQuestion"].Value;
                if (required)
                {
                    HTMLCode += "<div class=\"mandatoryMatrixQuestionDetailQuestionPostfix\"></div>";
                }
                HTMLCode += "</td>";
            }
            foreach (Answer MatrixAnswer in MatrixQuestion.Answers)
            {
                PositionCount++;
                string CellClass = "class=\"std\"";
                // every second answer: CSS classname changes
                if (PositionCount % 2 == 0)
                    CellClass = "class=\"atd\"";

                HTMLCode += "<td " + CellClass + ">" + MatrixAnswer.SurveyAnswerField (disableInput, required) + "</td>";
            }

            HTMLCode += "</tr>";
            // end table if last matrix question
            if (CountMatrixQuestion == ActualMatrixQuestion)
                HTMLCode += "</table></div>";

            // This state carries over into the next call, so the following question with the same
            // MatrixID continues the open table.
            LastMatrixQuestionID = MatrixQuestion.Properties["MatrixID"].Value;
            ActualMatrixQuestion++;

            return HTMLCode;
        }

        /// <summary>
        /// Count the matrix-Question with the same MatrixID.
        /// </summary>
        /// <param name="MatrixID"></param>
        /// <returns></returns>
        private int CountMatrix(string MatrixID)
        {
            int CountMatrix = 0;
            foreach (Question MatrixQuestion in SurveyContainer.Questions)
            {
                if (MatrixQuestion.Properties["MatrixID"].Value == MatrixID)
                    CountMatrix++;
            }

            return CountMatrix;
        }

        /// <summary>
        /// Returns the CSS-Style with the input-String.
        /// </summary>
        /// <param name="Value"></param>
        /// <returns></returns>
        private string SetCSS(string Value)
        {
            string CSS;
            // The class depends on the answer text's length: 5 characters or fewer give sth, 10 or
            // more give lth, and 6 to 9 give mth. For example, "Never" gives sth and "Sometimes"
            // gives mth.
            if (Value.Length <= 5)
                CSS = "sth";
            else if (Value.Length >= 10)
                CSS = "lth";
            else
                CSS = "mth";

            return CSS;
        }

        /// <summary>
        /// Calculates current position of votes and where we are at the moment
        /// </summary>
        private void ProgressBar()
        {
            int AllQuestionCounter = 0;
            int i = 0;
            int Percent = 0;
            // LastMatrixID is not reset between containers, so a matrix continuing across a page
            // boundary is counted once.
            string LastMatrixID = "";
            string CurrentQuestion = "";

            ProgressObj = QuestionContainerList;
            foreach (Container SingleContainer in ProgressObj.Containers)
            {
                // i receives the number of questions counted before the current page starts, which
                // gives the percentage of questions already passed.
                if (SurveyContainer.Id == SingleContainer.Id)
                    i = AllQuestionCounter; // Position of vote

                foreach (Question SingleQuestion in SingleContainer.Questions)
                {
                    // no matrix
                    if (SingleQuestion.Properties["MatrixID"].Value == "")
                    {
                        AllQuestionCounter++;
                        if (SingleContainer.Id == SurveyContainer.Id)
                        {
                            if (CurrentQuestion == "")
                                CurrentQuestion += AllQuestionCounter;
                            else
                                CurrentQuestion += "," + AllQuestionCounter;
                        }
                    }
                    // in matrix
                    // matrix-question is first matrix-question
                    else
                    {
                        if (SingleQuestion.Properties["MatrixID"].Value != LastMatrixID)
                        {
                            AllQuestionCounter++;
                            if (SingleContainer.Id == SurveyContainer.Id)
                            {
                                if (CurrentQuestion == "")
                                    CurrentQuestion += AllQuestionCounter;
                                else
                                    CurrentQuestion += "," + AllQuestionCounter;
                            }
                        }
                        LastMatrixID = SingleQuestion.Properties["MatrixID"].Value;
                    }
                }
            }

            // Example: pages with 2, 3 and 1 questions while on page 2 give i = 2 and a total of
            // 6. Integer division gives 33, so the bar is 33px wide, the label reads "33 %", and
            // CurrentQuestion is "3,4,5".
            Percent = (i * 100) / AllQuestionCounter;
            this.PercentBar.Attributes.Add("style", "width:" + Percent + "px");
            this.PercentLabel.InnerText = Percent + " %";

            QuestionInfo = QuestionInfo.Replace("[CurrentQuestion]", CurrentQuestion);

            this.QuestionLabel.InnerText = QuestionInfo.Replace ("[TotalQuestion]", AllQuestionCounter.ToString());
        }
        #endregion
        #region events

        protected void ForwardButton_Click(object sender, EventArgs e)
        {
            
            DevLog.Write("surveyquestion.ForwardButton_Click()","started");
            // Movement.Stay returns the page that was just shown, clamped to the valid range.
            int nextContainerPos = GetContainerPosition (Movement.Stay);
            DevLog.Write("surveyquestion.ForwardButton_Click()", "nextContainerPos = " + nextContainerPos);
            // Raising MinEditableContainer before computing disabledAnswers means the furthest
            // page reached is never locked. Only pages revisited below it can be.
            if (nextContainerPos > MinEditableContainer)
            {
                DevLog.Write("surveyquestion.ForwardButton_Click()", "set MinEditableContainer");
                MinEditableContainer = nextContainerPos;
            }

            bool disabledAnswers = this.CheckForLocking && nextContainerPos < this.MinEditableContainer;
            DevLog.Write("surveyquestion.ForwardButton_Click()", "disabledAnswers : " + disabledAnswers);
            // Answers are saved with the opposite of the lock flag, and the mandatory check is
            // skipped entirely for a locked page, so a locked page always advances.
            Survey.SaveAnswers (!disabledAnswers);
            DevLog.Write("surveyquestion.ForwardButton_Click()", "SavedAnswers");
            // If a required question has no answer, the same page is reloaded, and
            // CheckMandatoryQuestions has already made the warning visible.
            if (CheckMandatoryQuestions(nextContainerPos, disabledAnswers))
            {

                DevLog.Write("surveyquestion.ForwardButton_Click()", "MoveNext");
                nextContainerPos = GetContainerPosition (Movement.Next);
            }
            else
            {
                DevLog.Write("surveyquestion.ForwardButton_Click()", "MoveStay");
                nextContainerPos = GetContainerPosition (Movement.Stay);
            }
            DevLog.Write("surveyquestion.ForwardButton_Click()", "before LoadQuestionContainerAndRenderProgressBarAndQuestion");
            LoadQuestionContainerAndRenderProgressBarAndQuestion (nextContainerPos, disabledAnswers);
            DevLog.Write("surveyquestion.ForwardButton_Click()", "after LoadQuestionContainerAndRenderProgressBarAndQuestion");
        }

        protected void BackButton_Click(object sender, EventArgs e)
        {
            int nextContainerPos = GetContainerPosition (Movement.Stay);
            if (nextContainerPos > MinEditableContainer)
            {
                MinEditableContainer = nextContainerPos;

            }
            // Back uses the same locking rule as Forward but never checks mandatory questions
            // before moving.
            bool disabledAnswers = this.CheckForLocking && nextContainerPos < this.MinEditableContainer;
            Survey.SaveAnswers(!disabledAnswers);

            nextContainerPos = GetContainerPosition (Movement.Previous);
            LoadQuestionContainerAndRenderProgressBarAndQuestion (nextContainerPos, disabledAnswers);
        }

        protected void LoadQuestionContainerAndRenderProgressBarAndQuestion(int nextContainerPos, bool disableAnswers)
        {
            // The order matters: LoadQuestionContainer sets SurveyContainer, which ProgressBar and
            // GenerateQuestion both read.
            LoadQuestionContainer(nextContainerPos);

            ProgressBar();
            GenerateQuestion(nextContainerPos);
        }

        protected List<int> GetCheckboxAnswers()
        {
            List<int> checkboxAnswers = new List<int>();
            // Checkboxes share the form name "Answers", so GetValues returns one entry for each
            // ticked box. Each value must be numeric, or Convert.ToInt32 throws.
            if (Request != null && Request.Form != null && Request.Form.GetValues("Answers") != null)
            {
                for (int i = 0 ; i <= Request.Form.GetValues("Answers").Length - 1 ; i++)
                {
                    checkboxAnswers.Add(Convert.ToInt32(Request.Form.GetValues("Answers")[i]));
                }
            }
            return checkboxAnswers;
        }

        protected List<int> GetRadiobuttonAnswers()
        {
            List<int> radiobuttonAnswers = new List<int>();
            foreach (String currentKey in Request.Form.Keys)
            {
                // Any key containing "Answer-" is taken as a radio group, and its single posted
                // value is parsed as the selected answer id.
                if (currentKey.Contains("Answer-"))
                {
                    radiobuttonAnswers.Add(Convert.ToInt32(Request.Form[currentKey]));
                }
            }
            return radiobuttonAnswers;
        }

        protected List<KeyValuePair<int, string>> GetTextboxAnswers()
        {
            List<KeyValuePair<int, string>> textboxAnswers = new List<KeyValuePair<int, string>>();
            foreach (String currentKey in Request.Form.Keys)
            {
                // The key is expected to be "Id" followed by the answer id, for example "Id42",
                // which gives the pair (42, posted text). Substring(2) drops the first two
                // characters, whatever they are.
                if (currentKey.Contains("Id"))
                {
                    textboxAnswers.Add (new KeyValuePair<int, string> (Convert.ToInt32(currentKey.Substring(2)), Request.Form[currentKey]));
                }
            }
            return textboxAnswers;
        }

        /// <summary>
        /// checks the mandatory questions of the container at the given position against the posted answers
        /// </summary>
        /// <param name="containerPos">the position of the container</param>
        /// <param name="disableCheck">if set to true, no checking is performed</param>
        /// <returns>true if the page is valid</returns>
        protected bool CheckMandatoryQuestions(int containerPos, bool disableCheck)
        {
            DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "started");
            bool validPage = true;
            // When disableCheck is true, validPage stays true, so a locked page is never held
            // back.
            if (!disableCheck)
            {
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "check for disabled");
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "containerPos = " + containerPos);
                // This also replaces QuestionContainer and SurveyContainer, so the page loaded
                // afterwards must set them again.
                QuestionContainer = QuestionContainerList.Containers[containerPos];
                SurveyContainer = QuestionContainer;
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "containers set");

                if (QuestionContainer != null)
                {
                    if (QuestionContainer.Questions != null && QuestionContainer.Questions.Count > 0)
                    {
                        DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "question container has questions");

                        foreach (Question SurveyQuestion in this.SurveyContainer.Questions)
                        {

                            DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "check for AnswerRequired : "+ SurveyQuestion.Id);
                            // Only questions whose AnswerRequired is exactly "1" are checked, and
                            // the loop stops at the first one without a posted answer.
                            if (SurveyQuestion.Properties["AnswerRequired"].Value == "1")
                            {
                                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "call CheckQuestionIsAnsweredInRequestData with Survey Question");
                                if (!CheckQuestionIsAnsweredInRequestData(SurveyQuestion))
                                {
                                    validPage = false;
                                    break; // no need to check anymore
                                }
                            }
                        }
                    }
                }
            }
            DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "after disable check");

            try
            {
                // The warning panel is shown exactly when the page failed the check. Each
                // assignment is wrapped in its own try block, so a failure is logged and the
                // result is still returned.
                WarningPart.Visible = !validPage;
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "WarningPart exists");
            }
            catch
            {
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "WarningPart doesn't exist!");
            }
            try
            {
                this.WarningIsDisplayed = !validPage;
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "WarningIsDisplayed exists");
            }
            catch
            {
                DevLog.Write("surveyquestion.CheckMandatoryQuestions()", "WarningIsDisplayed doesn't exist!");
            }
            return validPage;
        }
        #endregion
    }
}
