/*
 * Data holder for one survey row, with its name, language, creator contact and a TotalRow count
 * carried on each row.
 */
using Renmenex.SurveyManagement.DAL;
using System;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class BaseSurvey
    {
        public int Id;
        public DateTime? DateCreated;
        public int SurveyNameId;
        public string SurveyName;
        public int SurveyLangId;
        public int ContactId;
        public int TotalRow;
    }
}
