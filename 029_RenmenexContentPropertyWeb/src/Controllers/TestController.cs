/*
 * Exposes two GET endpoints that run maintenance jobs and return a JSON success flag. Generate
 * asks _xmlService to write the property XML file for one object. Import reads a saved-properties
 * command from a fixed JSON file and resolves its object id if needed. It then saves the
 * properties and a publish document built from them.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using Renmenex.ContentProperty.Domain;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentUpdate;
using Renmenex.ObjectXml;
using Renmenex.ContentProperty.Domain.Xml;
using System.IO;
using Newtonsoft.Json;

namespace Renmenex.ContentProperty.Web.Controllers
{
    public class TestController : Controller
    {
        private readonly IXmlService _xmlService;
        private readonly IObjectXmlService _objectXmlService;
        private readonly IContentPropertyService _contentPropertyService;
        private readonly IDataService _dataService;

        public TestController(IXmlService xmlService, 
            IContentPropertyService contentPropertyService,
            IObjectXmlService objectXmlService,
            IDataService dataService)
        {
            _xmlService = xmlService;
            _objectXmlService = objectXmlService;
            _contentPropertyService = contentPropertyService;
            _dataService = dataService;
        }


        public JsonResult Generate(int objId)
        {
            _xmlService.CreatePropertyXmlFile(objId, isSelectionDefinition: false);
            
            // Reports success whenever CreatePropertyXmlFile returns without throwing.
            return Json(new { success = true}, JsonRequestBehavior.AllowGet);
        }

        public JsonResult Import()
        {
            ImportContentProperty();

            // Always reports success, because ImportContentProperty catches every exception and
            // returns 1.
            return Json(new { success = true }, JsonRequestBehavior.AllowGet);
        }


        private int ImportContentProperty()
        {
            var obj = new ContentPropertyImport();

            var jsonPath = @"D:\258345-258379.json";
            try
            {
                var jobject = DeserializeJson<SaveObjContentPropertiesCommand>(jsonPath);
                // try to find obj id from front ent id for trademark
                // file name should be [obj id/front end id]
                var fileName = Path.GetFileNameWithoutExtension(jsonPath) ?? string.Empty;
                // When the file holds no positive ObjId and its name contains a hyphen, the file
                // name is looked up as a frontend id for the command's client.
                if ((!jobject.ObjId.HasValue || jobject.ObjId <= 0) && fileName.Contains("-"))
                {
                    jobject.ObjId = _dataService.GetObjIdByFrontendId(jobject.ClientId, fileName);
                }
                _contentPropertyService.SaveProperties(jobject);

                // The publish document is built and saved only after SaveProperties returns, so an
                // exception there skips it.
                var doc = ContentController.MakePublishListDocument(jobject);
                _contentPropertyService.SavePublishDocument(doc);
            }
            catch (Exception )
            {
            }

            return 1;
        }


        private static T DeserializeJson<T>(string jsonFilePath)
        {
            T deserializedObject = default(T);
            // A missing file returns default(T) without reading anything.
            if (!System.IO.File.Exists(jsonFilePath)) return deserializedObject;

            using (System.IO.TextReader txtReader = new System.IO.StreamReader(jsonFilePath))
            {
                deserializedObject = JsonConvert.DeserializeObject<T>(txtReader.ReadToEnd());
            }

            return deserializedObject;
        }
    }
}
