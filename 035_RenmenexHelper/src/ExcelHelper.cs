using System;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Web;

namespace Renmenex.Helper
{
    public class ExcelHelper
    {
        /// <summary>
        /// Export datasource to excel file (MS Excel 1997-2003)
        /// <para>Support stream output when on Web environment</para>
        /// </summary>
        /// <param name="datasource">Datasource for export</param>
        public static void ExportToExcel(DataSet datasource)
        {
            ExportToExcel(datasource, false);
        }

        /// <summary>
        /// Export datasource to excel file (MS Excel 1997-2003)
        /// <para>Support stream output when on Web environment</para>
        /// <para>Datasource should have 2 tables at least</para>
        /// </summary>
        /// <param name="datasource">Datasource for export</param>
        /// <param name="firstRowIsHeader">First row is header</param>
        public static void ExportToExcel(DataSet datasource, bool firstRowIsHeader)
        {
            string pathXls = Path.Combine(Path.GetTempPath(), "Excel_" + Guid.NewGuid().ToString() + ".xls");
            for (int i = 1; i < datasource.Tables.Count; i++)
            {
                ExportToExcel(datasource.Tables[i], pathXls, i, firstRowIsHeader);
            }
            DownloadFile(pathXls);
            File.Delete(pathXls);
        }

        public static void ExportToExcel(DataSet datasource, string pathXls, bool firstRowIsHeader)
        {
            for (int i = 1; i < datasource.Tables.Count; i++)
            {
                ExportToExcel(datasource.Tables[i], pathXls, i, firstRowIsHeader);
            }
        }

        /// <summary>
        /// Export datatable to excel file (MS Excel 1997-2003)
        /// <para>Support stream output when on Web environment</para>
        /// </summary>
        /// <param name="datasource">Datasource for export</param>
        public static void ExportToExcel(DataTable datasource)
        {
            ExportToExcel(datasource, false);
        }

        /// <summary>
        /// Export datatable to excel file (MS Excel 1997-2003)
        /// <para>Support stream output when on Web environment</para>
        /// </summary>
        /// <param name="datasource">Datasource for export</param>
        /// <param name="firstRowIsHeader">First row is header</param>
        public static void ExportToExcel(DataTable datasource, bool firstRowIsHeader)
        {
            string pathXls = Path.Combine(Path.GetTempPath(), "Excel_" + Guid.NewGuid().ToString() + ".xls");
            ExportToExcel(datasource, pathXls, 1, firstRowIsHeader);
            DownloadFile(pathXls);
            File.Delete(pathXls);
        }

