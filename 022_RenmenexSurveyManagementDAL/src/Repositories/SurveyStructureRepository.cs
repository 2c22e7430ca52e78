/*
 * Static data-access helpers for survey structures and their texts, images and dependency groups.
 * Each method opens its own SurveyEntities context in a using block, calls one stored-procedure
 * function on it, and returns any result before the context is disposed, so no state is shared
 * between calls. Lists are read with ToList inside the block so every row is fetched while the
 * context is still open. Insert methods return the new id from the single row the procedure
 * yields, and the write methods pass the acting user id through to the procedure.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.Entity.Core.Objects;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;
using System.Data.Entity.Core.EntityClient;

namespace Renmenex.SurveyManagement.DAL.Repositories
{
    public class SurveyStructureRepository
    {
         #region "Structure"

        public static List<udsp_SURVEY_Structure_Result> LoadSurveyStructureBySurvey(int surveyId, int languageId)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                return cxtSurvey.udsp_SURVEY_GetStructureBySurvey(surveyId, languageId).ToList();
            }
        }

        /// <summary>
        /// The language defaults to 0 when omitted; FirstOrDefault yields null when the procedure
        /// returns no row.
        /// </summary>
        public static udsp_SURVEY_Structure_Result LoadStructureById(int structureId, int languageId=0)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                return cxtSurvey.udsp_SURVEY_GetStructureById(structureId, languageId).FirstOrDefault();
            }
        }
        /// <summary>
        /// ImageFolderPath must be non-null, since StartsWith is called on it before the insert.
        /// </summary>
        public static int InsertStructure(int languageId, udsp_SURVEY_Structure_Result structure, int userID)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                string path= structure.ImageFolderPath;
                // A path already starting with "~/" is kept; any other gets the fixed prefix, so
                // "abc" becomes "~/SurveyImages/abc".
                if (!path.StartsWith("~/"))
                {
                    path = String.Concat("~/SurveyImages/",
                        structure.ImageFolderPath);
                }
                // Single requires exactly one result row and Value requires it to be non-null,
                // otherwise an exception is thrown instead of an id being returned.
                return cxtSurvey.udsp_SURVEY_InsertStructure(structure.surveyId, languageId, structure.StructureName, userID, structure.TemplatePath, path, structure.Position).Single().Value;
            }
        }
        public static void UpdateStructure(int id, int languageId, udsp_SURVEY_Structure_Result structure, int userID)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
              // Unlike InsertStructure, the folder path is passed as given, with no prefix added.
              cxtSurvey.udsp_SURVEY_UpdateStructure(id, languageId, structure.StructureName, userID, structure.TemplatePath, structure.ImageFolderPath, structure.Position);
            }
        }

        public static void DeleteStructure(int id,int userId)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
               cxtSurvey.udsp_SURVEY_DeleteStructure(id,userId);
            }
        }

        public static void ReorderStructurePosition(int structureId,int newPosition,int UserID)
        {
                       using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
               cxtSurvey.udsp_SURVEY_ReorderStructurePosition(structureId,newPosition,UserID);
            }
        }
        public static List<udsp_SURVEY_DependencyAndGroup_Result> LoadDependencies(int structureId)
        {
                using (SurveyEntities cxtSurvey = new SurveyEntities())
            { 
              return cxtSurvey.udsp_SURVEY_GetAllDependencyAndGroupByParentGroup(structureId, true).ToList<udsp_SURVEY_DependencyAndGroup_Result>();
            }
        }

        /// <summary>
        /// Returns the id of the new group, read the same way as in the insert methods, from a
        /// single non-null row.
        /// </summary>
        public static int CreateRootDependencyGroup(int structureId, byte GroupTypeID)
        {
               using (SurveyEntities cxtSurvey = new SurveyEntities())
            { 
              return cxtSurvey.udsp_SURVEY_InsertRootDependencyGroup(structureId,GroupTypeID, true).Single().Value;
            }
        }

        #endregion 
        public static List<udsp_SURVEY_StructureText_Result> LoadStructureText(int structureId, int languageId)
        {
              using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                return cxtSurvey.udsp_SURVEY_GetStructureTextByStructure(structureId, languageId).ToList();
            }
        }

        /// <summary>
        /// The row to change is chosen by Text.Id; the structure is not passed, so only name and
        /// value are rewritten.
        /// </summary>
        public static void UpdateText(udsp_SURVEY_StructureText_Result Text, int languageId, int UserId)
        {
           using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                cxtSurvey.udsp_SURVEY_UpdateStructureText(Text.Id, languageId, Text.Name, UserId, Text.Value);
            }

        }

        /// <summary>
        /// The structure comes from structureId rather than from the text object, and Text.Id is
        /// not read; the returned value is the new text id.
        /// </summary>
        public static int InsertText(udsp_SURVEY_StructureText_Result Text,int structureId, int languageId, int UserId)
        {                   
                using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                return cxtSurvey.udsp_SURVEY_InsertStructureText(structureId, languageId, Text.Name, UserId, Text.Value).Single().Value;
            }
        }

        /// <summary>
        /// The fetched image rows are wrapped in a SurveyStructureImages object, which receives an
        /// already materialized list.
        /// </summary>
        public static SurveyStructureImages LoadStructureImage(int structureId, int languageId)
        {

             using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                return new SurveyStructureImages( cxtSurvey.udsp_SURVEY_GetStructureImageByStructure(structureId, languageId).ToList());
            }
        }

        /// <summary>
        /// Image.Id, ImageFolderPath and Url are not sent; only name, description and file name are
        /// stored, and the new image id is returned.
        /// </summary>
        public static int InsertImage(udsp_SURVEY_StructureImage_Result Image, int structureId, int languageId, int UserId)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                return cxtSurvey.udsp_SURVEY_InsertStructureImage(structureId, languageId, Image.Name,Image.Description,Image.FileName,UserId).Single().Value;
            }
        }

        /// <summary>
        /// Image.Id selects the image to update; the structure it belongs to is left as it is.
        /// </summary>
        public static void UpdateImage(udsp_SURVEY_StructureImage_Result Image, int languageId, int UserId)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                cxtSurvey.udsp_SURVEY_UpdateStructureImage(Image.Id, languageId, Image.Name, Image.Description, Image.FileName, UserId);
            }

        }

        public static void DeleteText(int textId,int UserId)
        {      
               using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                cxtSurvey.udsp_SURVEY_DeleteStructureText(textId,UserId);
            }
        }

        public static void DeleteImage(int imageId,int UserId)
        {

            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                cxtSurvey.udsp_SURVEY_DeleteStructureImage(imageId,UserId);
            }
        }

        public static udsp_SURVEY_StructureImage_Result GetStructureImageById(int imageId, int languageId)
        {
            using (SurveyEntities cxtSurvey = new SurveyEntities())
            {
                // Single throws when no image or more than one matches, unlike LoadStructureById,
                // which returns null when nothing is found.
                return cxtSurvey.udsp_SURVEY_GetStructureImageById(imageId, languageId).Single();
            }
        }
    }
}
