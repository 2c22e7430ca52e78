/*
 * Null-object text record: Id reads 0, Name and Value read empty strings, and every setter ignores
 * its input.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class Empty_SURVEY_StructureText_Result : ISURVEY_StructureText_Result
    {
        public int Id 
        {
            get{ return 0; }
            set{}
        } 

        public string Name 
        {
            get{ return string.Empty; }
            set{}
        }

        public string Value
        {
            get{ return string.Empty; }
            set{}
        }
    }
}
