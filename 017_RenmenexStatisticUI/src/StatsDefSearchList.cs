/*
 * Searches statistic definitions through the stored procedure
 * udsp_STAT_StatisticDefinition_SearchList and returns a DataView. The view can be cut to one page
 * by filtering on the RowNum column the procedure returns. GetRowsCount runs the same search
 * without paging to count all matches.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Globalization;

namespace Renmenex.StatisticUI
{
    public class StatsDefSearchList
    {
        public DataView GetResults(string iStatisticName, string iStatisticGroup, 
            string iStatisticCreator, string iStatisticCreateDate, 
            string sortByField, int StartRow, int PageSize)
        {
            if (string.IsNullOrEmpty(iStatisticName)) iStatisticName = "";
            if (string.IsNullOrEmpty(iStatisticGroup)) iStatisticGroup = "";
            if (string.IsNullOrEmpty(iStatisticCreator)) iStatisticCreator = "";
            if (string.IsNullOrEmpty(iStatisticCreateDate)) 
                iStatisticCreateDate = "";
            else
            {
                DateTime tempDate = DateTime.Now;
                // A date typed as dd.MM.yyyy is sent in universal sortable form, so '24.12.2020'
                // becomes '2020-12-24 00:00:00Z'. Text that does not parse is passed on unchanged.
                if (DateTime.TryParseExact(iStatisticCreateDate, "dd.MM.yyyy", 
                    null, DateTimeStyles.None, out tempDate))
                {
                    iStatisticCreateDate = tempDate.ToString("u");
                }
            }

            SqlParameter[] pars = new SqlParameter[6];
            {
                pars[0] = new SqlParameter("@iStatisticName", iStatisticName);
                pars[1] = new SqlParameter("@iStatisticGroup", iStatisticGroup);
                pars[2] = new SqlParameter("@iStatisticCreator", iStatisticCreator);
                pars[3] = new SqlParameter("@iStatisticCreateDate", iStatisticCreateDate);
                // The user id and language id are fixed values here, not taken from the current
                // request.
                pars[4] = new SqlParameter("@iContactIdUser", 1);
                pars[5] = new SqlParameter("@iLanguageId", "0");
            }

            string spName = "udsp_STAT_StatisticDefinition_SearchList";
            DataSet ds = DBExt.SpGetDataset(spName, pars);

            if (ds.Tables.Count > 0)
            {
                if (PageSize != 0)
                {
                    // This filtering is done for paging purpose
                    string rowFilter = String.Format("RowNum > {0} AND RowNum <= {1}", 
                        StartRow, StartRow + PageSize);
                    ds.Tables[0].DefaultView.RowFilter = rowFilter;
                }

                return ds.Tables[0].DefaultView;
            }
            // Null when the procedure returned no table.
            return null;
        }

        public int GetRowsCount(
            string iStatisticName, string iStatisticGroup, 
            string iStatisticCreator, string iStatisticCreateDate)
        {
            if (string.IsNullOrEmpty(iStatisticName)) iStatisticName = "";
            if (string.IsNullOrEmpty(iStatisticGroup)) iStatisticGroup = "";
            if (string.IsNullOrEmpty(iStatisticCreator)) iStatisticCreator = "";
            if (string.IsNullOrEmpty(iStatisticCreateDate)) iStatisticCreateDate = "";

            // Passing PageSize 0 skips the row filter, so Count covers every match.
            DataView dv = this.GetResults(iStatisticName, iStatisticGroup, 
                iStatisticCreator, iStatisticCreateDate, "", 0, 0);

            if (dv != null)
            {
                return dv.Count;
            }
            return 0;
        }
    }
}
