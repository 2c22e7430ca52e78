/*
 * Renders a survey's online version to HTML through a Razor view and publishes it as a static
 * file, plus small endpoints for the backend pages. GenerateSurveyOnline is the shared core: it
 * loads the survey-online record and the survey's settings, picks image and file folders by the
 * Protocol setting, and renders the chosen template into a string. SurverResultSummary calls it
 * with the summary variant of the template and returns the markup directly. PublishSurvey calls it
 * for language 0, writes the result and its images locally through CreateFileInLocal, and for FTP
 * then uploads those files. Settings are read with Single, so each needed setting must exist
 * exactly once per survey and language.
 */
using Renmenex.ContentUpdate;
using Renmenex.SurveyManagement.DAL;
using Renmenex.SurveyManagement.DAL.Enums;
using Renmenex.SurveyManagement.DAL.Repositories;
using Renmenex.SurveyManagement.UI.BLL;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.UI.Helper;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web.Mvc;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyGeneralController : Controller
    {
        // GET: /SurveyGeneral/Paginator
        public ActionResult Paginator()
        {
            // No model is passed to this view.
            return View();
        }

        /// <summary>
        /// Returns progress states as JSON, with langId handed straight to the stored procedure, so
        /// a null id is forwarded unchanged; AllowGet is required because MVC otherwise refuses
        /// JSON responses to GET requests.
        /// </summary>
        public JsonResult GetListProgressState(int? langId)
        {
            SurveyEntities entities = new SurveyEntities();          
            var lstProgressState = entities.udsp_SURVEY_Select_ListProgressState_Backend(langId).Select(s=>new ProgressState
            {
                Id = s.SURVEY_Code_SurveyProgressState_id,
                ProgressStateName = s.ProgressStateName
            });

            return Json(lstProgressState.ToList(), JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// Looks up a result summary by id and renders its survey online with the result-summary
        /// template, returning raw HTML content instead of a view.
        /// </summary>
        public ActionResult SurverResultSummary(int id)
        {
            // ViewBag shares ViewData with the rendering in GenerateSurveyOnline, so the template
            // can read this id.
            ViewBag.SurveyResultSummaryId = id;

            var serviceBaseSurvey = new ServiceBaseSurvey();
            var lstSurveySummary = serviceBaseSurvey.GetSurveySummaryById(id);

            // When no summary row matches, an empty SurveySummary is used so rendering still runs
            // with that object's default ids rather than failing on null.
            var surveySummary = lstSurveySummary.FirstOrDefault() ?? new SurveySummary();            
            string result = GenerateSurveyOnline(surveySummary.SurveyOnlineId, surveySummary.LanguageId, surveySummary.SurveyId, true);

            return Content(result);
        }

        /// <summary>
        /// Returns the rendered HTML of survey-online id in languageId, with surveyId choosing the
        /// settings; when resultSummary is true the template's ".cshtml" suffix becomes
        /// "ResultSummary.cshtml".
        /// </summary>
        public string GenerateSurveyOnline(int id, int languageId, int surveyId, bool resultSummary)
        {
            var result = SurveyOnlineRepository.GetSurveyOnlineById(id, languageId);
            var lstSettings = SurveyRepository.GetSurveySettings(surveyId, languageId);
            // Single throws when the Protocol setting is absent or listed twice.
            string uploadOption = lstSettings.Where(x => x.Id == (int)SurveySettings.Protocol).Single().Value;

            string localImagePath = string.Empty;
            string localFilePath = string.Empty;
            // The match ignores case, so "ftp" and "FTP" both pick the FTP folders and any other
            // value falls back to the local folders.
            if (string.Compare(uploadOption, "FTP", StringComparison.OrdinalIgnoreCase) == 0)
            {
                localImagePath = lstSettings.Where(x => x.Id == (int)SurveySettings.FtpImageFolder).Single().Value;
                localFilePath = lstSettings.Where(x => x.Id == (int)SurveySettings.FtpFolder).Single().Value;
            }
            else
            {
                localImagePath = lstSettings.Where(x => x.Id == (int)SurveySettings.LocalImageFolder).Single().Value;
                localFilePath = lstSettings.Where(x => x.Id == (int)SurveySettings.LocalFolder).Single().Value;
            }

            // These values travel in ViewData into the rendered template, which is how it learns
            // the language and where images and files live.
            ViewBag.languageId = languageId;
            ViewBag.imageFolder = localImagePath;
            ViewBag.fileFolder = localFilePath;

            var template = result.TemplatePath;

            // With no stored template path the current action's name is used as the view name, for
            // example "SurverResultSummary" or "PublishSurvey" depending on which action called.
            if (string.IsNullOrEmpty(template))
                template = ControllerContext.RouteData.GetRequiredString("action");
            if (resultSummary)
            {
                // Example: "~/Views/Survey/Default.cshtml" becomes
                // "~/Views/Survey/DefaultResultSummary.cshtml"; a name without ".cshtml", such as
                // the action-name fallback, is left unchanged.
                template = template.Replace(".cshtml", "ResultSummary.cshtml");
            }

            ViewData.Model = result;
            // The partial view renders into this StringWriter rather than the response, so the
            // HTML can be returned as a string or saved to a file.
            using (var sw = new StringWriter())
            {
                var viewResult = ViewEngines.Engines.FindPartialView(ControllerContext, template);
                var viewContext = new ViewContext(ControllerContext, viewResult.View, ViewData, TempData, sw);
                viewResult.View.Render(viewContext, sw);

                return sw.GetStringBuilder().ToString();
            }
        }

        /// <summary>
        /// Creates a survey-online record, renders it and deploys the file and its images by the
        /// Protocol setting: "FTP" writes locally and then uploads, "SMB" only writes locally, and
        /// any other value does nothing after rendering.
        /// </summary>
        public void PublishSurvey(int surveyId)
        {
            // The record is created once per call, before the language loop, and its returned id
            // is the one rendered below.
            var surveyOnlineId = SurveyRepository.GenerateSurveyOnline(surveyId, Identity.ContactId);
            Obj oCMS = new Obj();
            foreach (Language lang in oCMS.Languages)
            {
                if (lang.Id == 0)//Hien tai chi phat sinh cho tieng Viet
                {
                    var lstSurveySettings = SurveyRepository.GetSurveySettings(surveyId, lang.Id);
                    // Languages with no settings for this survey are skipped without rendering.
                    if (lstSurveySettings.Count > 0)
                    {
                        string content = string.Empty;
                        content = GenerateSurveyOnline(surveyOnlineId, lang.Id, surveyId, false);
                        string deploymentTypeFile = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.Protocol).Single().Value;
                        string fileName = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.FileName).Single().Value;
                        // CreateFileInLocal fills this with "/structureId/languageId" subfolders
                        // of copied images, which the FTP image upload below then reads.
                        List<string> arrFolder = new List<string>();
                        #region If deployment type = FTP
                        //upload to ftp
                        if (string.Compare(deploymentTypeFile, "FTP", StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            string localPath = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.LocalFolder).Single().Value;
                            string localImagePath = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.LocalImageFolder).Single().Value;
                            if (localPath != null && localImagePath != null)
                            {
                                bool isWriteLocal = CreateFileInLocal(localPath, localImagePath, fileName, lang.Id, surveyId, content, arrFolder);
                                // A failed local write skips this language silently, unlike the
                                // SMB branch, which throws.
                                if (!isWriteLocal) { continue; }
                                string host = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.FtpServer).Single().Value;
                                string user = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.FtpUser).Single().Value;
                                string pass = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.FtpPassword).Single().Value;

                                string ftpVirtualPath = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.FtpFolder).Single().Value;
                                string ftpImagePath = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.FtpImageFolder).Single().Value;
                                // The upload sends the file CreateFileInLocal just wrote, read
                                // back from the mapped local folder, so the local write must come
                                // first.
                                string localFileName = Path.Combine(Server.MapPath(localPath), fileName);
                                byte[] sourceFile = System.IO.File.ReadAllBytes(localFileName);

                                //create file ftp
                                string correctFolder = UtilityHelper.RegexFolderName(ftpVirtualPath);
                                UtilityHelper.CreatedFileOnFTP(user, pass, host, correctFolder, sourceFile, fileName);

                                //publish image
                                string imageLocalPath = Server.MapPath(localImagePath);
                                // Both checks continue to the next language after the page itself
                                // has already been uploaded.
                                if (imageLocalPath == null) continue;
                                if (!Directory.Exists(imageLocalPath)) continue;
                                foreach (string folder in arrFolder)
                                {
                                    // The trailing slash is trimmed because each folder entry
                                    // starts with "/", so "images/" plus "/12/0" gives
                                    // "images/12/0".
                                    if (ftpImagePath.EndsWith("/")) ftpImagePath = ftpImagePath.Substring(0, ftpImagePath.Length - 1);
                                    var virtualImagePath = ftpImagePath + folder;
                                    // Every file found in the local subfolder is uploaded, not
                                    // only those copied during this publish.
                                    foreach (string file in Directory.GetFiles(imageLocalPath + "/" + folder))
                                    {
                                        var imgFile = System.IO.File.ReadAllBytes(file);
                                        virtualImagePath = UtilityHelper.RegexFolderName(virtualImagePath);
                                        UtilityHelper.CreatedFileOnFTP(user, pass, host, virtualImagePath, imgFile, Path.GetFileName(file));
                                    }
                                }
                            }
                        }
                        #endregion
                        else if (string.Compare(deploymentTypeFile, "SMB", StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            string path = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.LocalFolder).Single().Value;

                            var imagePath = lstSurveySettings.Where(x => x.Id == (int)SurveySettings.LocalImageFolder).Single().Value;
                            // For SMB the local folder is the deployment target, so a failed write
                            // is raised as an IOException instead of being skipped.
                            if (!CreateFileInLocal(path, imagePath, fileName, lang.Id, surveyId, content, arrFolder))
                            {
                                throw new IOException("Could not write survey files to " + path);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Writes content to fileName inside the mapped localPath, overwriting any existing file,
        /// then copies each structure's images from its source folder into the public image folder
        /// under localImagePath. Any exception yields false, and files and arrFolder entries made
        /// before it remain.
        /// </summary>
        private bool CreateFileInLocal(string localPath, string localImagePath, string fileName, int languageId, int surveyId, string content, List<string> arrFolder)
        {
            try
            {
                string fileFullPath = Server.MapPath(localPath);

                if (!Directory.Exists(fileFullPath))
                {
                    Directory.CreateDirectory(fileFullPath);
                }
                using (StreamWriter sw = new StreamWriter(Path.Combine(fileFullPath, fileName), false))
                {
                    sw.Write(content);
                }

                //copy image            
                var lstStructures = SurveyStructureRepository.LoadSurveyStructureBySurvey(surveyId, languageId);
                foreach (var structure in lstStructures)
                {
                    // Structures without an image folder have no images to copy.
                    if (!string.IsNullOrEmpty(structure.ImageFolderPath))
                    {
                        var imageFolder = Server.MapPath(UtilityHelper.GetImageFolderPath(structure.ImageFolderPath, languageId, surveyId));
                        var lstStructureImages = SurveyStructureRepository.LoadStructureImage(structure.Id, languageId);

                        foreach (var structureImage in lstStructureImages.Where(x => !string.IsNullOrEmpty(x.FileName)))
                        {
                            string sourceFileName = Path.Combine(imageFolder, structureImage.FileName);
                            // Image records whose file is missing on disk are skipped without
                            // failing the publish.
                            if (System.IO.File.Exists(sourceFileName))
                            {
                                byte[] sourceFile = System.IO.File.ReadAllBytes(sourceFileName);

                                // An entry is added once per copied image, so a folder holding
                                // several images appears several times.
                                arrFolder.Add("/" + structure.Id + "/" + languageId);

                                string destinationFolder = Server.MapPath(UtilityHelper.GetPublicImageFolderPath(localImagePath, structure.Id, languageId));
                                if (!Directory.Exists(destinationFolder))
                                {
                                    Directory.CreateDirectory(destinationFolder);
                                }
                                System.IO.File.WriteAllBytes(Path.Combine(destinationFolder, structureImage.FileName), sourceFile);
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }
    }
}
