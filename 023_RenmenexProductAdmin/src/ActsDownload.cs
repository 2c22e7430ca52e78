/*
 * Inserts one row into the Obj table with fixed name and caption values and the given user as
 * last_user, then returns the new row's identity from the batch's trailing select. Any exception
 * during the insert leaves the returned value at 0.
 */
using System;
using System.Web;
namespace Renmenex.ProductAdmin
{
    public class ActsDownload
    {
        /// <summary>
        /// Create new record in Obj
        /// </summary>
        /// <param name="userID"></param>
        /// <returns></returns>
        public int CreateObjectLinkWithoutRelation(int userID)
        {
            int result = 0;

            try
            {
                System.Data.SqlClient.SqlConnection conn = Product.DBManager.GetConnection();

                // Negative user IDs are stored as 0, so last_user is never negative.
                if (userID < 0) userID = 0;
                
                string strSQL = string.Format(
                    @"insert into Obj(objname,caption,obj_class_id,last_user)
                    values('product_management_download_link','product_management_download_link',12,{0})
                    select @@IDENTITY", userID);

                using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand(strSQL, conn))
                {
                    result = Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
            catch (Exception)
            {
            }

            return result;
        }
    }
}
