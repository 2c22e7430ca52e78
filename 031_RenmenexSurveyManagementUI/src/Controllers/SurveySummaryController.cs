/*
 * Exposes a GET endpoint that returns the summary rows for one summary id by passing it to a
 * ServiceBaseSurvey created with each controller instance.
 */
using System.Collections.Generic;
using System.Web.Http;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.UI.BLL;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveySummaryController : ApiController
    {
        // GET api/SurveySummary
        [HttpGet]

        public IEnumerable<SurveySummary> Get(int summaryId)
        {
            return _service.GetSurveySummaryById(summaryId);
        }

        private readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();
    }
}
