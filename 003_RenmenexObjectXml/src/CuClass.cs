/*
 * Maps class names to fixed, non-contiguous integer codes; casting an unlisted number such as 8
 * still yields a CuClass.
 */
namespace Renmenex.ObjectXml
{
    public enum CuClass
    {
        Web = 1,
        Rubric = 2,
        Page = 3,
        Container = 4,
        Text = 5,
        Image = 6,
        ContainerSet = 7,
        ContainerSetImage = 700,
        File = 9,
        Link = 12,
        DateField = 14,
        PageContentList = 95
    }
}
