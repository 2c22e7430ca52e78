/*
 * Reads survey results through SqlHelper and the shared DatabaseHelper.ConnectionString, not
 * through SurveyEntities. Two lookups return one scalar for a single answer: its text, or whether
 * it was selected. Both return an empty or false result, without calling the database, when the
 * summary id is 0, and they also return that result on any exception. The summary report returns
 * the first table of a DataSet, and any exception it meets reaches the caller.
 */
using System;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Helper;
using System.Data.SqlClient;
using System.Data;

namespace  Renmenex.SurveyManagement.DAL.Repositories
{
    public class SurveyResultRepository
    {
        /// <summary>
        /// For example, with surveyResultSummaryId 0 this returns "" at once. A null scalar, a
        /// database NULL (whose ToString is empty) or any thrown exception also ends in "".
        /// </summary>
        public static string GetAnswerText(int surveyResultSummaryId, int surveyQuestionOnlineId, int surveyAnswerOnlineId)
        {
            try
            {
                if (surveyResultSummaryId == 0) return string.Empty;
                SqlParameter[] param = new SqlParameter[]
                {
                    new SqlParameter("@SurveyResultSummaryId", surveyResultSummaryId),
                    new SqlParameter("@SurveyQuestionOnlineId", surveyQuestionOnlineId),
                    new SqlParameter("@SurveyAnswerOnlineId", surveyAnswerOnlineId)
                };
                object resultSet = SqlHelper.ExecuteScalar(DatabaseHelper.ConnectionString, CommandType.StoredProcedure,
                                                                       "udsp_SURVEY_GetSurveyResultDetail_Text", param);
                if (resultSet != null)
                {

                    return resultSet.ToString();
                }
            }
            catch (Exception)
            {
            }
            return string.Empty;
        }

        /// <summary>
        /// The scalar counts as selected only when its text is "1" or "true" in any letter case. A
        /// bit true prints as "True" and passes, while NULL, 0 or anything else gives false.
        /// </summary>
        public static bool IsOptionSelected(int surveyResultSummaryId, int surveyQuestionOnlineId, int surveyAnswerOnlineId)
        {
            try
            {
                if (surveyResultSummaryId == 0) return false;
                SqlParameter[] param = new SqlParameter[]
                {
                    new SqlParameter("@SurveyResultSummaryId", surveyResultSummaryId),
                    new SqlParameter("@SurveyQuestionOnlineId", surveyQuestionOnlineId),
                    new SqlParameter("@SurveyAnswerOnlineId", surveyAnswerOnlineId)
                };
                object resultSet = SqlHelper.ExecuteScalar(DatabaseHelper.ConnectionString, CommandType.StoredProcedure,
                                                                       "udsp_SURVEY_GetSurveyResultDetail_IsSelected", param);
                if (resultSet != null)
                {

                    // The scalar's text is computed twice here. For example, 1 gives "1" and
                    // passes the first test, and True passes the second.
                    return resultSet.ToString() == "1" || resultSet.ToString().Equals("true", StringComparison.CurrentCultureIgnoreCase);
                }
            }
            catch (Exception)
            {
            }
            return false;
        }


        /// <summary>
        /// The ids are passed as strings exactly as given, and the defaults send "" and 0. Null
        /// dates go into the parameters as null values.
        /// </summary>
        public static DataTable GetSurveySummary(string surveyOnlineId = "", string progressStateId = "", int langId = 0, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            SqlParameter[] param = new SqlParameter[]
                {
                    new SqlParameter("@SurveyOnlineIds",  surveyOnlineId),
                    new SqlParameter("@SurveyProgressStateIds",  progressStateId),
                    new SqlParameter("@languageId",  langId),
                    new SqlParameter("@DateFrom",  dateFrom),
                    new SqlParameter("@DateTo",  dateTo)
                };
            DataSet result = SqlHelper.ExecuteDataset(DatabaseHelper.ConnectionString, CommandType.StoredProcedure,
                                                                       "udsp_SURVEY_ReportSurveySummaryByOnlineRange", param);
            // When the procedure returns no table, an empty DataTable with no columns is returned
            // instead of null, so callers can read Rows without a null check.
            if (result != null && result.Tables.Count>0)
            {
                return result.Tables[0];
            }
            return new DataTable();
        }

    }
}
