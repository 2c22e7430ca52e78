/*
 * Reads survey data for the back-end UI by calling stored procedures through one Entity Framework
 * context and mapping each returned row into DTOs. ListByLang first normalises its sort key and
 * filter string through GetSortBy and GetWhereClause, which turn UI field names and a
 * '$'-separated filter into SQL fragments for the procedure. The report methods return flat
 * SurveyResult rows, and AddDataToTree with AddChild can nest such rows into structure, question
 * and answer levels. The two paging loaders pass an output parameter and copy the total it returns
 * into every item. All methods share the one context field, so the command timeout set in
 * GetReport stays on it for later calls.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using System.Web;
using System.Data.SqlClient;
using System.Data;
using System.Data.Entity.Infrastructure;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;

namespace Renmenex.SurveyManagement.UI.BLL
{
    public class ServiceBaseSurvey
    {
        #region Constructor

        /// <summary>
        /// Created with the service instance and used by every method below, so its lifetime
        /// follows the service object and settings changed on it carry over between calls.
        /// </summary>
        private readonly SurveyEntities _entities = new SurveyEntities();

        #endregion

        #region List of Survey

        /// <summary>
        /// Return List of Survey based on load page index, page size, sort by and search condition(if need)
        /// </summary>
        /// <param name="currentPage"></param>
        /// <param name="itemsPerPage"></param>
        /// <param name="sortDirection"></param>
        /// <param name="sortBy"></param>
        /// <param name="strwhere"></param>
        public IEnumerable<BaseSurvey> ListByLang(int langID, int currentPage = 0, int itemsPerPage = 10, bool sortDirection = false, string sortBy = "", string strwhere = "")
        {
            // Replaces the UI field name with one of three fixed column expressions before it
            // reaches the procedure.
            sortBy = GetSortBy(sortBy);
            // Each condition produced starts with " AND ", so the result is a string of extra
            // conditions, or empty when no filter was given.
            strwhere = GetWhereClause(strwhere);
            
                // The first argument is passed as null, while paging, direction and the two SQL
                // fragments go through unchanged. Every row carries TotalRow for the pager, and
                // nullable ids fall back to 0.
                var data = _entities.udsp_SURVEY_Select_ListBaseSurvey_Backend(null, langID, currentPage, itemsPerPage, sortDirection, sortBy, strwhere)
                    .Select(s => new BaseSurvey
                    {
                        Id = s.SURVEY_Base_Survey_id,
                        DateCreated = s.Created_Date,
                        SurveyNameId = s.SURVEY_Base_Survey_Lang_id ?? 0,
                        SurveyName = s.SurveyName,
                        SurveyLangId = s.fk_Language_id ?? 0,
                        TotalRow = s.TotalRow ?? 0
                    });
                // ToList runs the procedure here, so the rows are read now rather than when the
                // caller enumerates.
                return data.ToList();
        }
        #endregion

        #region GetSortBy, GetWhereClause
        /// <summary>
        /// Return the standard SortBy
        /// </summary>
        /// <param name="sortBy"></param>
        protected string GetSortBy(string sortBy)
        {
            string outSort = "";
            // Example: "SurveyName" gives "sl.SurveyName" and "DateCreated" gives
            // "s.Created_Date"; an empty or unknown name gives "s.SURVEY_Base_Survey_id", so the
            // result is always one of these three strings.
            if (sortBy.Equals(""))
            {
                outSort = "s.SURVEY_Base_Survey_id";
            }
            else
            {
                switch (sortBy)
                {
                    case "SurveyName": outSort = "sl.SurveyName"; break;
                    case "DateCreated": outSort = "s.Created_Date"; break;
                    default: outSort = "s.SURVEY_Base_Survey_id"; break;
                }
            }
            return outSort;

        }

        /// <summary>
        /// Return the standard Where clause
        /// format to follow for strwhere, the search value are always a string, so no need to convert
        /// key and value pairs are separated by '$' and the whole string is url encoded
        /// </summary>
        /// <param name="strwhere"></param>
        protected string GetWhereClause(string strwhere)
        {
            string outWhere = "";
            if (!strwhere.Equals(""))
            {
                // The caller URL-encodes the whole filter, so it is decoded before splitting; a
                // '$' inside a value therefore splits it as well.
                strwhere = HttpUtility.UrlDecode(strwhere);

                String[] aWhere = strwhere.Split('$');

                if (aWhere.Length > 0)
                {
                    // Every token is tested against the key names, values included, and the token
                    // after a matched key is used as its value. Example: "SurveyName$abc's" gives
                    // " AND sl.SurveyName like '%abc''s%' ". Unknown keys add nothing, and a
                    // repeated key adds one condition each time.
                    for (int i = 0; i < aWhere.Length; i++)
                    {

                        switch (aWhere[i])
                        {
                            case "SurveyName": outWhere += " AND sl.SurveyName like '%" + EscapeSqlValue(aWhere[i + 1]) + "%' "; break;
                            // The date text is inserted as a quoted literal without parsing, so
                            // converting it to a date is left to the database.
                            case "DateCreated_From": outWhere += " AND s.Created_Date >= '" + EscapeSqlValue(aWhere[i + 1]) + "' "; break;
                            case "DateCreated_To": outWhere += " AND s.Created_Date <= '" + EscapeSqlValue(aWhere[i + 1]) + "' "; break;
                        }
                    }
                }
            }
            return outWhere;
        }

        private static string EscapeSqlValue(string value)
        {
            // Doubles each single quote so the value stays inside the surrounding quoted literal;
            // for example a'b becomes a''b.
            return value.Replace("'", "''");
        }
        #endregion

        #region List / Get Report
        /// <summary>
        /// Returns one flat row per structure, question and answer node of the selected online
        /// surveys, with person count, percentage and average. Nullable numbers become 0 and flags
        /// false. The filters arrive as strings, and the timeout is raised to 180 seconds on the
        /// shared context first, which also holds for later calls on it.
        /// </summary>
        public List<SurveyResult> GetReport(string surveyOnlineId = "", string progressStateId = "", int langId = 0, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            ((IObjectContextAdapter)_entities).ObjectContext.CommandTimeout = 180;
            var data = _entities.udsp_SURVEY_ReportSurveyByOnlineRange(surveyOnlineId, progressStateId, langId, dateFrom, dateTo)
                .Select(s => new SurveyResult
                {
                    SurveyId = s.SurveyOnlineId ?? 0
                    , StructureId = s.StructureOnlineId ?? 0
                    , ParentQuestionId = s.QuestionOnlineParentId ?? 0
                    , QuestionId = s.QuestionOnlineId ?? 0
                    , AnswerId = s.AnswerOnlineId ?? 0
                    , Name = s.Name
                    , Comment = s.Comment
                    , Persion = s.TotalPersonAnswered ?? 0                    
                    , Cal = s.PercentAnswered ?? 0
                    , Average = s.AverageAnswered ?? 0
                    , Level = s.Level ?? 0
                    , AnswerType = s.AnswerTypeId ?? 0
                    , HeaderAnswer = s.Header
                    , HasAverage = s.CalculateAnswerAverage ?? false
                    , HasInputValue = s.HasInputValue ?? false
                    , IsContactInfo = s.IsContactInfo ?? false
                    , TotalPersonTakePart = s.TotalPersonTakePartInQuestion ?? 0
                    , MainSurveyId = s.SurveyId ?? 0
                    , MainStructureId = s.StructureId ?? 0
                    , MainQuestionId = s.QuestionId ?? 0
                    , MainAnswerId = s.AnswerId ?? 0
                });
            // ToList runs the procedure while the raised timeout is in effect.
            return data.ToList();
        }
        #endregion

        public List<SurveySummary> GetReportSummary(string surveyOnlineId = "", string progressStateId = "", int langId = 0, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            // Reads through the repository as a DataTable rather than the context, so each column
            // is converted by name below.
            var table = SurveyResultRepository.GetSurveySummary(surveyOnlineId, progressStateId, langId, dateFrom, dateTo);

            // Convert.ToInt32 throws on DBNull, so only the contact id and the two dates are
            // checked for it; the string columns come back as empty strings when null, because
            // Convert.ToString turns DBNull into an empty string.
            var data = table.AsEnumerable().Select(rw => new SurveySummary
            {
                SummaryId = Convert.ToInt32(rw["SURVEY_Data_SurveyResultSummary_id"]), 
                SurveyOnlineId = Convert.ToInt32(rw["fk_SURVEY_Base_SurveyOnline_id"]), 
                SurveyId = Convert.ToInt32(rw["fk_SURVEY_Base_Survey_id"]),
                SurveyProgressStateId = Convert.ToInt32(rw["fk_SURVEY_Code_SurveyProgressState_id"]), 
                ProgressStateName = Convert.ToString(rw["ProgressStateName"]),
                LanguageId = Convert.ToInt32(rw["fk_Language_id"]), 
                ContactId = Convert.IsDBNull(rw["fk_Contact_id"]) ? 0 : Convert.ToInt32(rw["fk_Contact_id"]),
                StartDate = Convert.IsDBNull(rw["Started_Date"]) ? null : (DateTime?)Convert.ToDateTime(rw["Started_Date"]),
                FinishDate = Convert.IsDBNull(rw["Finished_Date"]) ? null : (DateTime?)Convert.ToDateTime(rw["Finished_Date"]),
                FirstName = Convert.ToString(rw["Adr_Firstname"]),
                LastName = Convert.ToString(rw["Adr_Lastname"]),
                Salutation = Convert.ToString(rw["salutation"]),
                Company = Convert.ToString(rw["Adr_Company"]),
                Address=Convert.ToString(rw["Adr_Address"]),
                Postalcode = Convert.ToString(rw["Adr_Postalcode"]),
                City = Convert.ToString(rw["Adr_City"]),
                Phone = Convert.ToString(rw["Adr_Phone"]),
                Email = Convert.ToString(rw["Adr_Email"]),
                Info = Convert.ToString(rw["Adr_Info"]),
                 Product = Convert.ToString(rw["Adr_Product"]),
                Headquarter = Convert.ToString(rw["Adr_Headquarter"]),
                Website = Convert.ToString(rw["Adr_Website"]),
                ContactPerson = Convert.ToString(rw["Adr_ContactPerson"])
            });

            return data.ToList();
        }

        /// <summary>
        /// Returns the rows for a single summary id. The aggregate fields are set to 0 or false and
        /// SurveyId to 0, while the answer date and entered value are filled instead. HasInputValue
        /// arrives as a nullable number and counts as true only when it equals 1.
        /// </summary>
        public List<SurveyResult> GetContactReport(int summaryId, int langId = 0, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            var data = _entities.udsp_SURVEY_ReportSurveyByContact(summaryId, langId, dateFrom, dateTo)
                .Select(s => new SurveyResult
                {
                    SurveyId = 0
                    , StructureId = s.StructureOnlineId ?? 0
                    , ParentQuestionId = s.QuestionOnlineParentId ?? 0
                    , QuestionId = s.QuestionOnlineId ?? 0
                    , AnswerId = s.AnswerOnlineId ?? 0
                    , Name = s.Name
                    , Comment = s.Comment
                    , Persion = 0                    
                    , Cal = 0
                    , Average = 0
                    , Level = s.Level ?? 0
                    , HeaderAnswer = s.Header
                    , HasAverage = false
                    , HasInputValue = (s.HasInputValue ?? 0) == 1
                    , IsContactInfo = s.IsContactInfo ?? false
                    , AnsweredDate = s.AnsweredDate
                    , SurveyValue=s.SurveyValue
                });
            return data.ToList();
        }
        /// <summary>
        /// PRC: udsp_SURVEY_GetSurveyValuesByProgressStateRange
        /// </summary>
        /// <param name="surveyId">Surveyonline ids</param>
        /// <param name="questionId">Question ID</param>
        /// <param name="answerId">Answer Id</param>
        /// <param name="pageIndex">Page Index</param>
        /// <param name="pageSize">Page Size</param>
        /// <param name="progressState">Survey progress state</param>
        /// <returns>Selected records, each with the total record count</returns>
        public List<TextObject> loadText(int surveyId, int questionId, int answerId, int pageIndex, int pageSize, string progressState, string surveyOnlineIds,DateTime? dateFrom=null,DateTime? dateTo=null)
        {
            int total = 0;
            List<TextObject> list = new List<TextObject>();
            // A null progress filter is sent as an empty string, since a SqlParameter with a null
            // value would not be sent at all.
            progressState = string.IsNullOrEmpty(progressState) ? "" : progressState;

            // Output parameter for the total row count, marked OUT in the command text below.
            SqlParameter totalRow = new SqlParameter();
            totalRow.ParameterName = "total";
            totalRow.SqlDbType = SqlDbType.Int;
            totalRow.Direction = ParameterDirection.Output;

            // Parameters follow the order of the command text. A missing start date becomes new
            // DateTime(2000,1,1) and a missing end date DateTime.Now, so both bounds are always
            // sent.
            var data = _entities.Database.SqlQuery<udsp_SURVEY_GetSurveyValuesByProgressStateRange_Result>("udsp_SURVEY_GetSurveyValuesByProgressStateRange @SurveyOnlineIds, @QuestionId, @AnswerId,@DateFrom, @DateTo, @pageIndex, @pageSize, @total OUT, @SurveyProgressStateIds",
                                                                                                           new SqlParameter("SurveyOnlineIds", surveyOnlineIds),
                                                                                                           new SqlParameter("QuestionId", questionId),
                                                                                                           new SqlParameter("AnswerId", answerId),
                                                                                                           new SqlParameter("DateFrom", dateFrom.HasValue?dateFrom:new DateTime(2000,1,1)),
                                                                                                           new SqlParameter("DateTo", dateTo.HasValue ? dateTo : DateTime.Now),
                                                                                                           new SqlParameter("pageIndex", pageIndex),
                                                                                                           new SqlParameter("pageSize", pageSize),
                                                                                                           totalRow,
                                                                                                           new SqlParameter("SurveyProgressStateIds", progressState)).ToList();
            // ToList has already read every row, which is when SQL Server fills output parameters;
            // reading Value before that would give no total.
            total = (int)totalRow.Value;
            if (data.Count > 0)
            {
                // The same total is copied into every item so the caller can page from any row; an
                // empty result gives an empty list.
                foreach (udsp_SURVEY_GetSurveyValuesByProgressStateRange_Result item in data)
                {
                    TextObject value = new TextObject();
                    value.AnsDate = item.Answered_Date ?? default(DateTime);
                    value.AnsValue = item.SurveyValue;
                    value.Total = total;
                    list.Add(value);
                }
            }
            return list;
        }
        /// <summary>
        /// PRC: udsp_SURVEY_GetSurveyInfos
        /// </summary>
        /// <param name="surveyId">Survey online ids</param>
        /// <param name="pageIndex">Page Index</param>
        /// <param name="pageSize">Page Size</param>
        /// <returns>Selected records, each with the total record count</returns>
        public List<PersonInfoObject> loadPersonInfo(int surveyId, int pageIndex, int pageSize, string surveyOnlineIds,DateTime? dateFrom=null,DateTime? dateTo=null)
        {
            int total = 0;
            List<PersonInfoObject> list = new List<PersonInfoObject>();

            // Output parameter for the total count, filled once all rows have been read.
            SqlParameter totalRow = new SqlParameter();
            totalRow.ParameterName = "total";
            totalRow.SqlDbType = SqlDbType.Int;
            totalRow.Direction = ParameterDirection.Output;

            // Here the output parameter sits before the date pair, matching the command text;
            // missing dates get the same defaults as in loadText.
            var data = _entities.Database.SqlQuery<udsp_SURVEY_GetSurveyInfos_Result>("udsp_SURVEY_GetSurveyInfos @SurveyOnlineIds, @pageIndex, @pageSize, @total OUT, @FromDate, @ToDate",
                                                                                                           new SqlParameter("SurveyOnlineIds", surveyOnlineIds),
                                                                                                           new SqlParameter("pageIndex", pageIndex),
                                                                                                           new SqlParameter("pageSize", pageSize),
                                                                                                           totalRow,
                                                                                                           new SqlParameter("FromDate", dateFrom.HasValue?dateFrom:new DateTime(2000,1,1)),
                                                                                                           new SqlParameter("ToDate", dateTo.HasValue?dateTo:DateTime.Now)).ToList();
            // Read after ToList, once the output value is available.
            total = (int)totalRow.Value;
            if (data.Count > 0)
            {
                foreach (udsp_SURVEY_GetSurveyInfos_Result item in data)
                {
                    PersonInfoObject value = new PersonInfoObject();
                    // A missing contact id becomes 0.
                    value.ContactId = item.ContactId ?? 0;
                    value.Email = item.Email;
                    value.Info = item.Info;
                    value.FinishDate = item.FinishedDate;
                    value.Total = total;
                    list.Add(value);
                }
            }
            return list;
        }
        /// <summary>
        /// Builds the tree in place on the given rows: roots are rows with a structure id, no
        /// question, parent or answer, and a non-empty name. Each root is returned with its
        /// children attached by AddChild.
        /// </summary>
        public IEnumerable<SurveyResult> AddDataToTree(List<SurveyResult> list)
        {
            var nodes = new List<SurveyResult>();
            // Any exception ends the loop silently, and the roots gathered so far are returned
            // with whatever children were already attached.
            try
            {
                foreach (SurveyResult node in list.Where(r => r.StructureId > 0 && r.ParentQuestionId == 0 && r.QuestionId == 0 && r.AnswerId == 0 && !string.IsNullOrEmpty(r.Name)))
                {
                    nodes.Add(node);
                    AddChild(node, list);
                }
            }
            catch (Exception)
            {

            }
            return nodes;
        }

        /// <summary>
        /// Scans the whole list once per node. Example: under a root with StructureId 5, a question
        /// row (structure 5, parent 0, question 10, answer 0) becomes its child; the answer row (5,
        /// question 10, answer 3) and a sub-question (5, parent 10, question 11) then become
        /// children of question 10.
        /// </summary>
        private void AddChild(SurveyResult node, List<SurveyResult> list)
        {
            foreach (SurveyResult item in list)
            {
                // Children is created on the first pass, so a node visited here ends with a list
                // even when no row matched; answer rows are never passed back in, so their
                // Children is left as it was.
                if (node.Children == null)
                    node.Children = new List<SurveyResult>();

                // Only rows of the node's own structure are considered; a second root row with the
                // same StructureId would receive the same children again.
                if (item.StructureId == node.StructureId)
                {
                    // Answer rows attach to the question node with the same QuestionId and get no
                    // children of their own.
                    if (item.QuestionId > 0 && item.AnswerId > 0)
                    {
                        if (item.QuestionId == node.QuestionId)
                        {
                            node.Children.Add(item);
                        }
                    }
                    else if (item.QuestionId > 0 && item.AnswerId == 0)
                    {
                        // Top-level questions (no parent) attach only to the structure root, then
                        // collect their own answers and sub-questions.
                        if (node.StructureId > 0 && node.ParentQuestionId == 0 && node.QuestionId == 0 && item.ParentQuestionId == 0)
                        {
                            node.Children.Add(item);
                            AddChild(item, list);
                        }
                        else if (item.ParentQuestionId > 0 && item.QuestionId != node.QuestionId && item.ParentQuestionId == node.QuestionId)
                        {
                            // Sub-questions attach to the question named by their
                            // ParentQuestionId; the QuestionId check keeps a row whose parent
                            // equals its own id from attaching to itself.
                            node.Children.Add(item);
                            AddChild(item, list);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// PRC: udsp_SURVEY_GetSurveyNameBySummary
        /// </summary>
        /// <param name="summaryId"></param>
        /// <returns>Survey title</returns>
        public string GetSurveyNameWithSummaryId(int summaryId, int langId)
        {
            string value = "";
            var data = _entities.udsp_SURVEY_GetSurveyNameBySummary(summaryId, langId)
                                .Select(s => new BaseSurvey
                                {
                                    SurveyName = s.SurveyName
                                }).ToList();
            // Only the first row's name is used; no rows gives an empty string.
            if (data.Count > 0) value = data[0].SurveyName;
            
            return value;
        }

        #region List/GetSurveySummary
        /// <summary>
        /// PRC: udsp_SURVEY_GetSurveySummary_Backend
        /// </summary>
        /// <param name="summaryId"></param>
        /// <returns>Survey summary</returns>
        public List<SurveySummary> GetSurveySummaryById(int summaryId)
        {

            // Maps every row the procedure returns into a list even though one id is given; only
            // the contact id needs a null fallback here.
            var data = _entities.udsp_SURVEY_GetSurveySummary_Backend(summaryId)
                 .Select(s => new SurveySummary
                 {
                     SummaryId = s.SURVEY_Data_SurveyResultSummary_id,
                     SurveyOnlineId = s.fk_SURVEY_Base_SurveyOnline_id,
                     SurveyId = s.fk_SURVEY_Base_Survey_id,
                     SurveyProgressStateId = s.fk_SURVEY_Code_SurveyProgressState_id,
                     LanguageId = s.fk_Language_id,
                     ContactId = s.fk_Contact_id ?? 0,
                     StartDate = s.Started_Date,
                     FinishDate = s.Finished_Date,
                     FirstName = s.Adr_Firstname,
                     LastName = s.Adr_Lastname,
                    Salutation = s.salutation,
                     Company = s.Adr_Company,
                     Address=s.Adr_Address,
                     Postalcode = s.Adr_Postalcode,
                     City = s.Adr_City,
                     Phone = s.Adr_Phone,
                     Email = s.Adr_Email,
                     Info = s.Adr_Info,
                     Product = s.Adr_Product,
                     Headquarter = s.Adr_Headquarter,
                     Website = s.Adr_Website,
                     ContactPerson = s.Adr_ContactPerson

                 }).ToList();
            return data;

        }
        #endregion

        #region List/GetSurveyOnline
        /// <summary>
        /// PRC: udsp_SURVEY_GetSurveyOnlineByIDs
        /// </summary>
        /// <returns>Survey Online ID</returns>
        public List<DdlSurveyOnline> GetListSurOnByStrIDs(string Ids)
        {
            // The id list goes to the procedure as one string, and each matching online survey
            // comes back with its id and publication date.
            var data = _entities.udsp_SURVEY_GetSurveyOnlineByIDs(Ids)
                .Select(s => new DdlSurveyOnline
                {
                    Id = s.SURVEY_Base_SurveyOnline_id,
                    PublicationDate = s.Publication_Date
                }); 

            return data.ToList();
        }
        #endregion

        #region List ProgressState By StrIDs
        /// <summary>
        /// PRC: udsp_SURVEY_Select_ListProgressStateWithIDs
        /// </summary>
        /// <returns>Survey Progress state</returns>
        public List<ProgressState> GetListProgressOnByStrIDs(string Ids,int langId)
        {
            // The id list and language go to the procedure unchanged; each progress state comes
            // back with its id and name.
            var data = _entities.udsp_SURVEY_Select_ListProgressStateWithIDs(Ids,langId)
                .Select(s => new ProgressState
                {
                    Id = s.SURVEY_Code_SurveyProgressState_id,
                    ProgressStateName = s.ProgressStateName
                });

            return data.ToList();
        }
        #endregion

        #region List Line Chart Object

        public List<LineChartObject> GetListLineChart(int surveyId, DateTime? dateFrom, DateTime? dateTo,int langId)
        {
            // The dates are passed as given, null included, and a null person count becomes 0.
            return _entities.udsp_SURVEY_SurveyDateLineChart(surveyId, dateFrom, dateTo, langId)
                .Select(s => new LineChartObject 
                            { 
                                PersonCount = s.PersonCount ?? 0, 
                                StartDate = s.StartDate 
                            })
                .ToList();
        }
        #endregion

        #region Get Participation
        /// <summary>
        /// PRC udsp_SURVEY_CalcPaticipationBySurveyOnlineId
        /// </summary>
        /// <param name="surveyOnlineId">Survey Online Ids</param>
        /// <returns> participant</returns>
        public List<Participation> GetParticipationBySurveyOnlineIds(string surveyOnlineId = "", string progressStateId = "", DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            // Null progress state and participation values both default to 0.
            var data = _entities.udsp_SURVEY_CalcPaticipationBySurveyOnlineId(surveyOnlineId, progressStateId, dateFrom, dateTo)
                .Select(s => new Participation
                {
                    ProgressState = s.ProgressState ?? 0,
                    CalcParticipation = s.CalcParticipation ?? 0
                });
            return data.ToList();
        }
        #endregion
    }
}
