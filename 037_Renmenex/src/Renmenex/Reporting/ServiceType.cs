/*
 * Represents one row of the SERVICE_TYPE table. The constructor loads the row for a given id
 * through a parameterized reader from SQLHelper.ExecuteReader. The static methods list all rows,
 * and update or insert a row through Utility.UpdateData and Utility.InsertData, adding the current
 * time and Identity.ContactId as audit values. The parameter names match the column names the
 * constructor reads, prefixed with @.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using System.Collections.Generic;

namespace Renmenex.Reporting
{
    /// <summary>
    /// Leistungsart.
    /// </summary>
    public class ServiceType
    {
        private bool mActive;
        private string mText;
        private string mDescription;
        private int mId;

        /// <summary>
        /// Id der Leistungsart
        /// </summary>
        public int Id
        {
            get { return mId; }
            set { mId = value; }
        }

        /// <summary>
        /// Beschreibung
        /// </summary>
        public string Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }

        /// <summary>
        /// Text
        /// </summary>
        public string Text
        {
            get { return mText; }
            set { mText = value; }
        }

        /// <summary>
        /// Ist die Leistungsart aktiv?
        /// </summary>
        public bool Active
        {
            get { return mActive; }
            set { mActive = value; }
        }

        /// <summary>
        /// Initialialisiert ein Objekt der Klasse ServiceType mit den entsprechenden
        /// Werten für die übergebene LeistungsartID.
        /// </summary>
        /// <param name="ServiceID">Leistungsart-ID</param>
        public ServiceType(object ServiceID)
        {
            // When no row matches, Read returns false and no error is raised, so the properties
            // keep their defaults: Id 0, Text and Description null, Active false.
            string SQL = @" SELECT service_type_id, service_name, description, active
                            FROM SERVICE_TYPE where service_type_id=@id";
            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@id", SqlDbType.Int);
            // ServiceID is an object, so it accepts an int or a numeric string; SqlClient converts
            // it to Int when the command runs, and non-numeric input fails at that point.
            param[0].Value = ServiceID;

            // Disposing the reader at the end of the using block also closes its connection,
            // because ExecuteReader opened the reader with CloseConnection.
            using (SqlDataReader dr = SQLHelper.ExecuteReader(SQL, param))
            {
                if (dr.Read())
                {
                    Id = DB.ToInt32(dr["service_type_id"]);
                    Text = DB.ToString(dr["service_name"]);
                    Description = DB.ToString(dr["description"]);
                    Active = DB.ToBoolean(dr["active"]);

                }
                dr.Close();
            }
        }

        /// <summary>
        /// Liefert alle Leistungsarten zurück
        /// </summary>
        /// <returns></returns>
        public static DataSet GetAllServices()
        {
            // Inactive rows are included, and description is not selected.
            string SQL = "SELECT service_type_id, service_name, active FROM SERVICE_TYPE order by service_name asc";
            return SQLHelper.ExecuteDataset(SQL);
        }

        /// <summary>
        /// Aktualisiert Informationen einer Leistungsart.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="text"></param>
        /// <param name="description"></param>
        /// <param name="active"></param>
        /// <returns></returns>
        public static int Update(object id, object text, object description, object active)
        {
            List<SqlParameter> param = new List<SqlParameter>();

            param.Add(Utility.CreateParam("@service_name", SqlDbType.VarChar, text));
            param.Add(Utility.CreateParam("@description", SqlDbType.VarChar, description));
            param.Add(Utility.CreateParam("@active", SqlDbType.Bit, active));
            // Each update stamps @modified with DateTime.Now, the local time of the web server,
            // and @modified_uid with Identity.ContactId; no @created values are passed here.
            param.Add(Utility.CreateParam("@modified", SqlDbType.DateTime, DateTime.Now));
            param.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, Identity.ContactId));
            // id is passed apart from the parameter list to select the row, and the int from
            // Utility.UpdateData is returned unchanged.
            return Utility.UpdateData(Structs.CU_Table.SERVICE_TYPE, param.ToArray(), id);
        }

        /// <summary>
        /// Legt eine neue Leistungsart an.
        /// </summary>
        /// <param name="text"></param>
        /// <param name="description"></param>
        /// <param name="active"></param>
        /// <returns></returns>
        public static int Insert(object text, object description, object active)
        {
            List<SqlParameter> param = new List<SqlParameter>();

            param.Add(Utility.CreateParam("@service_name", SqlDbType.VarChar, text));
            param.Add(Utility.CreateParam("@description", SqlDbType.VarChar, description));
            param.Add(Utility.CreateParam("@active", SqlDbType.Bit, active));
            // An insert stamps @created and @created_uid instead of the modified pair, and it
            // passes no id.
            param.Add(Utility.CreateParam("@created", SqlDbType.DateTime, DateTime.Now));
            param.Add(Utility.CreateParam("@created_uid", SqlDbType.Int, Identity.ContactId));

            return Utility.InsertData(Structs.CU_Table.SERVICE_TYPE, param.ToArray());
        }

    }
}
