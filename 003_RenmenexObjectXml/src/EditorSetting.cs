/*
 * Plain holder for three integer library ids: page, container and part.
 */
namespace Renmenex.ObjectXml
{
    public class EditorSetting
    {
        public int PageLibId { get; set; }
        public int ContainerLibId { get; set; }
        public int PartLibId { get; set; }
    }
}
