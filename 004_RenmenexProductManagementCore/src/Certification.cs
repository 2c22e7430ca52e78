/*
 * A certificate attached to a product through BaseProductId and CodeCertificateId, with its
 * display name, image file name and image path.
 */
namespace Renmenex.ProductManagement.Core
{
    public class Certification : BaseModel
    {
        public int BaseProductId { get; set; }
        public int CodeCertificateId { get; set; }
        public bool Active { get; set; }
        public int Position { get; set; }

        public string CertificateName { get; set; }
        public string ImageName { get; set; }
        public string ImagePath { get; set; }
    }
}
