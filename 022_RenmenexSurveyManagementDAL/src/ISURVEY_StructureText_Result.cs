/*
 * Declares the fields of a structure text record: an id, a name and its value.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public interface ISURVEY_StructureText_Result
    {
         int Id { get; set; }
        string Name { get; set; }
        string Value { get; set; }
    }
}
