/*
 * Tree node for survey results, holding a question's or answer's name, person count, calculated
 * and average values, and flags for averages, free input, contact info and Excel visibility.
 * Children nests further results. ListChildPerson and ListChildText carry per-person and text
 * answers. The Main fields hold a second set of survey, structure, question and answer ids.
 */
using System;
using System.Collections.Generic;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class SurveyResult
    {
        public int SurveyId;
        public int StructureId;
        public int ParentQuestionId;
        public int QuestionId;
        public int AnswerId;
        public string Name;
        public string Comment;
        public int Persion;
        public decimal Cal;
        public decimal Average;
        public List<SurveyResult> Children { get; set; }
        public int Level;
        public int AnswerType;
        public string HeaderAnswer;
        public bool HasAverage;
        public bool HasInputValue;
        public bool IsContactInfo;
        public bool NotShowInExcel = false;
        public int TotalPersonTakePart;
        public DateTime? AnsweredDate;
        public string SurveyValue;
        public List<PersonInfoObject> ListChildPerson { get; set; }
        public List<TextObject> ListChildText { get; set; }
        public int MainSurveyId;
        public int MainStructureId;
        public int MainQuestionId;
        public int MainAnswerId;
    }
}
