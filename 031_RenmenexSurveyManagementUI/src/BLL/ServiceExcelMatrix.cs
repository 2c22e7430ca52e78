/*
 * Builds data for an Excel report of one online survey. GetListHeader loads flat header rows, and
 * AddDataToTree with AddChild links them into a tree: structure, questions, sub-questions,
 * answers. GetListContactBySurvey loads respondent rows, and GetExcelContactInfos fills the
 * contact rows' personal details with one extra query each and attaches that respondent's answer
 * rows as children. All queries share the instance's _entities context.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;
using Renmenex.SurveyManagement.UI.DTO;

namespace Renmenex.SurveyManagement.UI.BLL
{
    public class ServiceExcelMatrix
    {
        readonly SurveyEntities _entities = new SurveyEntities();
        public List<ExcelHeaderMatrix> GetListHeader(int langId, int surveyOnlineID)
        {
            // Null ids become 0, and later code reads 0 as "not set". A row with StructureId 5 and
            // every other id 0 is a structure heading.
            var list = _entities.udsp_SURVEY_ReportSurveyBySurveyOnline(surveyOnlineID, langId).Select(s => new ExcelHeaderMatrix()
            {
                StructureId = s.StructureOnlineId ?? 0,
                ParentQuestionId = s.QuestionOnlineParentId ?? 0,
                QuestionId = s.QuestionOnlineId ?? 0,
                AnswerId = s.AnswerOnlineId ?? 0,
                Name = s.Name,
                AnswerType = s.AnswerTypeId,
                IsContactInfo = s.IsContactInfo ?? false,
                Level = s.Level ?? 0,
            }).ToList();

            return list;
        }

        /// <summary>
        /// Roots are structure rows with a non-empty Name; their subtrees are linked in place on
        /// the same row objects. Any exception is caught, and the roots added so far are returned.
        /// </summary>
        public List<ExcelHeaderMatrix> AddDataToTree(List<ExcelHeaderMatrix> list)
        {
            var newList = new List<ExcelHeaderMatrix>();
            try
            {
                foreach (var node in list.Where(r => 
                                                r.StructureId > 0
                                                && r.ParentQuestionId == 0
                                                && r.QuestionId == 0
                                                && r.AnswerId == 0
                                                && !string.IsNullOrEmpty(r.Name)))
                {
                    newList.Add(node);
                    AddChild(node, list);
                }
            }
            catch (Exception)
            {

            }
            return newList;
        }

        /// <summary>
        /// Scans the whole list for each node, comparing ids only within the node's structure.
        /// Example: rows S5, Q7 (parent 0), Q9 (parent 7), A3 (question 9) give S5 → Q7 → Q9 → A3.
        /// Q7 is top-level under S5, Q9's parent matches Q7, and A3's QuestionId matches Q9.
        /// </summary>
        private void AddChild(ExcelHeaderMatrix node, List<ExcelHeaderMatrix> list)
        {
            foreach (var hs in list)
            {
                #region
                // Children is created on the first pass, so with a non-empty list every visited
                // node ends with a list, possibly empty, never null.
                if (node.Children == null)
                    node.Children = new List<ExcelHeaderMatrix>();
                #endregion

                if (hs.StructureId == node.StructureId)
                {
                    // Answer rows attach only to the question node with the same QuestionId. A
                    // structure node has QuestionId 0, so it never takes answers directly.
                    if (hs.QuestionId > 0 && hs.AnswerId > 0)
                    {
                        if (hs.QuestionId == node.QuestionId)
                        {
                            node.Children.Add(hs);                       
                        }
                    }
                    else if (hs.QuestionId > 0 && hs.AnswerId == 0)
                    {
                        // Top-level questions (ParentQuestionId 0) attach only to the structure
                        // node itself.
                        if (node.StructureId > 0 
                            && node.ParentQuestionId == 0
                            && node.QuestionId == 0
                            && hs.ParentQuestionId == 0)
                        {
                            node.Children.Add(hs);
                            AddChild(hs, list);
                        }
                        else
                        {
                            // The QuestionId check keeps a row from being added as its own child.
                            if (hs.ParentQuestionId > 0
                            && hs.QuestionId != node.QuestionId
                            && hs.ParentQuestionId == node.QuestionId)
                            {
                                node.Children.Add(hs);
                                AddChild(hs, list);
                            }
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Returns the highest Level, or 0 for an empty list; levels 1, 3, 2 give 3.
        /// </summary>
        public int GetMaxLevelHeader(List<ExcelHeaderMatrix> list)
        {
            var maxLevel = 0;
            foreach (var l in list)
            {
                if (l.Level > maxLevel) maxLevel = l.Level;
            }
            return maxLevel;
        }
        
        
        
        /// <summary>
        /// Only rows flagged IsContactInfo become top-level entries; the catch rethrows, so errors
        /// reach the caller unchanged.
        /// </summary>
        public List<ExcelContactInfo> GetExcelContactInfos(int surveyOnlineID, int langId)
        {
            var contactInfos = GetListContactBySurvey(surveyOnlineID, langId);

            var newList = new List<ExcelContactInfo>();
            try
            {
                foreach (var node in contactInfos.Where(r => r.IsContactInfo))
                {
                    // This is one query per contact row. When the procedure returns no row, the
                    // result is null and the personal details are left unset.
                    var contInfo = GetContactBySummaryId(node.SummaryId, langId);
                    if (contInfo != null)
                        AddInfo4ExcelContact(node, contInfo);

                    newList.Add(node);
                    // Example: rows (summary 12, contact), (12, answer), (13, answer) give contact
                    // 12 one child.
                    AddChild4Contact(node, contactInfos);
                }
            }
            catch (Exception)
            {
                throw;
            }
            return newList;
        }

        public List<ExcelContactInfo> GetListContactBySurvey(int surveyOnlineID, int langId)
        {

            // IsContactInfo arrives as a number, and only 1 counts as true. A null ContactId
            // becomes 0.
            var list = _entities.udsp_SURVEY_GetContactInfosBySurveyOnline(surveyOnlineID, langId)
                .Select(s => new ExcelContactInfo()
                {
                    SummaryId = s.SummaryId,
                    ContactId = s.ContactId ?? 0,
                    QuestionId = s.QuestionOnlineId,
                    AnswerId = s.AnswerOnlineId,
                    SurveyValue = s.SurveyValue,
                    IsContactInfo = s.IsContactInfo == 1 ? true : false,
                    AnswerTypeId = s.AnswerTypeId,
                }).ToList();

            return list;
        }

        /// <summary>
        /// Only the first row is used when the procedure returns several.
        /// </summary>
        public udsp_SURVEY_GetContactInfoBySummary_Result GetContactBySummaryId(int summaryId, int langId)
        {
            var result = _entities.udsp_SURVEY_GetContactInfoBySummary(summaryId, langId).ToList();
            var listInfo = result.ToList();
            if (listInfo.Count > 0) return listInfo[0];

            return null;
        }

        /// <summary>
        /// Copies the personal fields only; SurveyValue and the ids on the row stay as loaded.
        /// </summary>
        private void AddInfo4ExcelContact(ExcelContactInfo n, udsp_SURVEY_GetContactInfoBySummary_Result contInfo)
        {
            #region
            n.FinishDate = contInfo.FinishedDate;
            n.Salutation = contInfo.Salutation;
            n.FirstName = contInfo.Firstname;
            n.LastName = contInfo.Lastname;
            n.Company = contInfo.Company;
            n.Address = contInfo.Address;
            n.Postalcode = contInfo.Postalcode;
            n.City = contInfo.City;
            n.Phone = contInfo.Phone;
            n.Email = contInfo.Email;
            n.Info = contInfo.Info;
            n.IsReceiveNewsletter = contInfo.IsReceiveNewsletter;
            #endregion

        }

        private void AddChild4Contact(ExcelContactInfo node, List<ExcelContactInfo> list)
        {
            foreach (var hs in list)
            {

                #region
                if (node.Children == null)
                    node.Children = new List<ExcelContactInfo>();
                #endregion

                // Children are the non-contact rows of the same respondent, matched by SummaryId.
                if (!hs.IsContactInfo
                    && hs.SummaryId == node.SummaryId)
                {
                    node.Children.Add(hs);
                }

            }
        }

    }
}
