/*
 * Declares the fields of a structure image record: its id, name, description, file name, owning
 * structure id, folder path and URL.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public interface ISURVEY_StructureImage_Result
    {
         int Id { get; set; }
        string Name { get; set; }      
        string Description { get; set; }
        string FileName { get; set; }
        int StructureId { get; set; }
        string ImageFolderPath { get; set; }
        string Url { get; set; }
    }
}
