/*
 * A group type's byte id and name, matching DependencyAndGroup.GroupTypeId.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GroupType_Result
    {
        public byte Id { get; set; }
        public string GroupTypeName { get; set; }
    }
}
