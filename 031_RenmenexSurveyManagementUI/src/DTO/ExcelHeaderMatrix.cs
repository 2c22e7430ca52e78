/*
 * Node of a tree of Excel header cells naming a question or answer within a structure. It also
 * holds the answer type, a contact info flag, its nesting Level and child headers.
 */
using System.Collections.Generic;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class ExcelHeaderMatrix
    {
        public int StructureId;
        public int ParentQuestionId;
        public int QuestionId;
        public int AnswerId;
        public string Name;
        public List<ExcelHeaderMatrix> Children { get; set; }
        public int AnswerType;
        public bool IsContactInfo;
        public int Level;

        public ExcelHeaderMatrix()
        {

        }
    }
}
