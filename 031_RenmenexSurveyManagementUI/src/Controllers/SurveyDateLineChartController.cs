/*
 * Web API endpoint that returns line chart points for one survey, passing the survey id, the
 * optional date range and the language id to ServiceBaseSurvey.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.UI.BLL;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyDateLineChartController : ApiController
    {
        private readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();

        public IEnumerable<LineChartObject> GetListLineChart(int surveyId, int langId, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            // The service takes the dates before langId, so its argument order differs from this
            // action's parameters.
            return this._service.GetListLineChart(surveyId, dateFrom, dateTo, langId);
        }
    }
}
