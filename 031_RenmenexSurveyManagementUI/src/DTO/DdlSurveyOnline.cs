/*
 * Pairs a survey online id with its nullable publication date.
 */
using System;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class DdlSurveyOnline
    {
        public int Id;
        public DateTime? PublicationDate;
    }
}
