/*
 * One text answer with its date, its value and a Total count.
 */
using System;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class TextObject
    {
        public DateTime AnsDate;
        public string AnsValue;
        public int Total;
    }
}
