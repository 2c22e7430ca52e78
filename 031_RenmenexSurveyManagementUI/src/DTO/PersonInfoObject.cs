/*
 * One participant's contact id, email, info text and nullable finish date, with a Total count.
 */
using System;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class PersonInfoObject
    {
        public int ContactId;
        public string Email;
        public string Info;
        public DateTime? FinishDate;
        public int Total;
    }
}
