/*
 * A configuration groups its detail values in Details. Each detail derives large, medium and small
 * image file names from ImageName by inserting a size suffix before the extension.
 */
using System.Collections.Generic;

namespace Renmenex.ProductManagement.Core.Models
{
    public class ProductConfiguration
    {
        public int ConfigurationId { get; set; }
        public string Name { get; set; }
        public int Position { get; set; }
        public virtual List<ProductConfigurationDetail> Details { get; set; }
    }

    public class ProductConfigurationDetail
    {
        public int ConfigurationId { get; set; }
        public int ConfigurationDetailId { get; set; }
        public string ConfigurationDetailValue { get; set; }
        public bool FreeDefinition { get; set; }
        public bool OnStock { get; set; }
        public string ImageName { get; set; }

        public string UrlLarge
        {
            get { return GetAlternativeImg(ImageName, "_Config_Img_Large"); }
        }

        public string UrlMedium
        {
            get { return GetAlternativeImg(ImageName, "_Config_Img_Medium"); }
        }

        public string UrlSmall
        {
            get { return GetAlternativeImg(ImageName, "_Config_Img_Small"); }
        }

        public string ImageDescription { get; set; }
        public int Position { get; set; }

        /// <summary>
        /// Returns only a file name, with no path, and gives "" for a null or empty name. For
        /// example, "knob.png" with "_Config_Img_Small" becomes "knob_Config_Img_Small.png". Only
        /// the last dot counts, so "a.b.png" becomes "a.b_Config_Img_Small.png".
        /// </summary>
        private string GetAlternativeImg(string filename, string sizeSuffix)
        {
            if (string.IsNullOrEmpty(filename))
            {
                return "";
            }

            var lastIndexOf = filename.LastIndexOf('.');
            // A name with no dot, or with its only dot at index 0 as in ".png", comes back
            // unchanged.
            if (lastIndexOf <= 0)
                return filename;

            var ext = filename.Substring(lastIndexOf);

            filename = filename.Substring(0, lastIndexOf) + sizeSuffix + ext;

            return filename;
        }
    }
}
