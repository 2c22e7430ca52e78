/*
 * A structure's id, name, template path, nullable position, image folder path and a non-nullable
 * OriginalStructureId.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_StructureOnline_Result
    {
        public int Id { get; set; }
        public string StructureName { get; set; }
        public string TemplatePath { get; set; }
        public int? Position { get; set; }
        public string ImageFolderPath { get; set; }
        public int OriginalStructureId { get; set; }
    }
}
