/*
 * Saves a template record to the database through SqlHelper. Save picks the SqlUpdate text when Id
 * is positive and the SqlInsert text otherwise. Both statements get their parameters from
 * CreateParameters, which derived classes may extend. Insert runs as a scalar query and stores the
 * returned value as Id, so a positive result makes later Save calls update that row. Hide sets
 * Hidden and saves in one step.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;

namespace Renmenex.ContentUpdate.Templates
{
    public class ManageableTemplate : IManageableTemplate
    {
        #region IManageableTemplate Members

        public int? Id { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// Notes
        /// is the full path, including extension of the managed template file
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// Set this to true to hide this template file from the list of managed templates and not damage the relations with content objects.
        /// </summary>
        public bool Hidden { get; set; }

        public string SqlUpdate { get; set; }

        public string SqlInsert { get; set; }

        public void Save()
        {
            // A null, zero or negative Id all count as new and take the insert path.
            if (Id.HasValue && Id.Value > 0)
            {
                Update();
            }
            else
            {
                Insert();
            }
        }

        protected void Update()
        {
            SqlHelper.ExecuteNonQuery(Utility.ConnString, System.Data.CommandType.Text, SqlUpdate, CreateParameters().ToArray());
        }

        protected void Insert()
        {
            var newId = SqlHelper.ExecuteScalar(Utility.ConnString, System.Data.CommandType.Text, SqlInsert, CreateParameters().ToArray());
            // A null scalar converts to 0, which leaves Id at 0 so the next Save inserts again.
            this.Id = new int?(Convert.ToInt32(newId));
        }

        protected virtual List<SqlParameter> CreateParameters()
        {
            List<SqlParameter> parameters = new List<SqlParameter>() {
                new SqlParameter("Name", Name),
                new SqlParameter("Notes", Notes ?? ""),
                new SqlParameter("Hidden", Hidden),
            };
            // Id is sent only when it has a value, so inserting a template whose Id is null passes
            // no Id parameter, while an Id of 0 is still sent.
            if (Id.HasValue) parameters.Add(new SqlParameter("Id", Id.Value));
            return parameters;
        }

        public void Hide()
        {
            Hidden = true;
            Save();
        }

        #endregion

        /// <summary>
        /// Only the four columns are read; SqlUpdate and SqlInsert stay unset and must be assigned
        /// before calling Save on the returned instance.
        /// </summary>
        protected static IManageableTemplate GetTemplateFromReader(SqlDataReader reader)
        {
            return new ManageableTemplate()
            {
                Id = new int?(Convert.ToInt32(reader["Id"])),
                Name = Convert.ToString(reader["Name"]),
                Notes = Convert.ToString(reader["Notes"]),
                Hidden = Convert.ToBoolean(reader["Hidden"])
            };
        }

    }
}
