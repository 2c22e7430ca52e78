/*
 * Shared base that gives each derived model an Id and a LanguageCode.
 */
namespace Renmenex.ProductManagement.Core
{
    public class BaseModel
    {
        public int Id { get; set; }
        public int LanguageCode { get; set; }
    }
}
