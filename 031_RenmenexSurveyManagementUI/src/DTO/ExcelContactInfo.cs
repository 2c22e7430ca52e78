/*
 * Data holder for one contact's answer in an Excel export. It holds the summary, question and
 * answer ids with the answered value and answer type, plus the contact's personal details, finish
 * date and newsletter flag. Children lets entries nest.
 */
using System;
using System.Collections.Generic;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class ExcelContactInfo
    {
        public int SummaryId;
        public int ContactId;
        public int QuestionId;
        public int AnswerId;
        public string SurveyValue;
        public bool IsContactInfo;

        public int AnswerTypeId;
        public DateTime? FinishDate;
        public string Salutation;
        public string FirstName;
        public string LastName;
        public string Company;
        public string Address;
        public string Postalcode;
        public string City;
        public string Phone;
        public string Email;
        public string Info;
        public int IsReceiveNewsletter;
        public List<ExcelContactInfo> Children;

        public ExcelContactInfo()
        {
        }
    }
}
