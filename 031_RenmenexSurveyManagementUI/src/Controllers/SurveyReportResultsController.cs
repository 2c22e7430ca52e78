/*
 * Web API controller with three GET endpoints for survey reporting. Each endpoint binds its
 * filters from the query string and hands them to one ServiceBaseSurvey created with the
 * controller. Omitted parameters become empty strings, a zero language and null dates, and are
 * passed to the service as they are. Only Report post-processes the service output, sending it
 * through AddDataToTree before returning it.
 */
using Renmenex.SurveyManagement.UI.BLL;
using Renmenex.SurveyManagement.UI.DTO;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Web.Http;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyReportResultsController : ApiController
    {
        private readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();

        [HttpGetAttribute]
        public IEnumerable<SurveyResult> Report([FromUriAttribute] string surveyOnlineId = "",
                [FromUriAttribute] string progressStateId = "", 
                [FromUriAttribute] int langId = 0,
                [FromUriAttribute] DateTime? dateFrom = null, 
                [FromUriAttribute] DateTime? dateTo = null)
        {

            // The flat report is not returned directly; the client gets the result of
            // AddDataToTree.
            var tmp = _service.GetReport(surveyOnlineId, progressStateId, langId, dateFrom, dateTo);
            return _service.AddDataToTree(tmp);

        }

        [HttpGetAttribute]
        public IEnumerable<SurveySummary> ReportSummary([FromUriAttribute] string surveyOnlineId = "",
                [FromUriAttribute] string progressStateId = "", 
                [FromUriAttribute] int langId = 0,
                [FromUriAttribute] DateTime? dateFrom = null, 
                [FromUriAttribute] DateTime? dateTo = null)
        {

            return _service.GetReportSummary(surveyOnlineId, progressStateId, langId, dateFrom, dateTo);
        }

        [HttpGetAttribute]
        public IEnumerable<Participation> GetParticipation([FromUriAttribute] string surveyOnlineId = "",
                [FromUriAttribute] string progressStateId = "", 
                [FromUriAttribute] DateTime? dateFrom = null, 
                [FromUriAttribute] DateTime? dateTo = null)
        {

            // Unlike the two report endpoints, participation takes no language filter.
            return _service.GetParticipationBySurveyOnlineIds(surveyOnlineId, progressStateId, dateFrom, dateTo);
        }
    }
}
