/*
 * Web API endpoints for answers: paged search of answers not yet on a question, answer type
 * lookup, create, update, bulk delete and reordering. Each passes through to AnswerRepository, and
 * every write passes Identity.ContactId.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Web.Http;
using Renmenex.ContentUpdate;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;

namespace Renmenex.SurveyManagement.UI.ApiControllers
{
    using BLL;

    public class AnswersController : ApiController
    {
        /// <summary>
        /// Optional filters and sort settings reach the repository unchanged, as null when omitted.
        /// The total count before paging goes back in the TotalRows header so a client can size its
        /// pager.
        /// </summary>
        public HttpResponseMessage GetAnswersNotAssignToQuestion(int questionId, int languageId,
            int? answerType = null, string answerName = null, int? sortColumn = null,
            bool? isAscending = null, int pageIndex = 0, int pageSize = 10)
        {
            int totalRow;

            var answers = AnswerRepository.GetAnswersNotAssignToQuestion(questionId, languageId, answerType,
                answerName, sortColumn, isAscending, pageIndex, pageSize, out totalRow);

            var response = Request.CreateResponse(HttpStatusCode.OK, answers);
            response.Headers.Add("TotalRows", totalRow.ToString());
            return response;
        }

        public List<udsp_SURVEY_AnswerType_Result> GetAnswerTypes(int languageId)
        {
            return AnswerRepository.GetAnswersType(languageId);
        }

        #region Answer

        public void UpdateAnswer(int id, int languageId, udsp_SURVEY_AnswerBase_Result answer, int surveyId)
        {
            AnswerRepository.UpdateAnswer(id, languageId, answer, Identity.ContactId, surveyId);
        }

        /// <summary>
        /// Answers 201 with the new answer id wrapped as { id }.
        /// </summary>
        public HttpResponseMessage InsertAnswer(int languageId, udsp_SURVEY_AnswerBase_Result answer, int surveyId)
        {
            var newId = AnswerRepository.InsertAnswer(languageId, answer, Identity.ContactId, surveyId);

            return Request.CreateResponse(HttpStatusCode.Created, new { id = newId });
        }

        /// <summary>
        /// The name starts with Delete, so Web API would route it to the DELETE verb by convention.
        /// HttpPost makes it a POST so the id list can come from the request body.
        /// </summary>
        [HttpPost]
        public void DeleteAnswers([FromBody] List<int> answerId)
        {
            AnswerRepository.DeleteAnswers(answerId, Identity.ContactId);
        }
        /// <summary>
        /// The repository reorders within the given question's answer list and places the answer at
        /// newPosition.
        /// </summary>
        [HttpPost]
        public void ReorderAnswerPosition(int answerId, int questionId, int newPosition)
        {
            AnswerRepository.ReorderQuestionAnswerPosition(answerId, questionId, newPosition, Identity.ContactId);
        }

        #endregion


    }
}
