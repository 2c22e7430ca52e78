/*
 * Web API endpoints for survey questions: reading them by structure, survey or parent, writing and
 * reordering them, assigning answers, and reading dependency trees and contact field mappings.
 * Most calls pass straight to QuestionRepository or AnswerRepository, and writes pass
 * Identity.ContactId. Actions whose names start with Get use GET by convention, and the others use
 * POST unless an attribute says otherwise.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Web.Http;
using Renmenex.ContentUpdate;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;
using Renmenex.SurveyManagement.UI.DTO;

namespace Renmenex.SurveyManagement.UI.ApiControllers
{
    public class QuestionsController : ApiController
    {
        public List<udsp_SURVEY_Question_Result> GetByStructureId(int structureId, int languageId)
        {
            return QuestionRepository.GetRootQuestionByStructure(structureId, languageId);
        }

        /// <summary>
        /// Loads the survey's structures, then each structure's root questions, then each
        /// question's answers, and keeps the results in structure order. This makes one call per
        /// structure and one per question, so 3 structures with 4 questions each make 1 + 3 + 12 =
        /// 16 repository calls.
        /// </summary>
        public List<udsp_SURVEY_Question_Result> GetAllRootQuestions(int surveyId, int languageId)
        {
            var result = new List<udsp_SURVEY_Question_Result>();
            var structures = SurveyStructureRepository.LoadSurveyStructureBySurvey(surveyId, languageId);
            foreach (var structure in structures)
            {
                var questions = QuestionRepository.GetRootQuestionByStructure(structure.Id, languageId);
                foreach (var iquestion in questions)
                {
                    iquestion.Answers = AnswerRepository.GetAnswersByQuestion(iquestion.Id, languageId);
                }
                result.AddRange(questions);
            }
            return result;
        }

        /// <summary>
        /// parentId is used two ways: to fetch child questions and as the question id for the
        /// answers. The anonymous object serializes with Questions and Answers properties.
        /// </summary>
        public object GetByParentId(int parentId, int languageId)
        {
            var questions = QuestionRepository.GetQuestionByParent(parentId, languageId);
            var answers = AnswerRepository.GetAnswersByQuestion(parentId, languageId);
            return new {Questions = questions, Answers = answers};
        }

        /// <summary>
        /// Unlike the void actions, this builds the 204 No Content response itself.
        /// </summary>
        public HttpResponseMessage UpdateQuestion(int id, int languageId,
            udsp_SURVEY_Question_Result question)
        {
            QuestionRepository.UpdateQuestion(id, languageId, question, Identity.ContactId);
            return Request.CreateResponse(HttpStatusCode.NoContent);
        }

        public HttpResponseMessage InsertQuestion(int languageId,
            udsp_SURVEY_Question_Result question)
        {
            var newId = QuestionRepository.InsertQuestion(languageId, question, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.Created, new { id = newId });
        }

        /// <summary>
        /// The answer ids come from the request body, and the question id comes from the route or
        /// query.
        /// </summary>
        public void AssignAnswers(int questionId, [FromBody] List<int> answerIds)
        {
            QuestionRepository.AssignAnswersToQuestion(questionId, answerIds, Identity.ContactId);
        }

        public void RemoveAnswerFromQuestion(int id, int answerId)
        {
            QuestionRepository.RemoveAnswerFromQuestion(id, answerId, Identity.ContactId);
        }

        /// <summary>
        /// Without HttpPost the Delete prefix would map this action to the DELETE verb.
        /// </summary>
        [HttpPost]
        public void DeleteQuestion(int id)
        {
            QuestionRepository.DeleteQuestion(id, Identity.ContactId);
        }

        public void ReorderQuestionPosition(int questionId, int newPosition)
        {
            QuestionRepository.ReorderQuestionPosition(questionId, newPosition, Identity.ContactId);
        }

        /// <summary>
        /// HttpGet is needed because the name does not start with Get. SingleOrDefault returns null
        /// when the conversion yields no top-level item and throws InvalidOperationException when
        /// it yields more than one.
        /// </summary>
        [HttpGet]
        public object LoadDependencies(int questionId)
        {
            var dependencies = QuestionRepository.LoadDependencies(questionId);
            return DependencyItem.ConvertDependencies(dependencies, null).SingleOrDefault();
        }

        /// <summary>
        /// Only GroupTypeId of the posted group is used; the response is 201 with the new group id.
        /// </summary>
        public HttpResponseMessage CreateRootDependencyGroup(int questionId, DependencyGroup dependencyGroup)
        {
            var id = QuestionRepository.CreateRootDependencyGroup(questionId, dependencyGroup.GroupTypeId);
            return Request.CreateResponse(HttpStatusCode.Created, new {id = id});
        }

        /// <summary>
        /// The name starts with Load, so without HttpGet this action would default to POST.
        /// </summary>
        [HttpGet]
        public udsp_SURVEY_QuestionContactField LoadQuestionContactMapping(int questionId, int languageId)
        {
            return QuestionRepository.LoadQuestionContactMapping(questionId, languageId);
        }

        public void SaveQuestionContactMapping(int questionId, int languageId,
            udsp_SURVEY_QuestionContactField contactField)
        {
            QuestionRepository.SaveQuestionContactMapping(questionId, languageId, contactField, Identity.ContactId);
        }

        /// <summary>
        /// Reads the mapping for one answer of one question; HttpGet is needed for the same reason
        /// as above.
        /// </summary>
        [HttpGet]
        public udsp_SURVEY_QuestionAnswerContactField LoadQuestionAnswerContactMapping(int questionId, int answerId,
            int languageId)
        {
            return QuestionRepository.LoadQuestionAnswerContactMapping(questionId, answerId, languageId);
        }

        public void SaveQuestionAnswerContactMapping(int questionId, int answerId, int languageId,
            udsp_SURVEY_QuestionAnswerContactField contactField)
        {
            QuestionRepository.SaveQuestionAnswerContactMapping(questionId, answerId, languageId, contactField,
                Identity.ContactId);
        }
    }
}
