using System.Collections.Generic;

namespace Renmenex.ContentUpdate.CUBusinessLogic
{
    public class HttpPostedFile
    {
        private List<HttpPostedFileProperty> _Properties = null;
        /// <summary>
        /// The name of the posted file
        /// </summary>
        public string FileName { get; set; }
        /// <summary>
        /// The MIME content type of the posted file
        /// </summary>
        public string ContentType { get; set; }
        /// <summary>
        /// The size of the posted file in bytes
        /// </summary>
        public int ContentLength { get; set; }
        /// <summary>
        /// The content of the posted file
        /// </summary>
        public System.IO.Stream InputStream { get; set; }
        /// <summary>
        /// Additional properties of the posted file
        /// </summary>
        public List<HttpPostedFileProperty> Properties
        { 
            get
            {
                if (_Properties == null)
                {
                    _Properties = new List<HttpPostedFileProperty>();
                }
                return _Properties;
            }
            set
            {
                _Properties = value;
            }
        }
    }
}
