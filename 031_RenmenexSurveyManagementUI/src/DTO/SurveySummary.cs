/*
 * Flat record of one participant's survey attempt. It holds the summary, survey online and survey
 * ids, the progress state id and name, language, contact id, and start and finish dates. It also
 * carries the participant's personal and company details.
 */
using System;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class SurveySummary
    {
        public int SummaryId;
        public int SurveyOnlineId;
        public int SurveyId;
        public int SurveyProgressStateId;
        public string ProgressStateName;
        public int LanguageId;
        public int ContactId;
        public DateTime? StartDate;
        public DateTime? FinishDate;
        public string FirstName;
        public string LastName;
        public string Salutation;
        public string Company;
        public string Address;
        public string Postalcode;
        public string City;
        public string Phone;
        public string Email;
        public string Info;
        public string Product;
        public string Headquarter;
        public string Website;
        public string ContactPerson;
    }
}
