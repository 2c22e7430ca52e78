/*
 * Maps NL_POSITION rows to Position objects. A single Position works through the LoadableObject
 * base, which is given the table and id column. Lists of positions work through LoadableList, and
 * each subclass only supplies how a reader row becomes properties.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class Position : LoadableObject
    {
        #region Constructors

        public Position()
        {
            TableName = "NL_POSITION";
            IdColumn = "position_id";
        }

        #endregion

        #region Properties

        public string Positionname { get; set; }

        #endregion

        #region Methods

        protected override void ReadReader(System.Data.SqlClient.SqlDataReader reader)
        {
            // Copies only position_name from the current row.
            Positionname = DBTools.ToString(reader["position_name"]);
        }

        #endregion
    }

    public class Positions : LoadableList<Position>
    {
        #region Constructors

        public Positions()
            : base("NL_POSITION")
        {
        }

        /// <summary>
        /// The language id and show-all switch are handed to the base together with the table name;
        /// their filtering happens there.
        /// </summary>
        public Positions(int languageId, bool showAll)
            : base(languageId, showAll, "NL_POSITION")
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Each list item is a fresh Position, so id, language and status are filled here along
        /// with the name.
        /// </summary>
        protected override Position ReadReaderToObject(System.Data.SqlClient.SqlDataReader reader)
        {
            Position position = new Position();

            position.ID = DBTools.ToInt32(reader["position_id"]);
            position.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
            position.Positionname = DBTools.ToString(reader["position_name"]);
            position.Status = DBTools.ToInt32(reader["status"]);

            return position;
        }

        #endregion
    }
}
