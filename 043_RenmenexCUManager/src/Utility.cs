/*
 * Static helpers for an ASP.NET support and configuration tool that read and write SQL Server
 * tables through SQLHelper and DB, always passing values as SqlParameter objects. Most methods
 * follow one pattern: ask SQLHelper for an INSERT, UPDATE, DELETE or SELECT string, fill a
 * parameter array whose names must match the placeholders in that string, then run it on one of
 * three connections: the RenmenexCom string, the CUStats string, or the connection string of an
 * ObjectClass. Support attachments take a round trip: GetValidFilename builds a name from support
 * id, base name and index, and SaveSupportFile later splits such a name at underscores to fill
 * SUPPORT_FILES. Position-ordered rows (class properties and class relations) are appended at the
 * end and moved up by swapping positions with the nearest lower row.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Data;
using Renmenex.CUManager;
using System.IO;

namespace Renmenex.CUManager
{
    /// <summary>
    /// Utility functions
    /// </summary>
    public class Utility
    {
        /// <summary>
        /// Selects insert versus update; SaveSupport compares the caller's string with the member
        /// names produced by ToString(), so callers must pass "CreateNew" or "UpdateOnly" exactly.
        /// </summary>
        public enum EntryMode
        {
            CreateNew = 1,
            UpdateOnly = 2,
        }
        /// <summary>
        /// Same members and values as EntryMode, but SaveMail takes it as a typed enum rather than
        /// a string.
        /// </summary>
        public enum UpdateMode
        {
            CreateNew = 1,
            UpdateOnly = 2,
        }
        /// <summary>
        /// Builds a parameter with name, type and value and no explicit size, for fixed-size types
        /// such as Int, Bit or DateTime.
        /// </summary>
        public static SqlParameter CreateParam(string name, SqlDbType type, object value)
        {
            SqlParameter param = new SqlParameter(name, type);
            param.Value = value;
            return param;
        }
        /// <summary>
        /// Overload that also sets the size, used for NVarChar columns, for example 64 for the
        /// responsibility name and 255 for file names and report text.
        /// </summary>
        public static SqlParameter CreateParam(string name, SqlDbType type, int size, object value)
        {
            SqlParameter param = new SqlParameter(name, type, size );
            param.Value = value;
            return param;
        }
        public static string GetIntranetUser(Page page)
        {
            try
            {
                return page.User.Identity.Name.Split("\\".ToCharArray())[1];
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Looks up the responsibility_typ_id whose name equals the given user name. Returns 0 when
        /// no row matches; TOP(1) limits the result to one row, so the loop assigns at most once.
        /// </summary>
        public static int GetIntranetUserID(string Username)
        {
            int UserId = 0;
            // The user name is bound as @name with NVarChar(64) and is never written into the SQL
            // text.
            string sqlLocal = SQLHelper.SQL_Select("TOP(1)responsibility_typ_id", "dbo.RESPONSIBILITY_TYP", "name=@name");
            List<SqlParameter> paramsListLocal = new List<SqlParameter>();
            paramsListLocal.Add(Utility.CreateParam("@name", SqlDbType.NVarChar, 64, Username));
            // The reader is opened in a using block, so its connection is released even if reading
            // throws.
            using (SqlDataReader readerLocal = SQLHelper.ExecuteReader(DB.RenmenexComConStr, sqlLocal, paramsListLocal.ToArray()))
            {
                while (readerLocal.Read())
                {
                    UserId = DB.ToInt32(readerLocal[0]);
                }
                readerLocal.Close();
            }

            return UserId;
        }

        /// <summary>
        /// This function validates that all parameters used as SQL query parameters are valid (otherwise it sets them to DBNull.Value)
        /// </summary>
        /// <param name="SupposedValue">Object to validate for DBNull.Value, is just an object, because for example a string if you compare it to an Int it will cause and InvalidCastException, therefore we 
        /// just convert all types to the same
        /// </param>
        /// <param name="ValueType">Specifies the type, so -1 or "" are also valid as parameters, Adabas derivatives save null as -1 to integer types and null values are not allowed to strings</param>
        /// <returns>Validated value, or DBNull.Value for empty strings, non-positive numbers and invalid dates</returns>
        public static object ValidateParam(object SupposedValue, SqlDbType ValueType)
        {
            // Stays null for any SqlDbType not handled below (for example Bit), so such calls
            // return null rather than DBNull.Value.
            object ReturnValue = null;
            if (ValueType == System.Data.SqlDbType.Int)
            {
                // Zero and negative ids count as "no value" and become DBNull.Value. For example 0
                // or -1 gives DBNull.Value, and 7 gives 7.
                if( DB.ToInt32( SupposedValue ) <= 0 )
                    ReturnValue = DBNull.Value;
                else
                    ReturnValue = DB.ToInt32( SupposedValue );
            }
            else if (ValueType == System.Data.SqlDbType.Float)
            {
                // The Float branch goes through DB.ToInt32 exactly as the Int branch does, so a
                // positive input comes back as an int, not a double.
                if (DB.ToInt32(SupposedValue) <= 0)
                    ReturnValue = DBNull.Value;
                else
                    ReturnValue = DB.ToInt32(SupposedValue);
            }
            else if (ValueType == System.Data.SqlDbType.DateTime)
            {
                // Values that DB.IsDate rejects become DBNull.Value; all others are converted with
                // DB.ToDateTime.
                if (!DB.IsDate(SupposedValue))
                    ReturnValue = DBNull.Value;
                else
                    ReturnValue = DB.ToDateTime( SupposedValue);
            }
            else if (ValueType == System.Data.SqlDbType.NVarChar || ValueType == System.Data.SqlDbType.Text)
                if (DB.ToString(SupposedValue).Trim().Length == 0)
                    ReturnValue = DBNull.Value;
                else
                    ReturnValue = DB.ToString(SupposedValue);
            // Strings that are empty or whitespace only become DBNull.Value. All other strings are
            // returned untrimmed.
            return ReturnValue;
        }
        /// <summary>
        /// Binds a drop-down directly to a reader. The query's first column supplies the item
        /// values and its second column the display text, so the SELECT must return at least two
        /// columns in that order.
        /// </summary>
        public static void FillDropDown(ref DropDownList DropDown, string ConStr, string sql)
        {
            using (SqlDataReader reader = SQLHelper.ExecuteReader(ConStr, sql))
            {
                DropDown.DataSource = reader;
                DropDown.DataValueField = reader.GetName(0);
                DropDown.DataTextField = reader.GetName(1);
                // DataBind has to run before the reader closes, because binding reads the rows
                // from the open reader.
                DropDown.DataBind();
                reader.Close();
            }
        }
        /// <summary>
        /// Builds the storage name for an uploaded file by finding the highest index already used
        /// for this support id and file name, then adding one.
        /// </summary>
        public static string GetValidFilename(int SupportID, string Filename)
        {
            Support_Files files = new Support_Files();
            string FilenameWithoutExtension = Path.GetFileNameWithoutExtension(Filename);
            string Extension = Path.GetExtension( Filename);

            // Determine an unused filename for those files which are saved on the file server
            files.LoadLast(SupportID, FilenameWithoutExtension + Extension);
            int FileIndex;
            if (files.Count == 1)
                FileIndex = files[0].FileIndex + 1;
            else
                FileIndex = 0;

            // Build the filename from support id, original filename and file index
            return SupportID + "{0}" + FilenameWithoutExtension + "{0}" + FileIndex + Extension;
        }
        /// <summary>
        /// Parses a stored file name of the form supportid_name_index.ext and inserts a
        /// SUPPORT_FILES row with those parts plus the full path. For "C:\\files\\12_report_3.pdf"
        /// it inserts 12, "report.pdf", 3 and the whole path.
        /// </summary>
        public static void SaveSupportFile(string Filename)
        {
            // Insert valid filename into database
            string Extension = Path.GetExtension(Filename);
            // The name is taken without directory or extension, so only the base name is split;
            // the extension is added back to the filename column.
            string FileNameWithoutExtension = Path.GetFileNameWithoutExtension(Filename);

            // The support id ends at the first underscore and the index starts after the last one,
            // so underscores inside the original name survive: "12_my_report_3" yields
            // "my_report". With no underscore, IndexOf returns -1 and Substring(0, -1) throws.
            int Separator1 = FileNameWithoutExtension.IndexOf("_");
            int Separator2 = FileNameWithoutExtension.LastIndexOf("_");

            string[] InsertFields = { "fk_support_id", "filename", "file_index", "fullname" };
            string[] InsertParams = { "@fk_support_id", "@filename", "@file_index", "@fullname" };
            string SQL = SQLHelper.SQL_Insert("dbo.SUPPORT_FILES", InsertFields, InsertParams);
            List<SqlParameter> paramList = new List<SqlParameter>();
            paramList.Add(Utility.CreateParam("@fk_support_id", SqlDbType.Int, DB.ToInt32(FileNameWithoutExtension.Substring(0, Separator1))));
            paramList.Add(Utility.CreateParam("@filename", SqlDbType.NVarChar, 255, FileNameWithoutExtension.Substring(Separator1 + 1, Separator2 - Separator1 - 1) + Extension));
            paramList.Add(Utility.CreateParam("@file_index", SqlDbType.Int, DB.ToInt32(FileNameWithoutExtension.Substring(Separator2 + 1))));
            // fullname holds the file name without its directory (Path.GetFileName) and is stored
            // as Text with no size.
            paramList.Add(Utility.CreateParam("@fullname", SqlDbType.Text, Path.GetFileName(Filename)));
            SQLHelper.ExecuteNonQuery(DB.RenmenexComConStr, SQL, paramList.ToArray());
        }
        /// <summary>
        /// Removes the attachments first, both files and rows, and then marks the SUPPORT row as
        /// deleted by setting its bit. The support row itself stays in the table.
        /// </summary>
        public static void DeleteSupport(int SupportID)
        {
            DeleteSupportFiles(SupportID);

            string SQL = SQLHelper.SQL_Update("dbo.SUPPORT", "deleted = @deleted", "support_id = @support_id");

            List<SqlParameter> paramList = new List<SqlParameter>();
            paramList.Add(Utility.CreateParam("@deleted", SqlDbType.Bit, true));
            paramList.Add(Utility.CreateParam("@support_id", SqlDbType.Int, SupportID));
            SQLHelper.ExecuteNonQuery(DB.RenmenexComConStr, SQL, paramList.ToArray());
        }
        /// <summary>
        /// Removes every attachment of one support entry: first the files on disk, listed by the
        /// fullname column, then all matching SUPPORT_FILES rows.
        /// </summary>
        public static void DeleteSupportFiles(int SupportID)
        {
            // Delete files from filesystem
            string SQL = SQLHelper.SQL_Select("*", "dbo.SUPPORT_FILES", "fk_support_id=@fk_support_id");
            List<SqlParameter> paramList = new List<SqlParameter>();
            paramList.Add(Utility.CreateParam("@fk_support_id", SqlDbType.Int, SupportID));
            using (SqlDataReader reader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQL, paramList.ToArray()))
            {
                while (reader.Read())
                {
                    // Each file deletion has its own try, so a missing or locked file is skipped
                    // and the loop goes on with the remaining rows.
                    try
                    {
                        string FullName = DB.ToString(reader["fullname"]);
                        File.Delete(FullName);
                    }
                    catch { };
                }
                reader.Close();
            }

            // Delete record from database
            SQL = SQLHelper.SQL_Delete("dbo.SUPPORT_FILES", "fk_support_id=@fk_support_id");
            paramList = new List<SqlParameter>();
            paramList.Add(Utility.CreateParam("@fk_support_id", SqlDbType.Int, SupportID));
            SQLHelper.ExecuteNonQuery(DB.RenmenexComConStr, SQL, paramList.ToArray());
        }
        /// <summary>
        /// Deletes one attachment row by file_id and then its file. The row is removed first, so if
        /// File.Delete throws, the row is already gone while the file remains.
        /// </summary>
        public static void DeleteSupportFile(Support_File SupportFile)
        {
            string SQL = SQLHelper.SQL_Delete("dbo.SUPPORT_FILES", "file_id=@file_id");
            SqlParameter[] paramList = new SqlParameter[1];
            paramList[0] = new SqlParameter("@file_id", SqlDbType.Int);
            paramList[0].Value = SupportFile.FileID;
            SQLHelper.ExecuteNonQuery(DB.RenmenexComConStr, SQL, paramList);
            File.Delete(SupportFile.FullName);
        }
        /// <summary>
        /// Inserts or updates one SUPPORT row from a Support object. The SQL statement and the size
        /// of the parameter array depend on CurrentEntryMode.
        /// </summary>
        public static void SaveSupport(Support support, string CurrentEntryMode)
        {
            // Save Support
            string[] UpdateFields = { "fk_area_id", "fk_status_id", "title", "text", "fk_company_id", "fk_main_project_id", "fk_subproject_id", "solution", "ended" };
            string[] UpdateParams = { "@fk_area_id", "@fk_status_id", "@title", "@text", "@fk_company_id", "@fk_main_project_id", "@fk_subproject_id", "@solution", "@ended" };
            string SQL = "";
            SqlParameter[] paramList = null;
            // Insert needs 9 parameters. Update needs a tenth, @support_id, for its WHERE clause.
            if (CurrentEntryMode == Utility.EntryMode.CreateNew.ToString())
            {
                SQL = SQLHelper.SQL_Insert("dbo.SUPPORT", UpdateFields, UpdateParams);
                paramList = new SqlParameter[9];
            }
                
            else if (CurrentEntryMode == Utility.EntryMode.UpdateOnly.ToString())
            {
                SQL = SQLHelper.SQL_Update("dbo.SUPPORT", UpdateFields, UpdateParams, "support_id = @support_id");
                // Any other mode string leaves SQL empty and paramList null, so the first
                // parameter assignment below throws a NullReferenceException.
                paramList = new SqlParameter[10];
            }
                

            // Each value passes through ValidateParam using the parameter's own SqlDbType: ids of
            // 0 or less and blank text are stored as NULL.
            paramList[0] = new SqlParameter("@fk_area_id", SqlDbType.Int);
            paramList[0].Value = ValidateParam(support.AreaID, paramList[0].SqlDbType);
            paramList[1] = new SqlParameter("@fk_status_id", SqlDbType.Int);
            paramList[1].Value = ValidateParam(support.StatusID, paramList[1].SqlDbType);
            paramList[2] = new SqlParameter("@title", SqlDbType.NVarChar, 250);
            paramList[2].Value = ValidateParam(support.Title, paramList[2].SqlDbType);
            paramList[3] = new SqlParameter("@text", SqlDbType.Text);
            paramList[3].Value = ValidateParam(support.Text, paramList[3].SqlDbType);
            paramList[4] = new SqlParameter("@fk_company_id", SqlDbType.Int);
            paramList[4].Value = ValidateParam(support.CompanyID, paramList[4].SqlDbType);
            paramList[5] = new SqlParameter("@fk_main_project_id", SqlDbType.Int);
            paramList[5].Value = ValidateParam(support.MainProjectID, paramList[5].SqlDbType);
            paramList[6] = new SqlParameter("@fk_subproject_id", SqlDbType.Int);
            paramList[6].Value = ValidateParam(support.SubProjectID, paramList[6].SqlDbType);
            paramList[7] = new SqlParameter("@solution", SqlDbType.Text);
            paramList[7].Value = ValidateParam(support.Solution, paramList[7].SqlDbType);
            paramList[8] = new SqlParameter("@ended", SqlDbType.DateTime);
            // A status of 1 clears ended; any other status stamps the current server time. On
            // update this happens on every save, so ended moves forward each time a closed entry
            // is saved again.
            if (support.StatusID == 1)
                paramList[8].Value = DBNull.Value;
            else
                paramList[8].Value = DateTime.Now;

            // This slot only exists in the 10-element array, so it is filled only in update mode.
            if (CurrentEntryMode == Utility.EntryMode.UpdateOnly.ToString())
            {
                paramList[9] = new SqlParameter("@support_id", SqlDbType.Int);
                paramList[9].Value = ValidateParam(support.SupportID, paramList[9].SqlDbType);
            }

            SQLHelper.ExecuteNonQuery(DB.RenmenexComConStr, SQL, paramList);
        }
        /// <summary>
        /// Inserts a time report for a support entry. The minutes are taken from the clock times of
        /// the start and end strings.
        /// </summary>
        public static void AddReport(Support_Report report)
        {
            // Save Report
            DateTime dtStartDate = DateTime.Parse(report.StartDate);
            DateTime dtEndDate = DateTime.Parse(report.EndDate);
            // Only hour, minute and second are used and the date part is dropped. 09:15:00 to
            // 10:45:00 gives 90 minutes. An end time-of-day before the start, for example 23:00 to
            // 01:00, gives -1320.
            TimeSpan spanStartDate = new TimeSpan(dtStartDate.Hour, dtStartDate.Minute, dtStartDate.Second);
            TimeSpan spanEndDate = new TimeSpan(dtEndDate.Hour, dtEndDate.Minute, dtEndDate.Second);
            // The cast truncates fractions, so 09:15:30 to 10:45:00 (89.5 minutes) is stored as
            // 89.
            int ReportedMinutes = (int) (spanEndDate.TotalMinutes - spanStartDate.TotalMinutes);

            string[] InsertFields = { "fk_main_project_id", "fk_sub_project_id", "fk_service_type_id", "fk_support_id", "startdate", "enddate", "reporttext", "clearable", "fk_responsibility_typ_id", "reported_time" };
            string[] InsertParams = { "@fk_main_project_id", "@fk_sub_project_id", "@fk_service_type_id", "@fk_support_id", "@startdate", "@enddate", "@reporttext", "@clearable", "@fk_responsibility_typ_id", "@reported_time" };
            string SQL = SQLHelper.SQL_Insert("dbo.REPORT", InsertFields, InsertParams);
            List<SqlParameter> paramList = new List<SqlParameter>();
            paramList.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, report.MainProjectID));
            paramList.Add(Utility.CreateParam("@fk_sub_project_id", SqlDbType.Int, report.SubProjectID));
            paramList.Add(Utility.CreateParam("@fk_service_type_id", SqlDbType.Int, report.ServiceTypeID));
            paramList.Add(Utility.CreateParam("@fk_support_id", SqlDbType.Int, report.SupportID));
            paramList.Add(Utility.CreateParam("@startdate", SqlDbType.DateTime, dtStartDate));
            paramList.Add(Utility.CreateParam("@enddate", SqlDbType.DateTime, dtEndDate));
            paramList.Add(Utility.CreateParam("@reporttext", SqlDbType.NVarChar, 255, report.ReportText));
            // clearable is always written as 1.
            paramList.Add(Utility.CreateParam("@clearable", SqlDbType.SmallInt, 1));
            paramList.Add(Utility.CreateParam("@fk_responsibility_typ_id", SqlDbType.Int, report.ResponsibilityTypeID));
            paramList.Add(Utility.CreateParam("@reported_time", SqlDbType.Int, ReportedMinutes));
            SQLHelper.ExecuteNonQuery(DB.RenmenexComConStr, SQL, paramList.ToArray());
        }
        /// <summary>
        /// Stores the UI and content language ids of one CU_CONTACT row. The row is in the database
        /// named by DBName, which DB.GetConStr resolves to a connection string.
        /// </summary>
        public static void UpdateLogin(string DBName, int UILanguageID, int CULanguageID, int ContactID)
        {
            string[] UpdateFields = { "UILanguage_id", "ContentLanguage_id" };
            string[] UpdateParams = { "@uilanguage_id", "@contentlanguage_id" };
            string SQL = SQLHelper.SQL_Update("dbo.CU_CONTACT", UpdateFields, UpdateParams, "contact_id = @contact_id");
            SqlParameter[] paramList = new SqlParameter[3];
            paramList[0] = new SqlParameter("@uilanguage_id", SqlDbType.Int);
            paramList[0].Value = UILanguageID;
            paramList[1] = new SqlParameter("@contentlanguage_id", SqlDbType.Int);
            paramList[1].Value = CULanguageID;
            paramList[2] = new SqlParameter("@contact_id", SqlDbType.Int);
            paramList[2].Value = ContactID;
            SQLHelper.ExecuteNonQuery(DB.GetConStr(DBName), SQL, paramList);
        }
        /// <summary>
        /// Updates one DBList row on the CUStats connection and then reloads the customer's
        /// DBListEntry from it, so the entry held in memory shows what was saved.
        /// </summary>
        public static void UpdateInstallation(ref Installation_Customer Customer, string FieldsWithValues)
        {
            // Update Installation
            string SQL = SQLHelper.SQL_Update("dbo.DBList", FieldsWithValues, "DBID = @dbid");
            SqlParameter[] paramList = new SqlParameter[1];
            paramList[0] = new SqlParameter("@dbid", SqlDbType.Int);
            // The key comes from the DBID field of the loaded entry, so DBListEntry must already
            // be loaded before this call.
            paramList[0].Value = DB.ToInt32( Customer.DBListEntry["DBID"].FieldValue);
            SQLHelper.ExecuteNonQuery(DB.CUStatsConStr, SQL, paramList);

            // Update DBListEntry
            SQL = SQLHelper.SQL_Select("*", "dbo.DBList", "DBID = @dbid");
            // A new parameter array is created because the one from the UPDATE has just been used
            // in ExecuteNonQuery.
            paramList = new SqlParameter[1];
            paramList[0] = new SqlParameter("@dbid", SqlDbType.Int);
            paramList[0].Value = DB.ToInt32(Customer.DBListEntry["DBID"].FieldValue);
            Customer.DBListEntry.Load(DB.CUStatsConStr, SQL, paramList);
        }
        /// <summary>
        /// Sets the inheritance mode and language type of one property-to-class link, identified by
        /// the property's ClassPropertyID, on the class's own connection.
        /// </summary>
        public static void UpdateProperty(ObjectClass CurrentClass, Property CurrentProperty, int InheritanceMode, int LanguageType)
        {
            string[] UpdateFields = { "inheritance_mode", "lang_type" };
            string[] UpdateParams = { "@inheritance_mode", "@lang_type" };
            string SQL = SQLHelper.SQL_Update("dbo.OBJ_CLASS_PROP_FIELD", UpdateFields, UpdateParams, "obj_class_prop_field = @obj_class_prop_field");
            SqlParameter[] paramList = new SqlParameter[3];
            paramList[0] = new SqlParameter("@obj_class_prop_field", SqlDbType.Int);
            paramList[0].Value = CurrentProperty.ClassPropertyID;
            paramList[1] = new SqlParameter("@inheritance_mode", SqlDbType.Int);
            paramList[1].Value = InheritanceMode;
            paramList[2] = new SqlParameter("@lang_type", SqlDbType.Int);
            paramList[2].Value = LanguageType;
            SQLHelper.ExecuteNonQuery(CurrentClass.ConnectionString, SQL, paramList);
        }
        /// <summary>
        /// Links a property field to a class with inheritance_mode and lang_type set to 0. The new
        /// link is placed after the class's last known property.
        /// </summary>
        public static void InsertProperty(ObjectClass CurrentClass, int PropertyID)
        {
            string[] InsertFields = { "obj_class_id", "obj_prop_field_id", "inheritance_mode", "lang_type", "position" };
            string[] InsertParams = { "@obj_class_id", "@obj_prop_field_id", "@inheritance_mode", "@lang_type", "@position" };
            // Add new filed to class           
            string SQL = SQLHelper.SQL_Insert("dbo.OBJ_CLASS_PROP_FIELD", InsertFields, InsertParams);
            SqlParameter[] paramList = new SqlParameter[5];
            paramList[0] = new SqlParameter("@obj_class_id", SqlDbType.Int);
            paramList[0].Value = CurrentClass.ClassID;
            paramList[1] = new SqlParameter("@obj_prop_field_id", SqlDbType.Int);
            paramList[1].Value = PropertyID;
            paramList[2] = new SqlParameter("@inheritance_mode", SqlDbType.Int);
            paramList[2].Value = 0;
            paramList[3] = new SqlParameter("@lang_type", SqlDbType.Int);
            paramList[3].Value = 0;
            paramList[4] = new SqlParameter("@position", SqlDbType.Int);
            // The new position is the Position of the last item in CurrentClass.Properties plus
            // one (not the maximum over the list), so that list must be in position order and up
            // to date. With no properties the position is 0; with a last position of 4 it is 5.
            if (CurrentClass.Properties.Count > 0)
                paramList[4].Value = CurrentClass.Properties[CurrentClass.Properties.Count - 1].Position + 1;
            else
                paramList[4].Value = 0;
            SQLHelper.ExecuteNonQuery(CurrentClass.ConnectionString, SQL, paramList);
        }
        /// <summary>
        /// Moves a property one place up by swapping its position with the property that has the
        /// next smaller position in the same class. The search and the swap are two separate round
        /// trips.
        /// </summary>
        public static void MovePropertyUp(ObjectClass CurrentClass, Property CurrentProperty)
        {
            Property LowerProperty = new Property();
            // Ordering by position DESC with TOP(1) picks the closest lower position. With
            // positions 1, 3 and 5 and the current property at 5, the row at 3 is chosen.
            string SQL = SQLHelper.SQL_Select("TOP(1) position, obj_class_prop_field", "dbo.OBJ_CLASS_PROP_FIELD", "(position < @position) AND (obj_class_id = @obj_class_id)", "position DESC");
            SqlParameter[] paramList = new SqlParameter[2];
            paramList[0] = new SqlParameter("@position", SqlDbType.Int);
            paramList[0].Value = CurrentProperty.Position;
            paramList[1] = new SqlParameter("@obj_class_id", SqlDbType.Int);
            paramList[1].Value = CurrentClass.ClassID;
            SqlDataReader reader = SQLHelper.ExecuteReader(CurrentClass.ConnectionString, SQL, paramList);
            // When there is no lower row, LowerProperty keeps the values set by its constructor,
            // and the swap below still runs with them.
            if (reader.HasRows)
            {
                reader.Read();
                LowerProperty.ClassPropertyID = DB.ToInt32(reader["obj_class_prop_field"]);
                LowerProperty.Position = DB.ToInt32(reader["position"]);
            }
            reader.Close();
          
            // Move up
            SQL = SQLHelper.SQL_Update("dbo.OBJ_CLASS_PROP_FIELD", "Position = @new_lower_position", "obj_class_prop_field = @higher_obj_class_prop_field") + ";\n";
            SQL += SQLHelper.SQL_Update("dbo.OBJ_CLASS_PROP_FIELD", "Position = @new_higher_position", "obj_class_prop_field = @lower_obj_class_prop_field");
            paramList = new SqlParameter[4];
            paramList[0] = new SqlParameter("@new_lower_position", SqlDbType.Int);
            paramList[0].Value = CurrentProperty.Position;
            paramList[1] = new SqlParameter("@higher_obj_class_prop_field", SqlDbType.Int);
            paramList[1].Value = LowerProperty.ClassPropertyID;
            paramList[2] = new SqlParameter("@new_higher_position", SqlDbType.Int);
            paramList[2].Value = LowerProperty.Position;
            paramList[3] = new SqlParameter("@lower_obj_class_prop_field", SqlDbType.Int);
            paramList[3].Value = CurrentProperty.ClassPropertyID;
            SQLHelper.ExecuteNonQuery(CurrentClass.ConnectionString, SQL, paramList);
        }
        /// <summary>
        /// Removes the link between this class as parent and the given child class. Positions of
        /// the remaining relations are not renumbered.
        /// </summary>
        public static void DeleteClassRelation(ObjectClass CurrentClass, int ChildClassID)
        {
            string SQL = SQLHelper.SQL_Delete("dbo.CLASS_RELATION", "(parent_class_id=@parent_class_id) AND (child_class_id=@child_class_id)");
            SqlParameter[] paramList = new SqlParameter[2];
            paramList[0] = new SqlParameter("@parent_class_id", SqlDbType.Int);
            paramList[0].Value = CurrentClass.ClassID;
            paramList[1] = new SqlParameter("@child_class_id", SqlDbType.Int);
            paramList[1].Value = ChildClassID;
            SQLHelper.ExecuteNonQuery(CurrentClass.ConnectionString, SQL, paramList);
        }
        /// <summary>
        /// Adds a parent/child relation after the class's last known relation. As in
        /// InsertProperty, pos is the last element's Position plus one, or 0 for an empty list.
        /// </summary>
        public static void AddClassRelation(ObjectClass CurrentClass, int ChildClassID)
        {
            string[] InsertFields = { "parent_class_id", "child_class_id", "pos" };
            string[] InsertParams = { "@parent_class_id", "@child_class_id", "@pos" };
            string SQL = SQLHelper.SQL_Insert("dbo.CLASS_RELATION", InsertFields, InsertParams);
            SqlParameter[] paramList = new SqlParameter[3];
            paramList[0] = new SqlParameter("@parent_class_id", SqlDbType.Int);
            paramList[0].Value = CurrentClass.ClassID;
            paramList[1] = new SqlParameter("@child_class_id", SqlDbType.Int);
            paramList[1].Value = ChildClassID;
            paramList[2] = new SqlParameter("@pos", SqlDbType.Int);
            if (CurrentClass.ObjectClassRelations.Count > 0)
                paramList[2].Value = CurrentClass.ObjectClassRelations[CurrentClass.ObjectClassRelations.Count - 1].Position + 1;
            else
                paramList[2].Value = 0;
            SQLHelper.ExecuteNonQuery(CurrentClass.ConnectionString, SQL, paramList);
        }
        /// <summary>
        /// Moves a child relation one place up within its parent, swapping pos with the relation
        /// that has the next smaller pos. Rows are identified by child_class_id together with
        /// parent_class_id.
        /// </summary>
        public static void MoveClassRelationUp(ObjectClass CurrentClass, ObjectClass_Relation CurrentRelation)
        {
            ObjectClass_Relation LowerRelation = new ObjectClass_Relation();
            // Retrieve lower relation
            string SQL = SQLHelper.SQL_Select("TOP(1) pos, child_class_id", "dbo.CLASS_RELATION", "(pos < @pos) AND (parent_class_id = @parent_class_id)", "pos DESC");
            SqlParameter[] paramList = new SqlParameter[2];
            paramList[0] = new SqlParameter("@pos", SqlDbType.Int);
            paramList[0].Value = CurrentRelation.Position;
            paramList[1] = new SqlParameter("@parent_class_id", SqlDbType.Int);
            paramList[1].Value = CurrentClass.ClassID;
            SqlDataReader reader = SQLHelper.ExecuteReader(CurrentClass.ConnectionString, SQL, paramList);
            // With no lower relation, LowerRelation keeps its constructor values and both updates
            // still run.
            if (reader.HasRows)
            {
                reader.Read();
                LowerRelation.ChildClassID = DB.ToInt32(reader["child_class_id"]);
                LowerRelation.Position = DB.ToInt32(reader["pos"]);
            }
            reader.Close();
            // Move up
            SQL = SQLHelper.SQL_Update("dbo.CLASS_RELATION", "pos = @new_lower_position", "(child_class_id = @higher_child_class_id) AND (parent_class_id = @parent_class_id)") + ";\n";
            SQL += SQLHelper.SQL_Update("dbo.CLASS_RELATION", "pos = @new_higher_position", "(child_class_id = @lower_child_class_id) AND (parent_class_id = @parent_class_id)");
            paramList = new SqlParameter[5];
            paramList[0] = new SqlParameter("@new_lower_position", SqlDbType.Int);
            paramList[0].Value = CurrentRelation.Position;
            paramList[1] = new SqlParameter("@higher_child_class_id", SqlDbType.Int);
            paramList[1].Value = LowerRelation.ChildClassID;
            paramList[2] = new SqlParameter("@new_higher_position", SqlDbType.Int);
            paramList[2].Value = LowerRelation.Position;
            paramList[3] = new SqlParameter("@lower_child_class_id", SqlDbType.Int);
            paramList[3].Value = CurrentRelation.ChildClassID;
            paramList[4] = new SqlParameter("@parent_class_id", SqlDbType.Int);
            paramList[4].Value = CurrentClass.ClassID;
            SQLHelper.ExecuteNonQuery(CurrentClass.ConnectionString, SQL, paramList);
        }
        /// <summary>
        /// Deletes the mail-forwarding setting for one forward_id within one DBID on the CUStats
        /// connection.
        /// </summary>
        public static void DeleteReturnMail(int ForwardID, int DBID)
        {
            string SQL = SQLHelper.SQL_Delete("dbo.ForwardingReturnMails", "(forward_id = @forward_id) AND (DBID = @dbid)");
            SqlParameter[] paramList = new SqlParameter[2];
            paramList[0] = new SqlParameter("@forward_id", SqlDbType.Int);
            paramList[0].Value = ForwardID;
            paramList[1] = new SqlParameter("@dbid", SqlDbType.Int);
            paramList[1].Value = DBID;
            SQLHelper.ExecuteNonQuery(DB.CUStatsConStr, SQL, paramList);
        }
        /// <summary>
        /// Inserts or updates one ForwardingReturnMails row on the CUStats connection. One
        /// parameter array is shared by both statements; in update mode forward_id and DBID only
        /// serve the WHERE clause.
        /// </summary>
        public static void SaveMail(int ForwardID, int DBID, int ForwardingMailImmediately, int ForwardingAsAttachment, int ForwardMails, int MailLanguage, string ForwardFolders, string SenderDomain, string ForwardingMail, string MailService, UpdateMode mode)
        {
            string SQL = "";
            SqlParameter[] paramList = new SqlParameter[10];
            paramList[0] = new SqlParameter("@forward_id", SqlDbType.Int);
            paramList[0].Value = ForwardID;
            paramList[1] = new SqlParameter("@dbid", SqlDbType.Int);
            paramList[1].Value = DBID;
            // The Bit flags are bound from int arguments, so callers pass 0 or 1.
            paramList[2] = new SqlParameter("@forwardingmailimmediatly", SqlDbType.Bit);
            paramList[2].Value = ForwardingMailImmediately;
            paramList[3] = new SqlParameter("@forwardingasattachment", SqlDbType.Bit);
            paramList[3].Value = ForwardingAsAttachment;
            paramList[4] = new SqlParameter("@forwardMails", SqlDbType.Bit);
            paramList[4].Value = ForwardMails;
            // Empty or whitespace-only strings are stored as NULL through the SqlParameter(name,
            // value) constructor. Trim is called on these strings, so ForwardFolders,
            // SenderDomain, ForwardingMail and MailService must not be null.
            if (ForwardFolders.Trim().Length == 0)
            {
                paramList[5] = new SqlParameter("@forwardFolders", DBNull.Value);
            }
            else
            {
                paramList[5] = new SqlParameter("@forwardFolders", SqlDbType.VarChar, 500);
                paramList[5].Value = ForwardFolders;
            }
            if (SenderDomain.Trim().Length == 0)
            {
                paramList[6] = new SqlParameter("@senderDomain", DBNull.Value);
            }
            else
            {
                
                paramList[6] = new SqlParameter("@senderDomain", SqlDbType.VarChar, 500);
                paramList[6].Value = SenderDomain;
            }
            if (ForwardingMail.Trim().Length == 0)
            {
                paramList[7] = new SqlParameter("@forwardingMail", DBNull.Value);
            }
            else
            {
                
                paramList[7] = new SqlParameter("@forwardingMail", SqlDbType.VarChar, 500);
                paramList[7].Value = ForwardingMail;
            }
            if (MailService.Trim().Length == 0)
            {
                paramList[8] = new SqlParameter("@mailservice", DBNull.Value);
            }
            else
            {
                
                // MailService arrives as text and is converted with DB.ToInt32 for an Int column.
                paramList[8] = new SqlParameter("@mailservice", SqlDbType.Int);
                paramList[8].Value = DB.ToInt32( MailService );
            }
            // The mail language is always bound, as SmallInt, even when it is 0.
            paramList[9] = new SqlParameter("@forwardingMailLanguage", SqlDbType.SmallInt);
            
            paramList[9].Value = MailLanguage;
            
            if (mode == UpdateMode.CreateNew)
            {
                // The insert also writes the key columns forward_id and DBID. The placeholder
                // names here differ in letter case from some parameter names, for example
                // @forwardmails against @forwardMails.
                string[] InsertFields = { "forward_id", "DBID", "forwardingmailimmediatly", "forwardingAsAttachment", "forwardMails", "forwardFolders", "senderDomain", "forwardingMail", "mailservice", "forwardingMailLanguage" };
                string[] InsertParams = { "@forward_id", "@dbid", "@forwardingmailimmediatly", "@forwardingasattachment", "@forwardmails", "@forwardfolders", "@senderdomain", "@forwardingMail", "@mailservice", "@forwardingmaillanguage" };
                SQL = SQLHelper.SQL_Insert("dbo.ForwardingReturnMails", InsertFields, InsertParams);
            }
            else if (mode == UpdateMode.UpdateOnly)
            {
                
                // The update changes every non-key column and matches the row by forward_id and
                // DBID.
                string[] UpdateFields = { "forwardingmailimmediatly", "forwardingAsAttachment", "forwardMails", "forwardFolders", "senderDomain", "forwardingMail", "mailservice", "forwardingMailLanguage" };
                string[] UpdateValues = { "@forwardingmailimmediatly", "@forwardingasattachment", "@forwardmails", "@forwardfolders", "@senderdomain", "@forwardingMail", "@mailservice", "@forwardingmaillanguage" };
                SQL = SQLHelper.SQL_Update("dbo.ForwardingReturnMails", UpdateFields, UpdateValues, "(forward_id = @forward_id) AND (DBID = @dbid)");
            }
            SQLHelper.ExecuteNonQuery(DB.CUStatsConStr, SQL, paramList);
        }
    }
}
