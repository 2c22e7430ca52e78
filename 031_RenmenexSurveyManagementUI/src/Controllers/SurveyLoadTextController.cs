/*
 * Exposes two Web API GET endpoints that page through survey text answers and respondent details,
 * passing every argument unchanged to a ServiceBaseSurvey instance held by the controller.
 */
using Renmenex.SurveyManagement.UI.BLL;
using Renmenex.SurveyManagement.UI.DTO;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Web.Http;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyLoadTextController : ApiController
    {
        private readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();
        // GET /api/SurveyLoadText

        [HttpGet]
        public IEnumerable<TextObject> loadText(int surveyId, int questionId, int answerId, int pageIndex, int pageSize, string progressState, string surveyOnlineIds, [FromUri] DateTime? dateFrom = null, [FromUri] DateTime? dateTo = null)
        {
            return _service.loadText(surveyId, questionId, answerId, pageIndex, pageSize, progressState, surveyOnlineIds, dateFrom, dateTo);
        }

        [HttpGet]
        public IEnumerable<PersonInfoObject> loadPersonInfo(int surveyId, int pageIndex, int pageSize, string surveyOnlineIds, [FromUri] DateTime? dateFrom = null, [FromUri] DateTime? dateTo = null)
        {
            return _service.loadPersonInfo(surveyId,pageIndex,pageSize, surveyOnlineIds, dateFrom, dateTo);
        }
    }
}
