using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Web.Http;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Repositories;
using Renmenex.ContentUpdate;
using System.IO;
using File = System.IO.File;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Renmenex.SurveyManagement.UI.DTO;
using System.Web;
using Renmenex.SurveyManagement.UI.Helper;

namespace Renmenex.SurveyManagement.UI.ApiControllers {

    /// <summary>
    /// This ApiController is used for performing survey's structure and question 
    /// operations. Such as add, update and delete.
    /// </summary>
    public class SurveyStructuresController : ApiController {

        private static readonly HashSet<string> AllowedImageExtensions = new HashSet<string>(
            StringComparer.OrdinalIgnoreCase) { ".jpg", ".jpeg", ".png", ".gif", ".bmp" };

        #region action methods

        /// <summary>
        /// Loads the structure for the given survey id
        /// </summary>
        /// <param name="surveyId"></param>
        /// <returns></returns>
        public IEnumerable<udsp_SURVEY_Structure_Result> GetBySurveyId(int surveyId, int languageId) {
            return SurveyStructureRepository.LoadSurveyStructureBySurvey(surveyId, languageId);
        }

        /// <summary>
        /// This method inserts a structure and return inserted identifier
        /// </summary>
        /// <param name="languageId">The current language identifier</param>
        /// <param name="structure">The structure object</param>
        /// <returns>The inserted structure identifier</returns>
        public HttpResponseMessage InsertSurveyStructure(int languageId, udsp_SURVEY_Structure_Result structure) {
            int insertedStructureId = SurveyStructureRepository.InsertStructure(
                languageId, structure, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.Created, new { Id = insertedStructureId });
        }

        /// <summary>
        /// This method updates the structure.
        /// </summary>
        /// <param name="id">The structure identifier</param>
        /// <param name="languageId">The current language identifier</param>
        /// <param name="structure">The structure</param>
        /// <returns></returns>
        public HttpResponseMessage UpdateSurveyStructure(int id, int languageId, udsp_SURVEY_Structure_Result structure) {
            SurveyStructureRepository.UpdateStructure(id, languageId, structure, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.NoContent);
        }

        /// <summary>
        /// This method deletes the structure and its related objects as well.
        /// 
        /// Deletes the structure, it's sub structures, texts, images, questions and 
        /// their related objects.
        /// </summary>
        /// <param name="id">The structure identifier</param>        
        public void DeleteSurveyStructure(int id) {
            SurveyStructureRepository.DeleteStructure(id, Identity.ContactId);
        }

        /// <summary>
        /// This method reorders the structure's position. 
        /// 
        /// Automatically adjusts the other structure's position.
        /// </summary>
        /// <param name="structureId">The structure identifier</param>
        /// <param name="newPosition">The new position</param>
        public void ReorderStructurePosition(int structureId, int newPosition) {
            SurveyStructureRepository.ReorderStructurePosition(structureId, newPosition, Identity.ContactId);
        }

        /// <summary>
        /// This method loads the structure's dependency and its dependency.
        /// </summary>
        /// <remarks>
        /// One structure can have only one dependency group as the root of all dependency 
        /// items but one group can contain multiple dependency items as children.
        /// E.g. GroupX(G1)
        ///         |- SurveyQuestion 1 - SurveyAnswer 1 (D1)
        ///         |- SurveyQuestion 2 - SurveyAnswer 2 (D2)
        ///              |- GroupY(G2)
        ///                 |- SurveyQuestion 3 - SurveyAnswer 3 (D3)
        ///                 |- SurveyQuestion 4 - SurveyAnswer 4 (D4)
        /// </remarks>
        /// <param name="structureId">The structure identifier</param>
        /// <returns></returns>
        [HttpGet]
        public DependencyItem LoadDependencies(int structureId) {
            List<udsp_SURVEY_DependencyAndGroup_Result> result = SurveyStructureRepository.LoadDependencies(structureId);

            DependencyItem dependencyGroup = DependencyItem.ConvertDependencies(result, null, true)
                .SingleOrDefault();

            return dependencyGroup;
        }

