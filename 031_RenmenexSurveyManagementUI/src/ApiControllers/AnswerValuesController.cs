/*
 * Web API endpoints that list, update, create and delete answer values by passing each call to
 * static AnswerRepository methods. Every write passes Identity.ContactId as the acting contact.
 * The list call returns one page of rows and puts the total row count in a "TotalRows" header.
 */
using System.Net;
using System.Net.Http;
using System.Web.Http;
using Renmenex.ContentUpdate;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;

namespace Renmenex.SurveyManagement.UI.ApiControllers
{
    public class AnswerValuesController : ApiController
    {
        #region AnswerValue

        public HttpResponseMessage GetAnswerValues(int surveyId, int answerId, int languageId, int pageIndex = 0, int pageSize = 10)
        {
            int totalRow;
            // The repository fills totalRow through the out parameter; with no paging arguments
            // this asks for page 0 with 10 rows.
            var answerValues = AnswerRepository.GetAnswerValues(surveyId, answerId, languageId, out totalRow, pageIndex, pageSize);
            var response = Request.CreateResponse(HttpStatusCode.OK, answerValues);
            response.Headers.Add("TotalRows", totalRow.ToString());
            return response;
        }

        /// <summary>
        /// A void action answers 204 No Content; this overload takes the id of an existing value.
        /// </summary>
        public void Post(int id, int languageId, udsp_SURVEY_AnswerValue_Result answerValue, int surveyId)
        {
            AnswerRepository.UpdateAnswerValue(id, languageId, answerValue, Identity.ContactId, surveyId);
        }

        /// <summary>
        /// Without an id this overload creates a value and answers 201 with the new id wrapped as {
        /// id }.
        /// </summary>
        public HttpResponseMessage Post(int languageId, udsp_SURVEY_AnswerValue_Result answerValue, int surveyId)
        {
            var newId = AnswerRepository.InsertAnswerValue(languageId, answerValue, Identity.ContactId, surveyId);

            return Request.CreateResponse(HttpStatusCode.Created, new { id = newId });
        }

        public void Delete(int id)
        {
            AnswerRepository.DeleteAnswerValue(id, Identity.ContactId);
        }
        #endregion
    }
}
