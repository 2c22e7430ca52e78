/*
 * Generic outcome wrapper with a success flag, a message, one scalar value and an untyped data
 * payload.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ResultDto
    {
        /// <summary>
        /// Starts as failed, so a result only reports success after IsSuccess is set explicitly.
        /// </summary>
        public ResultDto()
        {
            IsSuccess = false;
        }

        public bool IsSuccess { get; set; }
        public string Message { get; set; }
        public object SingleValue { get; set; }
        public object Data { get; set; }
    }
}
