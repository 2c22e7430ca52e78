/*
 * Finds the id of a responsibility type from part of its name. The default constructor leaves
 * ResponsibilityID at 0.
 */
using System;
using System.Data.SqlClient;

namespace Renmenex.Reporting
{
    [Serializable]
	public class Responsibility
	{
        private int mResponsibilityID;
        public int ResponsibilityID { get { return this.mResponsibilityID; } set { this.mResponsibilityID = value; } }

        #region Constructors and Destructors

        public Responsibility()
        {
        }

        public Responsibility(string name)
        {
            string sql = SQLHelper.SQL_Select("responsibility_typ_id", "RESPONSIBILITY_TYP", "name LIKE @name");
            SqlParameter[] param = new SqlParameter[1];
            // The trimmed name is wrapped in % wildcards, so any name containing it matches. Only
            // the first returned row is used, and without a match the id stays 0.
            param[0] = new SqlParameter("@name", "%" + name.Trim() + "%");
            SqlDataReader dr = SQLHelper.GetSingleResult(sql, param);
            if (dr.HasRows)
            {
                dr.Read();
                this.ResponsibilityID = DB.ToInt32(dr[0]);
            }
            dr.Close();
        }

        #endregion
	}
}
