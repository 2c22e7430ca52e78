/*
 * Lists online survey instances by calling a stored procedure that filters on an optional date
 * range and survey id. It projects each row to its id and publication date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.DAL;

namespace Renmenex.SurveyManagement.UI.BLL
{
    public class ServiceDllSurveyOnline
    {
        readonly SurveyEntities _entities = new SurveyEntities();

        #region Public function

        /// <summary>
        /// Get Dll Survey Platform Online
        /// </summary>
        /// <param name="dateFrom">DateTime from</param>
        /// <param name="dateTo">DateTime to</param>
        /// <param name="surveyId">Survey platform ID</param>
        /// <returns></returns>
        public IEnumerable<DdlSurveyOnline> Get(DateTime? dateFrom, DateTime? dateTo, int? surveyId)
        {
            // Get opens its own context rather than using the _entities field.
            var entities = new SurveyEntities();
            var result = entities.udsp_SURVEY_Select_DdlSurveyOnline_WithDate_Backend(dateFrom, dateTo, surveyId)
                .Select(s => new DdlSurveyOnline
                {
                    Id = s.SURVEY_Base_SurveyOnline_id,
                    PublicationDate = s.Publication_Date
                });
            // ToList reads every row before returning, so the caller gets an in-memory list and
            // not a deferred query over the procedure result.
            return result.ToList();
        }

        #endregion


    }
}
