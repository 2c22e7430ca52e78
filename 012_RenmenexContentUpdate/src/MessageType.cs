namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// define the section where the selectedvalue are declared
    /// </summary>
    public enum MessageType
    {
        /// <summary>
        /// Values start at 1, so a default zero matches no message type.
        /// </summary>
        Error = 1,
        GeneralError = 2,
        Confirmation = 3,
    }
}