        /// <summary>
        /// This method create a dependency group for the given structure.
        /// </summary>
        /// <param name="structureId">The structure identifier</param>
        /// <param name="dependencyGroup">The dependencyGroup object</param>
        /// <returns></returns>
        public HttpResponseMessage CreateRootDependencyGroup(int structureId, DependencyGroup dependencyGroup) {
            int insertedGroupId = SurveyStructureRepository
                .CreateRootDependencyGroup(structureId, dependencyGroup.GroupTypeId);

            return Request.CreateResponse(HttpStatusCode.Created, new { Id = insertedGroupId });
        }

        #region structure text and image actions

        /// <summary>
        /// This method load the structure's text and image.
        /// </summary>
        /// <param name="structureId">The structure identifier</param>
        /// <param name="languageId">The language identifier</param>
        /// <returns></returns>
        [HttpGet]
        public object LoadStructureTextsAndImages(int structureId, int languageId) {
            //Load the structure object using the structureId
            udsp_SURVEY_Structure_Result structure = SurveyStructureRepository.LoadStructureById(
                structureId, 0);

            SurveyStructureImages loadedImages = SurveyStructureRepository.LoadStructureImage(
                structureId, languageId);

            loadedImages.ToList()
                          .ForEach(image =>
                              image.Url = UtilityHelper
                              .GetImageFilePath(structure.ImageFolderPath, languageId, image.FileName, structure.surveyId)
                          );

            return new
            {
                Texts = SurveyStructureRepository.LoadStructureText(structureId, languageId),
                Images = loadedImages
            };
        }

        /// <summary>
        /// This method updates the structure text.
        /// </summary>
        /// <param name="languageId">The language identifier</param>
        /// <param name="Text">The structure text object</param>
        [HttpPost]
        public void UpdateStructureText(int languageId, udsp_SURVEY_StructureText_Result Text) {
            SurveyStructureRepository.UpdateText(Text, languageId, Identity.ContactId);
        }

        /// <summary>
        /// This method inserts structure text.
        /// </summary>
        /// <param name="structureId">The structure identifier</param>
        /// <param name="languageId">The language identifier</param>
        /// <param name="Text">The text object</param>
        /// <returns>Returns the inserted text identifier</returns>
        [HttpPost]
        public HttpResponseMessage InsertStructureText(int structureId, int languageId, 
                udsp_SURVEY_StructureText_Result Text) {
            int insertedTextId = SurveyStructureRepository.InsertText(Text, 
                structureId, languageId, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.Created, new { Id = insertedTextId });
        }

        /// <summary>
        /// This method deletes the structure text.
        /// </summary>
        /// <param name="textId">The text identifier</param>
        [HttpDelete]
        public void DeleteStructureText(int textId) {
            SurveyStructureRepository.DeleteText(textId, Identity.ContactId);
        }

        /// <summary>
        /// This method deletes the structure image
        /// </summary>
        /// <param name="imageId"></param>
        /// <param name="surveyId">The related survey identifier</param>
        [HttpDelete]
        public void DeleteStructureImage(int imageId, int surveyId) {
            Obj cuObject = new Obj();

            //loop against the languages to get the image file. Since, the files are 
            //stored language based, images are also language based
            foreach (Language lang in cuObject.Languages) {
                udsp_SURVEY_StructureImage_Result langSpecificImage =
                    SurveyStructureRepository.GetStructureImageById(imageId, lang.Id);

                string physicalPath = UtilityHelper.GetImagePhysicalFilePath(
                    langSpecificImage.ImageFolderPath,
                    lang.Id,
                    langSpecificImage.FileName,
                    surveyId);

                //check the image's file existence and delete it
                if (!String.IsNullOrEmpty(physicalPath) && File.Exists(physicalPath)) {
                    File.Delete(physicalPath);
                }
            }

            SurveyStructureRepository.DeleteImage(imageId, Identity.ContactId);
        }

