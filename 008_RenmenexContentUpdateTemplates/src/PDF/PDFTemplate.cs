/*
 * Maps rows of the Template_PDF table to PDFTemplate objects and back. Static loaders run a SELECT
 * through SqlHelper with Utility.ConnString and build templates from each row, either fully
 * (GetPdfTemplateFromReader) or with only Id and Name (PopulateTemplateFromReader). The
 * constructor fills in the UPDATE and INSERT text, and CreateParameters adds the PDF-specific
 * values for their placeholders to whatever the base class supplies. Margins live in a nested
 * BorderWidths object, and the four border properties read and write through it.
 * SaveFilenameTemplate separately turns a filename pattern into a concrete name by text
 * substitution.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

using Microsoft.ApplicationBlocks.Data;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.ContentUpdate.Templates.PDF
{
    /// <summary>
    /// PDF Template
    /// </summary>
    public class PDFTemplate : ManageableTemplate
    {
        public XmlSetting XmlSetting { get; set; }

        /// <summary>
        /// Returns the non-hidden templates flagged for the orders overview. Only Id and Name are
        /// loaded, so every other property keeps its constructor default (borders 0, strings null,
        /// flags false); a query with no matches gives an empty list.
        /// </summary>
        public static List<PDFTemplate> LoadUsableTemplatesForOrderOverview()
        {
            List<PDFTemplate> list = new List<PDFTemplate>();

            string sql = "SELECT	[Id],[Name] " +
               "FROM [dbo].[Template_PDF] " +
                "WHERE UsableInOrdersOverview=1 " +
                "AND Hidden = 0 ";

            using (SqlDataReader reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql))
            {

                while (reader.Read())
                {
                    list.Add(PopulateTemplateFromReader(reader));
                }
            }

            return list;
        }

        /// <summary>
        /// Works like the orders-overview loader but filters on UsableInContactOrders=1, and again
        /// fills only Id and Name.
        /// </summary>
        public static List<PDFTemplate> LoadUsableTemplatesForContactOrders()
        {
            List<PDFTemplate> list = new List<PDFTemplate>();

            string sql = "SELECT	[Id],[Name] " +
               "FROM [dbo].[Template_PDF] " +
                "WHERE UsableInContactOrders=1 " +
                "AND Hidden = 0 ";

            using (SqlDataReader reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql))
            {

                while (reader.Read())
                {
                    list.Add(PopulateTemplateFromReader(reader));
                }
            }

            return list;
        }

        private static PDFTemplate PopulateTemplateFromReader(SqlDataReader reader)
        {
            return new PDFTemplate
            {
                Id = Convert.ToInt32(reader["Id"]),
                Name = reader["Name"].ToString()
            };
        }


        /// <summary>
        /// Constructor
        /// </summary>
        public PDFTemplate()
        {
            // The placeholders here must match the parameter names that CreateParameters produces,
            // and the row to change is chosen by @Id.
            this.SqlUpdate = "UPDATE Template_PDF SET [Name]=@Name, [Notes]=@Notes, [Hidden]=@Hidden,\r\n" +
                                        "\t\t\t\t\t\t\t\t\t\t\t\t\t\t\t[DocumentPath]=@DocumentPath, [SaveFolder]=@SaveFolder, [SaveFilename]=@SaveFilename, [TopBorder]=@TopBorder\r\n" +
			                            "\t\t   ,[BottomBorder]=@BottomBorder\r\n" +
			                            "\t\t   ,[LeftBorder]=@LeftBorder\r\n" +
			                            "\t\t   ,[RightBorder]=@RightBorder\r\n" +
                                        "           ,[UsableInOrdersOverview] = @UsableInOrdersOverview\r\n" +
                                        "           ,[UsableInContactOrders] = @UsableInContactOrders \r\n" +
								            "\t\t\t\t\t\t\t\t\t\tWHERE  Id = @Id";

            // The batch ends by selecting @@identity, so running it also returns the identity
            // value the insert generated in this session.
            this.SqlInsert = "\r\nINSERT INTO [dbo].[Template_PDF]\r\n           ([Name]\r\n           ,[Notes]\r\n           ,[Hidden]\r\n           ,[DocumentPath]\r\n           ,[SaveFolder]\r\n           ,[SaveFilename]\r\n" +
			                "\t\t   ,[TopBorder]\r\n" +
			                "\t\t   ,[BottomBorder]\r\n" +
			                "\t\t   ,[LeftBorder]\r\n" +
			                "\t\t   ,[RightBorder]\r\n" +
                            "           ,[UsableInOrdersOverview]\r\n" +
                            "           ,[UsableInContactOrders]\r\n" +
			                ")\r\n     VALUES\r\n" +
			                "\t\t   (@Name \r\n           ,@Notes \r\n           ,@Hidden \r\n           ,@DocumentPath \r\n           ,@SaveFolder \r\n           ,@SaveFilename\r\n" +
			                "\t\t   ,@TopBorder\r\n" +
			                "\t\t   ,@BottomBorder\r\n" +
			                "\t\t   ,@LeftBorder\r\n" +
			                "\t\t   ,@RightBorder\r\n" +
                            "           ,@UsableInOrdersOverview\r\n" +
                            "           ,@UsableInContactOrders\r\n" +
                            ")\r\n\r\n" +
			                "SELECT @@identity FROM [dbo].[Template_PDF] ";

            // Borders must be non-null before any border property or CreateParameters is used,
            // otherwise they throw NullReferenceException; a new template starts with every margin
            // at 0.
            this.Borders = new BorderWidths();
        }


        public string DocumentPath { get; set; }
        public string SaveFolder { get; set; }
        public string SaveFilename { get; set; }
        public BorderWidths Borders { get; set; }
        public bool UsableInOrdersOverview { get; set; }
        public bool UsableInContactOrders { get; set; }

        /// <summary>
        /// The four border properties pass straight through to Borders, so setting TopBorder to 10
        /// makes Borders.TopBorder read 10.
        /// </summary>
        public int TopBorder
        {
            get { return Borders.TopBorder; }
            set { Borders.TopBorder = value; }
        }
        public int BottomBorder
        {
            get { return Borders.BottomBorder; }
            set { Borders.BottomBorder = value; }
        }
        public int LeftBorder
        {
            get { return Borders.LeftBorder; }
            set { Borders.LeftBorder = value; }
        }
        public int RightBorder
        {
            get { return Borders.RightBorder; }
            set { Borders.RightBorder = value; }
        }



        public class BorderWidths
        {
            public BorderWidths() { TopBorder = 0; BottomBorder = 0; LeftBorder = 0; RightBorder = 0; }
            public int TopBorder { get; set; }
            public int BottomBorder { get; set; }
            public int LeftBorder { get; set; }
            public int RightBorder { get; set; }
        }



        #region Static methods and variables

        /// <summary>
        /// Shared column list with no WHERE clause, which callers append. The trailing newline
        /// keeps the appended filter separate from the table name.
        /// </summary>
        protected static string SqlSelect = "\r\nSELECT\t[Id]\r\n\t\t,[Name]\r\n\t\t,[Notes]\r\n\t\t,[Hidden]\r\n\t\t,[DocumentPath]\r\n\t\t,[SaveFolder]\r\n\t\t,[SaveFilename]\r\n\t\t,[TopBorder]\r\n\t\t,[BottomBorder]\r\n\t\t,[LeftBorder]\r\n\t\t,[RightBorder]\r\n        ,[UsableInOrdersOverview]\r\n        ,[UsableInContactOrders]\r\n  FROM [dbo].[Template_PDF]\r\n";

        /// <summary>
        /// Hidden templates are excluded unless getHiddenTemplatesToo is true. The reader is closed
        /// in finally even when mapping a row throws, and an empty result gives an empty list.
        /// </summary>
        public static List<IManageableTemplate> GetTemplates(bool getHiddenTemplatesToo = false)
        {
            var list = new List<IManageableTemplate>();

            string sql = SqlSelect;
            if (!getHiddenTemplatesToo)
                sql += "\r\n WHERE Hidden=0 ";

            SqlDataReader reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql);
            try
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {

                        list.Add(GetPdfTemplateFromReader(reader));
                    }
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                reader.Close();
            }

            return list;
        }

        /// <summary>
        /// Null strings are sent as empty strings, because a SqlParameter whose value is null is
        /// treated as not supplied. Border values are read from the nested object directly.
        /// </summary>
        protected override List<SqlParameter> CreateParameters()
        {
            List<SqlParameter> parameters = base.CreateParameters();
            parameters.AddRange(new SqlParameter[]{
                new SqlParameter("DocumentPath", DocumentPath ?? ""),
                new SqlParameter("SaveFolder", SaveFolder ?? ""),
                new SqlParameter("SaveFilename", SaveFilename ?? ""),

                new SqlParameter("TopBorder", this.Borders.TopBorder),
                new SqlParameter("BottomBorder", this.Borders.BottomBorder),
                new SqlParameter("LeftBorder", this.Borders.LeftBorder),
                new SqlParameter("RightBorder", this.Borders.RightBorder),

                new SqlParameter("UsableInOrdersOverview", UsableInOrdersOverview),
                new SqlParameter("UsableInContactOrders", UsableInContactOrders)
            });

            return parameters;
        }

        /// <summary>
        /// Loads one template by Id with the full column set, or returns null when no row matches.
        /// Only the first row is read, and the reader is closed on every path.
        /// </summary>
        public static PDFTemplate GetTemplate(int templateId)
        {
            SqlDataReader reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text,
                SqlSelect + " WHERE Id=@Id ",
                new SqlParameter("Id", templateId));

            try
            {
                if (reader.HasRows)
                {
                    if (reader.Read())
                    {
                        return GetPdfTemplateFromReader(reader);
                        
                    }
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                reader.Close();
            }

            return null;
        }

        /// <summary>
        /// Convert.ToString turns a NULL column into an empty string, while a NULL in an int or bit
        /// column makes Convert.ToInt32 or Convert.ToBoolean throw InvalidCastException.
        /// </summary>
        static PDFTemplate GetPdfTemplateFromReader(SqlDataReader reader)
        {
            var template = new PDFTemplate();

            template.Id = Convert.ToInt32(reader["Id"]);
            template.Name = Convert.ToString(reader["Name"]);
            template.Notes = Convert.ToString(reader["Notes"]);
            template.Hidden = Convert.ToBoolean(reader["Hidden"]);

            template.DocumentPath = Convert.ToString(reader["DocumentPath"]);
            template.SaveFolder = Convert.ToString(reader["SaveFolder"]);
            template.SaveFilename = Convert.ToString(reader["SaveFilename"]);
            template.UsableInOrdersOverview = Convert.ToBoolean(reader["UsableInOrdersOverview"]);
            template.UsableInContactOrders = Convert.ToBoolean(reader["UsableInContactOrders"]);

            template.Borders.TopBorder = Convert.ToInt32(reader["TopBorder"]);
            template.Borders.BottomBorder = Convert.ToInt32(reader["BottomBorder"]);
            template.Borders.LeftBorder = Convert.ToInt32(reader["LeftBorder"]);
            template.Borders.RightBorder = Convert.ToInt32(reader["RightBorder"]);

            return template;
        }

        /// <summary>
        /// Updates only the two usability flags of one row and leaves every other column untouched;
        /// an unknown Id changes nothing and raises no error.
        /// </summary>
        public static void SaveTemplateUsabilities(int Id, bool UsableInOrdersOverview, bool UsableInContactOrders)
        {
            string sql = "UPDATE Template_PDF SET UsableInOrdersOverview = @UsableInOrdersOverview, UsableInContactOrders = @UsableInContactOrders WHERE Id = @Id";

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, new SqlParameter("@Id", Id), new SqlParameter("@UsableInOrdersOverview", UsableInOrdersOverview),
            new SqlParameter("@UsableInContactOrders", UsableInContactOrders));

        }

        /// <summary>
        /// Sets Hidden=1 without deleting the row, so GetTemplates still returns it when asked for
        /// hidden templates, and GetTemplate still loads it by Id.
        /// </summary>
        public static void Hide(int templateId)
        {
            string sql = "UPDATE Template_PDF SET [Hidden]=1\r\n" +
							"\t\t\t\t\t\t\tWHERE  Id = @Id";

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, new SqlParameter("Id", templateId));
        }


        #endregion


    }


    public class SaveFilenameTemplate
    {
        public List<string> Parameters = new List<string>();
        public SaveFilenameTemplate(string template)
        {
            this.TemplateString = template;
        }

        public string TemplateString { get; set; }

        /// <summary>
        /// Applies each pair in list order with String.Replace, which replaces every occurrence of
        /// the key. For example, the pattern "{Nr}_{Part}.pdf" with ("{Nr}","17") and then
        /// ("{Part}","B") gives "17_B.pdf". Because the replacements chain, a value that contains a
        /// later key is itself rewritten. A null or empty key makes Replace throw, and a null value
        /// removes the key.
        /// </summary>
        public string GetGeneratedSaveFilename(List<KeyValuePair<string, string>> parameterValues)
        {
            string result = this.TemplateString;
            foreach (var pair in parameterValues)
            {
                result = result.Replace(pair.Key, pair.Value);
            }
            return result;

        }

    }
}
