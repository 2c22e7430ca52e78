/*
 * Runs report queries against the object tables and returns them as DataSets: newsletter
 * deliveries with a delivery time and recipient count, campaigns, and surveys with fill and
 * registration counts. Each list method binds the rubric id as a parameter. It appends the
 * caller's ORDER BY text only when IsSafeOrderBy accepts it, otherwise a fixed default or none.
 * GetSession creates a random alphanumeric token, stores it in RS_REPORT_SESSION and returns it.
 * GetNewsletterPublicURL resolves a newsletter's public address, with a global fallback.
 */
using System;
using System.Data;
using Microsoft.ApplicationBlocks.Data;
using System.Text;
using System.Text.RegularExpressions;
using System.Security.Cryptography;
using System.Globalization;

using System.Data.SqlClient;

using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.Reports.UI
{
    public class UtilityReport
    {
        public UtilityReport()
        {

        }

        /// <summary>
        /// Lists the children of the class 24 object found under the rubric, each with its property
        /// field 0 value as title, the creation time of one matching delivery and the count of
        /// delivery contacts. Only deliveries with test 1 and status above 0 are counted. The
        /// scalar subquery must find at most one such object; more than one makes SQL Server raise
        /// an error.
        /// </summary>
        public DataSet GetDeliveryListSend(string rubricID, string orderBy)
        {
            DataSet retds;

            string strSQL = "";
			strSQL += "SELECT OBJ.obj_id , OBJ_PROP_VALUE.value AS newsletter_title,";
			strSQL += " (SELECT TOP 1 created AS delivery_date FROM NL_DELIVERY WHERE (fk_obj_id = OBJ.obj_id) AND (test = 1) AND (status > 0)) as delivery_date,";
			strSQL += " (SELECT COUNT(NL_DELIVERY_CONTACT.fk_contact_id) AS delivery_sent FROM NL_DELIVERY INNER JOIN NL_DELIVERY_CONTACT ON NL_DELIVERY.delivery_id = NL_DELIVERY_CONTACT.fk_delivery_id WHERE (NL_DELIVERY.fk_obj_id = OBJ.obj_id) AND (NL_DELIVERY.test = 1) AND (NL_DELIVERY.status > 0)) as delivery_sent";
            strSQL += " FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id INNER JOIN OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id";
			strSQL += " WHERE  (OBJ_PROP_VALUE.obj_prop_field_id = 0) AND OBJ_RELATIONS.parent_obj_id = (SELECT OBJ.obj_id FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id INNER JOIN OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id WHERE OBJ.obj_class_id = 24 AND OBJ_RELATIONS.parent_obj_id = @rubricID  AND (OBJ_PROP_VALUE.obj_prop_field_id = 0))";
			strSQL += " GROUP BY OBJ.obj_id, OBJ_PROP_VALUE.[value]";

            // Only text matching the column-list pattern reaches the SQL; anything else falls back
            // to the newest delivery first.
            if (IsSafeOrderBy(orderBy))
            {
                strSQL += " ORDER BY " + orderBy;
            }
			else
			{
				strSQL += " ORDER BY delivery_date desc";
			}

            try
            {
                // Text that does not parse as an integer is replaced by "2" before binding.
                System.Convert.ToInt32(rubricID);
            }
            catch (Exception ex)
            {
                rubricID = "2";
            }

            SqlParameter[] sqlPrm = new SqlParameter[1];
            sqlPrm[0] = new SqlParameter("@RubricID", System.Data.SqlDbType.Int);
            sqlPrm[0].Value = rubricID;


            retds = SqlHelper.ExecuteDataset(DB.Connection, System.Data.CommandType.Text, strSQL, sqlPrm);

            return retds;
        }

        /// <summary>
        /// Same columns as GetDeliveryListSend, but for class 23 objects directly under the rubric.
        /// </summary>
        public DataSet GetDeliveryList(string rubricID, string orderBy)
        {
            DataSet retds;

            string strSQL = "";
			
			strSQL += "SELECT OBJ.obj_id, OBJ_PROP_VALUE.[value] AS newsletter_title,";
			strSQL += " (SELECT TOP 1 created AS delivery_date FROM NL_DELIVERY WHERE (fk_obj_id = OBJ.obj_id) AND (test = 1) AND (status > 0)) as delivery_date,";
			strSQL += " (SELECT COUNT(NL_DELIVERY_CONTACT.fk_contact_id) AS delivery_sent FROM NL_DELIVERY INNER JOIN NL_DELIVERY_CONTACT ON NL_DELIVERY.delivery_id = NL_DELIVERY_CONTACT.fk_delivery_id WHERE (NL_DELIVERY.fk_obj_id = OBJ.obj_id) AND (NL_DELIVERY.test = 1) AND (NL_DELIVERY.status > 0)) as delivery_sent";
			strSQL += " FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id INNER JOIN OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id";
			strSQL += " WHERE (OBJ_RELATIONS.parent_obj_id = @RubricID) AND (OBJ.obj_class_id = 23) AND (OBJ_PROP_VALUE.obj_prop_field_id = 0)";
			strSQL += " GROUP BY OBJ.obj_id, OBJ_PROP_VALUE.[value]";

            if (IsSafeOrderBy(orderBy))
            {
				strSQL += " ORDER BY " + orderBy;
            }
            else
            {
                //default
				strSQL += " ORDER BY delivery_date desc";
            }


            // The id string is bound to an Int parameter without a check here, so a non-numeric
            // value fails when the command runs.
            SqlParameter[] sqlPrm = new SqlParameter[1];
            sqlPrm[0] = new SqlParameter("@RubricID", System.Data.SqlDbType.Int);
            sqlPrm[0].Value = rubricID;            


            retds = SqlHelper.ExecuteDataset(DB.Connection, System.Data.CommandType.Text, strSQL, sqlPrm);
            return retds;
        }

        public DataSet GetCampaignList(string rubricID, string orderBy)
        {
            DataSet retds;

            string strSQL = "";
            strSQL += "SELECT OBJ.obj_id, OBJ_PROP_VALUE.[value] AS Caption ";
            strSQL += "FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id INNER JOIN ";
            strSQL += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id ";
            strSQL += "WHERE(OBJ_RELATIONS.parent_obj_id = @RubricID) AND (OBJ.obj_class_id = 25) AND (OBJ_PROP_VALUE.obj_prop_field_id = 0) ";
            strSQL += "GROUP BY OBJ.obj_id, OBJ_PROP_VALUE.[value] ";

            // No default ordering: when the text is rejected, the rows come back in whatever order
            // the server returns them.
            if (IsSafeOrderBy(orderBy))
            {
                strSQL += " ORDER BY " + orderBy;
            }

            // TryParse leaves 0 on failure, so an unparsable id queries parent 0.
            int intRubricID = 0;
            Int32.TryParse(rubricID, out intRubricID);
            
            SqlParameter[] sqlPrm = new SqlParameter[1];
            sqlPrm[0] = new SqlParameter("@RubricID", intRubricID);


            retds = SqlHelper.ExecuteDataset(DB.Connection, System.Data.CommandType.Text, strSQL, sqlPrm);
            return retds;
        }

        public DataSet GetSurveyList(string rubricID, string archivID, string orderBy)
        {
            DataSet retds;

            string strSQL = "";
            strSQL += "SELECT DISTINCT";
			// Surveys are class 43 objects under either the rubric or the archive, and DISTINCT
			// drops a survey listed under both. survey_fill counts distinct tickets with scores;
			// survey_reg counts distinct contacts holding a ticket.
			strSQL += " obj_Id AS survey_id, dbo.getPropertyByName(obj_Id, 'Caption', 0) AS survey_caption,";
			strSQL += " (SELECT COUNT(DISTINCT ticket) AS survey_fill FROM CP_SCORE WHERE (survey_id = obj_Id)) AS survey_fill,";
			strSQL += " (SELECT COUNT(DISTINCT fk_contact_id) AS survey_reg FROM CP_CONTACT_TICKET WHERE (fk_survey_id = obj_Id)) AS survey_reg";
            strSQL += " FROM OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id";
            strSQL += " WHERE (OBJ_RELATIONS.parent_obj_id = @RubricID OR OBJ_RELATIONS.parent_obj_id = @ArchivID) AND (OBJ.obj_class_id = 43)";

            if (IsSafeOrderBy(orderBy))
            {
                strSQL += " ORDER BY " + orderBy;
            }
            else
            {
                //default
                strSQL += " ORDER BY survey_id DESC";
            }

            // Each id falls back to 0 on its own when it does not parse.
            int intArchivID = 0;
            int intRubricID = 0;

            Int32.TryParse(rubricID, out intRubricID);
            Int32.TryParse(archivID, out intArchivID);

            SqlParameter[] sqlPrm = new SqlParameter[2];
            sqlPrm[0] = new SqlParameter("@RubricID", intRubricID);
            sqlPrm[1] = new SqlParameter("@ArchivID", intArchivID);


            retds = SqlHelper.ExecuteDataset(DB.Connection, System.Data.CommandType.Text, strSQL, sqlPrm);
            return retds;
        }

        public string GetSession()
        {
            string configChars = "abcdefghijklnmopqrstuvwxyzABCDEFGHIJKLNMPOQRSTUVWXYZ0123456789";
            string session = "";

            using (RandomNumberGenerator rnd = RandomNumberGenerator.Create())
            {
                // Length is 15 plus 0 to 2, so tokens are 15 to 17 characters, each picked from
                // the 62 characters in configChars.
                int len = 15;
                len += NextRandom(rnd, 3); // random for "unrecognizable generator"
                for (int i = 0; i < len; i++)
                {
                    session += configChars.Substring(NextRandom(rnd, configChars.Length), 1);
                }
            }

            // The token uses only alphanumeric characters, so it cannot break the quoted literal.
            // The time is written in ISO 8601 form, which does not depend on culture or login language.
            string strSQL = "INSERT INTO RS_REPORT_SESSION (rs_session,rs_time,status) VALUES ('" + session + "','" + DateTime.Now.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss", CultureInfo.InvariantCulture) + "', 1)";
            // The token is stored with status 1 before it is returned to the caller.
            DB.Execute(strSQL);

            return session;
        }

        public string GetNewsletterPublicURL(string newsletterId)
        {
            string baseURL = "";

            try
            {
                int intNewsletterId = 0;

                // Only a numeric id whose object has the Mail class supplies its own PublicURL
                // property. In every other case, or when that property is empty, the global public
                // URL is used.
                if (Int32.TryParse(newsletterId, out intNewsletterId))
                {
                    Renmenex.ContentUpdate.Obj objNewsLetter = new Renmenex.ContentUpdate.Obj(intNewsletterId);

                    if (objNewsLetter.ClassId == (int)CUClass.Mail)
                        baseURL = objNewsLetter.Properties["PublicURL"].Value;
                }

                if (string.IsNullOrEmpty(baseURL))
                    baseURL = Renmenex.ContentUpdate.Utility.GetPublicUrl();
            }
            catch (Exception ex)
            {
            }

            // Any exception above is swallowed, so the result is whatever was set before it:
            // empty, or the object's property value.
            return baseURL;
        }

        public static bool IsActivePublicShortContactUrlStatistic()
        {
            return UtilCommon.IsSettingTrue("PublicShortContactURLStatistic");
        }

        private static bool IsSafeOrderBy(string orderBy)
        {
            // Accepts a comma-separated list of column references, case-insensitive. Each is a
            // word or a bracketed run of words and spaces, optionally dotted, and optionally
            // followed by asc or desc. "obj_id desc, [newsletter_title]" passes; null, empty text,
            // or anything with parentheses, quotes or semicolons fails.
            return orderBy != null && Regex.IsMatch(orderBy, @"^\s*(?:\[[\w\s]+\]|\w+)(?:\.(?:\[[\w\s]+\]|\w+))*(?:\s+(?:asc|desc))?(?:\s*,\s*(?:\[[\w\s]+\]|\w+)(?:\.(?:\[[\w\s]+\]|\w+))*(?:\s+(?:asc|desc))?)*\s*$", RegexOptions.IgnoreCase);
        }

        private static int NextRandom(RandomNumberGenerator rng, int maxValue)
        {
            byte[] buffer = new byte[4];
            rng.GetBytes(buffer);
            // Reads 4 random bytes as an unsigned integer and takes the remainder, giving 0 to
            // maxValue - 1; with maxValue 3 the result is 0, 1 or 2. maxValue must be positive,
            // since 0 makes the modulo throw.
            return (int)(BitConverter.ToUInt32(buffer, 0) % (uint)maxValue);
        }
    }
}