        /// <summary>
        /// This method uploads the structure image.
        /// </summary>
        /// <returns>Ajax response containing uploaded image url</returns>
        /// <param name="languageId">The language identifier</param>
        [HttpPost]
        public Task<HttpResponseMessage> UploadStructureImage(int languageId) {
            /* 
                Note: To get the structureId of the image, the client browser
                send it along with image using form data that is standard ajax
                call can't able to send data because form object is internally
                used in the code.
             */

            if (!Request.Content.IsMimeMultipartContent()) {
                throw new HttpResponseException(HttpStatusCode.UnsupportedMediaType);
            }

            /* 
                Note: App_Data is specially protected directory form web's access
                therefore, don't use that :)
             */
            string root = HttpContext.Current.Server.MapPath("~/SurveyImages");
            if (!Directory.Exists(root)) {
                Directory.CreateDirectory(root);
            }

            MultipartFormDataStreamProvider provider = new MultipartFormDataStreamProvider(root);
            var Server = HttpContext.Current.Server;

            var task = Request.Content.ReadAsMultipartAsync(provider)
                      .ContinueWith<HttpResponseMessage>(t => {
                          if (t.IsFaulted || t.IsCanceled) {
                              return Request.CreateErrorResponse(HttpStatusCode.InternalServerError, t.Exception);
                          }

                          udsp_SURVEY_StructureImage_Result image = JsonConvert.DeserializeObject<udsp_SURVEY_StructureImage_Result>
                                (provider.FormData.Get("imageObj"));

                          int structureId = JsonConvert.DeserializeObject<int>(provider.FormData.Get("structureId"));

                          //Load the structure object using the structureId
                          udsp_SURVEY_Structure_Result structure =
                                SurveyStructureRepository.LoadStructureById(structureId, 0);

                          string imageFolderPath = structure.ImageFolderPath;

                          string destinationDirectory = Server.MapPath(
                              UtilityHelper.GetImageFolderPath(imageFolderPath, languageId, structure.surveyId));

                          if (!Directory.Exists(destinationDirectory)) {
                              Directory.CreateDirectory(destinationDirectory);
                          }

                          foreach (var file in provider.FileData) {
                              string uploadedFilePath = file.LocalFileName;

                              image.FileName = Path.GetFileName(file.Headers.ContentDisposition.FileName.Replace("\"", ""));

                              if (!AllowedImageExtensions.Contains(Path.GetExtension(image.FileName))) {
                                  File.Delete(uploadedFilePath);
                                  return Request.CreateErrorResponse(HttpStatusCode.BadRequest, "Unsupported image file type.");
                              }

                              string destFilePath = Path.Combine(destinationDirectory, image.FileName);

                              if (File.Exists(destFilePath)) {
                                  File.Delete(destFilePath);
                              }

                              File.Move(uploadedFilePath, destFilePath);
                          }

                          if (image.Id > 0) {
                              SurveyStructureRepository.UpdateImage(image, languageId, Identity.ContactId);

                              return Request.CreateResponse(HttpStatusCode.OK, new {
                                  FileName = image.FileName,
                                  Url = UtilityHelper.GetImageFilePath(imageFolderPath, languageId, image.FileName, structure.surveyId)
                              });
                          } else {
                              int insertedId = SurveyStructureRepository.InsertImage(
                                  image, structureId, languageId, Identity.ContactId);

                              return Request.CreateResponse(HttpStatusCode.Created, new {
                                  Id = insertedId,
                                  FileName = image.FileName,
                                  Url = UtilityHelper.GetImageFilePath(imageFolderPath, languageId, image.FileName, structure.surveyId)
                              });
                          }
                      });

            return task;
        }

        /// <summary>
        /// This method updates the structure image.
        /// </summary>
        /// <param name="languageId">The language identifier</param>
        /// <param name="Image">The image object</param>
        [HttpPost]
        public void UpdateStructureImage(int languageId, udsp_SURVEY_StructureImage_Result Image) {
            SurveyStructureRepository.UpdateImage(Image, languageId, Identity.ContactId);
        }

        /// <summary>
        /// This method inserts a new structure image
        /// </summary>
        /// <param name="structureId"></param>
        /// <param name="languageId">The langauge identifier</param>
        /// <param name="Image">The image object</param>
        /// <returns></returns>
        [HttpPost]
        public HttpResponseMessage InsertStructureImage(int structureId, int languageId,
                udsp_SURVEY_StructureImage_Result Image) {
            int insertedImageId = SurveyStructureRepository.InsertImage(
                Image, structureId, languageId, Identity.ContactId);

            return Request.CreateResponse(HttpStatusCode.Created, new { Id = insertedImageId });
        }

        #endregion
        
        #endregion
    }
}
