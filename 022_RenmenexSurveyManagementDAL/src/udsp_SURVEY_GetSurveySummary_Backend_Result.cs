/*
 * One summary row holding its own id, the survey-online, survey, progress-state and language ids
 * it refers to, start and finish dates, and address fields prefixed Adr_.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveySummary_Backend_Result
    {
        public int SURVEY_Data_SurveyResultSummary_id { get; set; }
        public int fk_SURVEY_Base_SurveyOnline_id { get; set; }
        public int fk_SURVEY_Base_Survey_id { get; set; }
        public int fk_SURVEY_Code_SurveyProgressState_id { get; set; }

        public int fk_Language_id { get; set; }

        /// <summary>
        /// This is the only nullable id, so a row can carry no contact.
        /// </summary>
        public int? fk_Contact_id { get; set; }
        public DateTime? Started_Date { get; set; }
        public DateTime? Finished_Date { get; set; }
        public string Adr_Firstname { get; set; }
        public string Adr_Lastname { get; set; }
        /// <summary>
        /// This field is lower-case and lacks the Adr_ prefix, unlike the other address fields.
        /// </summary>
        public string salutation { get; set; }
        public string Adr_Company { get; set; }
        public string Adr_Address { get; set; }
        public string Adr_Postalcode { get; set; }
        public string Adr_City { get; set; }
        public string Adr_Phone { get; set; }
        public string Adr_Email { get; set; }
        public string Adr_Info { get; set; }
        public string Adr_Product { get; set; }
        public string Adr_Headquarter { get; set; }
        public string Adr_Website { get; set; }
        public string Adr_ContactPerson { get; set; }
    }
}
