/*
 * Product image whose Url joins ImagePath and FileName directly; its large, medium and small URLs
 * insert a size suffix into FileName.
 */
using System;

namespace Renmenex.ProductManagement.Core
{
    public class ProductImage : BaseModel
    {
        public string FileName { get; set; }
        public string Description { get; set; }
        public string ImagePath { get; set; }
        public int Position { get; set; }

        public string Url
        {
            get
            {
                return ImagePath + FileName;
            }
        }

        public string UrlLarge
        {
            get
            {
                return ImagePath + GetAlternativeImg(FileName, "_Img_Large");
            }
        }
        public string UrlMedium
        {
            get
            {
                return ImagePath + GetAlternativeImg(FileName, "_Img_Medium");
            }
        }

        public string UrlSmall
        {
            get
            {
                return ImagePath + GetAlternativeImg(FileName, "_Img_Small");
            }
        }

        /// <summary>
        /// For example, ImagePath "/img/" with FileName "chair.jpg" gives UrlSmall
        /// "/img/chair_Img_Small.jpg". A name with no dot, or only a leading dot, comes back
        /// unchanged. Unlike the version in ProductConfigurationDetail, a null filename throws
        /// instead of giving "".
        /// </summary>
        public string GetAlternativeImg(string filename, string sizeSuffix)
        {
            int index = filename.LastIndexOf('.');
            if (index <= 0)
                return filename;
            
            string ext = filename.Substring(index);
            
            filename = filename.Substring(0, index) + sizeSuffix + ext;

            return filename;
        }
    }
}
