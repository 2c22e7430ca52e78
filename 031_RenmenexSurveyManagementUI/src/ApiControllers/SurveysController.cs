/*
 * Exposes HTTP actions for surveys: listing, creating, updating and deleting them, moving
 * questions and answers, editing dependency groups and dependencies, and reading or saving survey
 * settings. Each action forwards its route, query or body values straight to a static
 * SurveyRepository method and does no checks of its own. Most changing calls also pass
 * Identity.ContactId, except CreateDependencyGroup and AddNewDependency.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Web.Http;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;
using Renmenex.ContentUpdate;
using Renmenex.SurveyManagement.UI.DTO;

namespace Renmenex.SurveyManagement.UI.ApiControllers {
    /// <summary>
    /// This ApiController is used for performing survey related operations. 
    /// Such as add, update and delete.
    /// </summary>
    public class SurveysController : ApiController {

        #region api methods

        [HttpGet()]
        public IEnumerable<udsp_SURVEY_Survey_Result> LoadSurvey(int languageId) {
            return SurveyRepository.LoadSurveys(languageId);
        }

        /// <summary>
        /// Unlike the other create actions, which return only { Id }, this returns the repository's
        /// whole insert result as the body of the 201 Created response.
        /// </summary>
        public HttpResponseMessage InsertSurvey(int languageId, udsp_SURVEY_Survey_Result survey) {
            udsp_SURVEY_InsertSurvey_Result insertedResult = SurveyRepository
                .InsertSurvey(languageId, survey, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.Created, insertedResult);
        }

        public HttpResponseMessage UpdateSurvey(int id, int languageId, udsp_SURVEY_Survey_Result survey) {
            SurveyRepository.UpdateSurvey(id, languageId, survey, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.NoContent);
        }

        public void DeleteSurvey(int id) {
            SurveyRepository.DeleteSurvey(id, Identity.ContactId);
        }

        /// <summary>
        /// A null position is passed on unchanged, so what a missing position means is left to the
        /// repository.
        /// </summary>
        public void MoveQuestionToQuestion(int questionId, int parentQuestionId, int? position = null) {
            SurveyRepository.MoveQuestionToQuestion(questionId, parentQuestionId, position, Identity.ContactId);
        }

        public void MoveQuestionToStructure(int questionId, int structureId, int? position = null) {
            SurveyRepository.MoveQuestionToStructure(questionId, structureId, position, Identity.ContactId);
        }

        /// <summary>
        /// The repository call takes the contact id before position, which is a different argument
        /// order from the two move actions above.
        /// </summary>
        public void MoveAnswerToQuestion(int answerId, int currentQuestionId, int questionId, int? position = null) {
            SurveyRepository.MoveAnswerToQuestion(answerId, currentQuestionId, questionId, Identity.ContactId, position);
        }

        [HttpGet]
        public List<udsp_SURVEY_GroupType_Result> LoadDependencyGroupTypes() {
            return SurveyRepository.LoadDependencyGroupTypes();
        }

        /// <summary>
        /// Only GroupTypeId is read from the body; the group to change is picked by id.
        /// </summary>
        public void UpdateDependencyGroup(int id, DependencyGroup dependencyGroup) {
            SurveyRepository.UpdateDependencyGroup(id, dependencyGroup.GroupTypeId, Identity.ContactId);
        }

        /// <summary>
        /// Only SurveyQuestionId and SurveyAnswerId are read from the body, so the dependency named
        /// by id is pointed at that question and answer.
        /// </summary>
        public void UpdateDependency(int id, Dependency dependency) {
            SurveyRepository.UpdateDependency(id, dependency.SurveyQuestionId, dependency.SurveyAnswerId, Identity.ContactId);
        }

        /// <summary>
        /// The new group is placed under ParentId from the body, and no contact id is recorded for
        /// this insert.
        /// </summary>
        public HttpResponseMessage CreateDependencyGroup(DependencyGroup dependencyGroup) {
            int newGroupId = SurveyRepository
                .CreateDependencyGroup(dependencyGroup.ParentId, dependencyGroup.GroupTypeId);

            return Request.CreateResponse(HttpStatusCode.Created, new { Id = newGroupId });
        }

        /// <summary>
        /// The new dependency's question, answer and parent group all come from the body, and no
        /// contact id is passed.
        /// </summary>
        public HttpResponseMessage AddNewDependency(Dependency dependency) {
            int newDependencyId = SurveyRepository
               .AddNewDependency(dependency.ParentId, dependency.SurveyQuestionId, dependency.SurveyAnswerId);

            return Request.CreateResponse(HttpStatusCode.Created, new { Id = newDependencyId });
        }

        [HttpDelete]
        public void DeleteDependency(int id) {
            SurveyRepository.DeleteDependency(id, Identity.ContactId);
        }

        [HttpDelete]
        public void DeleteDependencyGroup(int id) {
            SurveyRepository.DeleteDependencyGroup(id, Identity.ContactId);
        }

        [HttpGet]
        public List<udsp_SURVEY_SurveySettings_Result> LoadSurveySettings(int surveyId, int languageId) {
            return SurveyRepository.GetSurveySettings(surveyId, languageId);
        }

        /// <summary>
        /// The full settings list for one survey and language goes to the repository in a single
        /// call.
        /// </summary>
        [HttpPost]
        public void SaveSurveySettings(int surveyId, int languageId, List<udsp_SURVEY_SurveySettings_Result> settings) {
            SurveyRepository.UpdateSurveySettings(surveyId, languageId, settings, Identity.ContactId);
        }

        #endregion
    }
}
