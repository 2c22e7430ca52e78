/*
 * Web API endpoint that returns every question type for a language from QuestionRepository.
 */
using System.Collections.Generic;
using System.Web.Http;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;

namespace Renmenex.SurveyManagement.UI.ApiControllers
{
    public class QuestionTypesController : ApiController
    {
        public List<udsp_SURVEY_QuestionType_Result> GetAllQuestionTypes(int languageId)
        {
            return QuestionRepository.GetAllQuestionTypes(languageId);
        }
    }
}
