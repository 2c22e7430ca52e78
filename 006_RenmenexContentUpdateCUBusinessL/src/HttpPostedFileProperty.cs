namespace Renmenex.ContentUpdate.CUBusinessLogic
{
    public class HttpPostedFileProperty
    {
        /// <summary>
        /// The property name
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// The property value
        /// </summary>
        public byte[] Value { get; set; }
    }
}
