/*
 * Holds ConfirmMsg, whose properties return JavaScript confirm snippets for client click handlers;
 * None returns an empty string.
 */
using System.Data.SqlClient;

namespace Reporting
{
    public class Strucs
    {
        #region "CONSTRUCTORS"

        public Strucs()
        {

        }

        #endregion

        #region "CONFIRMATION MESSAGES"

        public struct ConfirmMsg
        {
            public string None { get { return string.Empty; } }
            /// <summary>
            /// In an onclick handler, returning false when the user declines stops the click.
            /// </summary>
            public string Save { get { return "return confirm('Continue save?');"; } }
            public string Cancel { get { return "return confirm('Continue cancel?');"; } }
            public string New { get { return "return confirm('Create new?');"; } }
        }

        #endregion
    }
}
