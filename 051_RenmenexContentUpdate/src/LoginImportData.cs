namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// Data for or about a login Import.
    /// These Data help to connect the Login with the Form.
    /// </summary>
    public class LoginImportData
    {
        /// <summary>
        /// Identifies the form definition the imported logins are connected to.
        /// </summary>
        public int FormDefId;
        /// <summary>
        /// The collection name of the Username in the Import File.
        /// </summary>
        public string UsernameColName;
        /// <summary>
        /// The collection name of the Password in the Import File.
        /// </summary>
        public string PasswordColName;
    }
}
