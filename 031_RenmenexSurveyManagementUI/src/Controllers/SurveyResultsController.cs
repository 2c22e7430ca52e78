using Renmenex.SurveyManagement.UI.BLL;
using Renmenex.SurveyManagement.UI.DTO;
using System.Collections.Generic;
using System.Web.Http;


namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyResultsController : ApiController
    {
        /// <summary>
        /// Get List BaseSurvey by langId with condition
        /// </summary>
        /// <param name="langID"></param>
        /// <param name="strwhere"></param>
        /// <param name="currentPage"></param>
        /// <param name="itemsPerPage"></param>
        /// <param name="sortBy"></param>
        /// <param name="sortDirection"></param>
        private readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();

        public IEnumerable<BaseSurvey> Get(
        int langID,
        int currentPage = 0,
        int itemsPerPage = 10,
        bool sortDirection = false,
        string sortBy = "",
        string strwhere = "")
        {
            return _service.ListByLang(langID,currentPage,itemsPerPage, sortDirection, sortBy, strwhere);
        }
    }
}
