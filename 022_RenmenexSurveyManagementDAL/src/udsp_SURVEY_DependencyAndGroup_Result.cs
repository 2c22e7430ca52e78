/*
 * Links parent, group, dependency, question and answer ids. Every field is nullable, and
 * GroupTypeId is a byte like udsp_SURVEY_GroupType_Result.Id.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_DependencyAndGroup_Result
    {
        public int? ParentId { get; set; }
        public int? GroupId { get; set; }
        public byte? GroupTypeId { get; set; }
        public int? DependencyId { get; set; }
        public int? QuestionId { get; set; }
        public int? AnswerId { get; set; }
    }
}
