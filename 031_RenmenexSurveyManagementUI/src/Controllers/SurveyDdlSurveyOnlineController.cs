using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.UI.BLL;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyDdlSurveyOnlineController : ApiController
    {
        private readonly ServiceDllSurveyOnline _service = new ServiceDllSurveyOnline();

        /// <summary>
        /// All parameters are optional, so a GET with no query still matches, and missing values
        /// arrive as null.
        /// </summary>
        public IEnumerable<DdlSurveyOnline> Get(DateTime? dateFrom = null, DateTime? dateTo = null, int? surveyId = null)
        {
            return this._service.Get(dateFrom, dateTo, surveyId);
        }
    }
}
