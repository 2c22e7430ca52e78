/*
 * Null-object image record: every getter returns 0 or an empty string and every setter throws its
 * value away. A name lookup that finds nothing can return this, so callers read blanks instead of
 * a null reference.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class Empty_SURVEY_StructureImage_Result : ISURVEY_StructureImage_Result
    {
        public int Id
        {
            get{ return 0; }
            // The assigned value is dropped, so setting Id to 5 and then reading it still gives 0.
            set{}
        }

        public string Name
        {
            get{ return string.Empty; }
            set{}
        }

        public string Description
        {
            get{ return string.Empty; }
            set{}
        }

        public string FileName
        {
            get{ return string.Empty; }
            set{}
        }

        public int StructureId
        {
            get{ return 0; }
            set{}
        }

        public string ImageFolderPath
        {
            get{ return string.Empty; }
            set{}
        }

        public string Url
        {
            get{ return string.Empty; }
            set{}
        }
    }
}
