/*
 * Pairs a message text with a success flag.
 */
namespace Renmenex.Product.Helper.Dto
{
    public class ResponseMessage
    {
        public string Message { get; set; }

        public bool IsSuccessfull { get; set; }
    }
}
