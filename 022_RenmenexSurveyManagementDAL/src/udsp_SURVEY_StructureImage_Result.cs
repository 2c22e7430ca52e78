/*
 * Image row using auto-properties. SurveyStructureImages holds rows of this type and returns them
 * through the shared image interface.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_StructureImage_Result : ISURVEY_StructureImage_Result
    {
        public string Url
        {
            get; set;
        }

        public int Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string FileName { get; set; }
        public int StructureId { get; set; }
        public string ImageFolderPath { get; set; }
    }
}
