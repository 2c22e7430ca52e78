/*
 * Builds the survey's questions into an HTML literal, and on a postback decides whether the posted
 * answers are saved. Page_Load creates the Survey first, because GenerateQuestion reads its
 * DisableOverwrite property, and then renders the questions before checking the post. On a
 * postback, and only while the control is visible, checkPollValidation looks for answer fields in
 * the form. If any are present the answers are saved; if none are, the NextStep hidden field is
 * set to "0". Each request also writes the container id into the ContainerID hidden field and
 * wires the forward button to NextContainer('1').
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    public class surveypollquestion : CUControl
    {
        protected Container QuestionContainer;
        protected Survey CUSurvey;
        protected Literal QuestionLiteral;
        protected Button ForwardButton;

        protected void Page_Load(object sender, EventArgs e)
        {
            // Must run before GenerateQuestion, which reads
            // CUSurvey.Properties["DisableOverwrite"].
            CUSurvey = new Survey();

            QuestionContainer = this.Container;

            GenerateQuestion();

            // Nothing is saved on the first request. On a postback the answers are saved only when
            // at least one answer field was posted; otherwise NextStep is reset to "0".
            if (this.Page.IsPostBack)
            {
                if (this.Visible)
                {
                    if (checkPollValidation())
                    {
                        CUSurvey.SaveAnswers(false);
                    }
                    else
                    {
                        ((HtmlInputHidden)this.Page.FindControl("NextStep")).Value = "0";
                    }
                }
            }
            ((HtmlInputHidden)this.Page.FindControl("ContainerID")).Value = this.QuestionContainer.Id.ToString();
            // The label comes from the container's ForwardButton field and is passed through
            // EditorReplaceUmlaut.
            ForwardButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(this.Container.Fields["ForwardButton"].Value, true);
            ForwardButton.Attributes.Add("onclick", "NextContainer('1');");
        }

        /// <summary>
        /// Checks the request for answers given through Checkboxes, Radiobuttons
        /// and Textboxes of the questions in this container.
        /// </summary>
        /// <returns></returns>
        private bool checkPollValidation()
        {
            // This is true when the shared checkbox field "Answers" or any per-question field
            // "Answer-{Id}" is in the post, so one answered question is enough. For example, a
            // post with key "Answer-12" for question 12 gives true. A container with no questions
            // gives false.
            bool inputCorrect = false;

            foreach (Question question in this.QuestionContainer.Questions)
            {
                if (Request.Form["Answers"] != null)
                {
                    inputCorrect = true;
                }
                if (Request.Form["Answer-" + question.Id] != null)
                {
                    inputCorrect = true;
                }
            }
            return inputCorrect;
        }

        private void GenerateQuestion()
        {
            string output = "";
            // This is true only when the survey property DisableOverwrite is exactly "1", and only
            // then are the questions scanned below.
            bool modifyAllowed = this.CUSurvey.Properties["DisableOverwrite"].Value == "1";
            bool foundOptional = false;

            if (QuestionContainer != null)
            {
                if (QuestionContainer.Questions != null && QuestionContainer.Questions.Count > 0)
                {
                    foreach (Question checkQuestion in QuestionContainer.Questions)
                    {
                        // The scan stops at the first question whose CheckSurveyQuestion returns
                        // true. That single flag is then passed to SurveyField for every question
                        // in the container.
                        if (modifyAllowed && !foundOptional)
                        {
                            foundOptional = checkQuestion.CheckSurveyQuestion();
                        }
                    }

                    foreach (Question SurveyQuestion in this.QuestionContainer.Questions)
                    {
                        bool required = false;
                        // When the AnswerRequired property is missing, the lookup throws; the
                        // error is logged and the question is rendered as not required.
                        try
                        {
                            required = SurveyQuestion.Properties["AnswerRequired"].Value == "1";
                        }
                        catch
                        {
                            DevLog.Write ("surveypollquestion.ascx.cs -> GenerateQuestion()", "Surveyquestion.Properties[AnswerRequired] is not defined");

                        }
                        output += "<p class=\"question\">"
                                  + SurveyQuestion.Value + "</p>"
                                  + SurveyQuestion.SurveyField(foundOptional, required);
                    }
                }

            }
            // The literal is set to an empty string when there is no container or it has no
            // questions.
            this.QuestionLiteral.Text = output;
        }
        #region Methods overridden from Parent

        protected override void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
        }

        #endregion
    }
}