        /// <summary>
        /// Export datatable to excel file (MS Excel 1997-2003)
        /// </summary>
        /// <param name="datasource">Datasource for export</param>
        /// <param name="pathXls">Export path</param>
        /// <param name="sheetIndex">Sheet index</param>
        /// <param name="firstRowIsHeader">First row is header</param>
        public static void ExportToExcel(DataTable datasource, string pathXls, int sheetIndex, bool firstRowIsHeader)
        {
            if (sheetIndex <= 0)
            {
                sheetIndex = 1;
            }
            string insertSql = "Insert Into [Sheet" + sheetIndex + "$] (";
            string valueSql = " VALUES (";

            string createSql = "Create table [Sheet" + sheetIndex + "](";

            if (firstRowIsHeader && datasource.Rows.Count > 0)
            {
                DataRow headerRow = datasource.Rows[0];
                foreach (DataColumn column in datasource.Columns)
                {
                    string headerValue = headerRow[column.ColumnName].ToString().Replace(".", "");
                    if (string.IsNullOrEmpty(headerValue))
                    {
                        headerValue = column.ColumnName;
                    }
                    insertSql += string.Format("[{0}],", headerValue);
                    valueSql += string.Format("@{0},", column.ColumnName);
                    createSql += string.Format("[{0}] {1},", headerValue, GetSqlDataType(column.DataType));
                }
                datasource.Rows.Remove(headerRow);
            }
            else
            {
                foreach (DataColumn column in datasource.Columns)
                {
                    insertSql += string.Format("[{0}],", column.ColumnName);
                    valueSql += string.Format("@{0},", column.ColumnName);
                    createSql += string.Format("[{0}] {1},", column.ColumnName, GetSqlDataType(column.DataType));
                }
            }

            valueSql = valueSql.Trim(",".ToCharArray()) + ")";
            insertSql = insertSql.Trim(",".ToCharArray()) + ") " + valueSql;
            createSql = createSql.Trim(",".ToCharArray()) + ")";

            using (OleDbConnection conn = new OleDbConnection(@"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + pathXls + ";Extended Properties=" + '"' + "Excel 8.0;IMEX=0" + '"'))
            {
                conn.Open();
                // Create table
                OleDbCommand cmdCreate = new OleDbCommand(createSql, conn);
                cmdCreate.ExecuteNonQuery();

                // Insert data
                OleDbCommand cmd = new OleDbCommand(insertSql, conn);
                foreach (DataRow datarow in datasource.Rows)
                {
                    cmd.Parameters.Clear();

                    foreach (DataColumn column in datasource.Columns)
                    {
                        if (datarow[column] != null && datarow[column] != DBNull.Value)
                        {
                            cmd.Parameters.Add(new OleDbParameter(string.Format("@{0}", column.ColumnName), GetOleDbTypeDataType(column.DataType)) { Value = datarow[column].ToString() });
                        }
                        else
                        {
                            cmd.Parameters.Add(new OleDbParameter(string.Format("@{0}", column.ColumnName), GetOleDbTypeDataType(column.DataType)) { Value = DBNull.Value });
                        }
                    }

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Kiểm tra kiểu dữ liệu có phải là số nguyên hay không
        /// </summary>
        /// <param name="type">Datatype in C#</param>
        /// <returns>True | False</returns>
        private static bool IsInteger(Type type)
        {
            return ((type == typeof(SByte)) || (type == typeof(Byte))
                    || (type == typeof(Int16)) || (type == typeof(UInt16))
                    || (type == typeof(Int32)) || (type == typeof(UInt16)));
        }

        /// <summary>
        /// Kiểm tra kiểu dữ liệu có phải là số nguyên lớn hay không
        /// </summary>
        /// <param name="type">Datatype in C#</param>
        /// <returns>True | False</returns>
        private static bool IsBigInt(Type type)
        {
            return ((type == typeof(UInt32)) || (type == typeof(Int64)));
        }

        /// <summary>
        /// Kiểm tra kiểu dữ liệu có phải là số thực hay không
        /// </summary>
        /// <param name="type">Datatype in C#</param>
        /// <returns>True | False</returns>
        private static bool IsDecimal(Type type)
        {
            return ((type == typeof(Double))
                    || (type == typeof(Decimal)));
        }

        /// <summary>
        /// Kiểm tra kiểu dữ liệu có phải là ngày giờ trong sql hay không
        /// </summary>
        /// <param name="type">Datatype in C#</param>
        /// <returns>True | False</returns>
        private static bool IsDateTime(Type type)
        {
            return (type == typeof(DateTime));
        }

        /// <summary>
        /// Lấy kiểu dữ liệu trong SQL từ kiểu dữ liệu trong C#
        /// </summary>
        /// <param name="type">Kiểu dữ liệu trong C#</param>
        /// <returns>Kiểu dữ liệu trong SQL</returns>
        private static String GetSqlDataType(Type type)
        {
            if (IsInteger(type))
            {
                return "INT";
            }
            if (IsBigInt(type))
            {
                return "BIGINT";
            }
            if (IsDecimal(type))
            {
                return "NUMERIC(18,2)";
            }
            if (IsDateTime(type))
            {
                return "DATETIME";
            }
            return "NVARCHAR(255)";
        }

        /// <summary>
        /// Lấy kiểu dữ liệu trong OleDb từ kiểu dữ liệu trong C#
        /// </summary>
        /// <param name="type">Kiểu dữ liệu trong C#</param>
        /// <returns>Kiểu dữ liệu trong OleDb</returns>
        private static OleDbType GetOleDbTypeDataType(Type type)
        {
            if (IsInteger(type))
            {
                return OleDbType.Integer;
            }
            if (IsBigInt(type))
            {
                return OleDbType.BigInt;
            }
            if (IsDecimal(type))
            {
                return OleDbType.Numeric;
            }
            if (IsDateTime(type))
            {
                return OleDbType.Date;
            }
            return OleDbType.VarChar;
        }

        /// <summary>
        /// Tải file trên web (Nếu đang trong môi trường Web)
        /// </summary>
        private static void DownloadFile(string path)
        {
            System.IO.FileInfo file = new System.IO.FileInfo(path);
            if (HttpContext.Current != null)
            {
                HttpContext context = HttpContext.Current;
                context.Response.ClearContent();
                context.Response.AddHeader("Content-Type", "application/vnd.ms-excel");
                context.Response.AddHeader("Content-Disposition", string.Format("attachment;filename = {0}", file.Name));
                context.Response.AddHeader("Content-Length", file.Length.ToString("F0"));
                context.Response.TransmitFile(path);
                context.Response.End();
            }
        }

        /// <summary>
        /// Load dữ liệu từ trong file excel
        /// </summary>
        /// <param name="pathXls">File path of Excel file</param>
        /// <returns>Dataset include datatables, each table is a sheet of excel file</returns>
        public static DataSet LoadDataFromExcel(string pathXls)
        {
            DataSet retValue = new DataSet();
            using (var cnExcel = new OleDbConnection(@"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + pathXls + ";Extended Properties=" + '"' + "Excel 8.0;IMEX=0" + '"'))
            {
                cnExcel.Open();
                var sheetSchema = cnExcel.GetSchema("Tables");
                var columnSchema = cnExcel.GetSchema("Columns");

                if (sheetSchema != null && sheetSchema.Rows.Count > 0)
                {
                    foreach (DataRow item in sheetSchema.Rows)
                    {
                        var sheetname = item["TABLE_NAME"].ToString();
                        if (!sheetname.EndsWith("$"))
                        {
                            continue;
                        }


                        DataTable dt = new DataTable(sheetname);
                        var sheetColumns = columnSchema.Select(string.Format("TABLE_NAME = '{0}'", sheetname), "ORDINAL_POSITION");
                        foreach (var row in sheetColumns)
                        {
                            DataColumn dc = new DataColumn(row["COLUMN_NAME"].ToString());
                            dt.Columns.Add(dc);
                        }

                        OleDbCommand cmd = new OleDbCommand("SELECT * FROM [" + sheetname + "]", cnExcel);
                        using (OleDbDataReader sdr = cmd.ExecuteReader())
                        {
                            if (sdr != null)
                            {
                                while (sdr.Read())
                                {
                                    DataRow datarow = dt.NewRow();
                                    for (int i = 0; i < dt.Columns.Count; i++)
                                    {
                                        datarow[i] = sdr[i].ToString();
                                    }

                                    dt.Rows.Add(datarow);
                                }
                            }
                        }

                        retValue.Tables.Add(dt);
                    }
                }
            }

            return retValue;
        }
    }
}
