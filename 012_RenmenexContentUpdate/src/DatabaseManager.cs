/*
 * Checks the import's target SQL Server table and creates it when it is missing, and runs queries
 * and commands for the rest of the import. DBCheck looks the table up in sysobjects. If it is
 * missing, DBCheck runs a CREATE TABLE built from ImportDataDefinition.TableDesc, then compares
 * each described column's type and length with INFORMATION_SCHEMA. Each database method opens its
 * own connection from Settings.DSN and closes it in a finally block. A failure to open is thrown
 * to the caller, while later errors are logged and turned into false, null or nothing. Log output
 * goes through CurrentWorkflowInfo, which must be set beforehand.
 */
using System;
using System.Data;
using Renmenex.ContentUpdate;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Renmenex.ContentUpdate
{
	/// <summary>
	/// Managed die Datenbank. D. h. abfrage und prüfung auf deren Existenz.
	/// </summary>
    public static class DatabaseManager
    {
        /// <summary>
        /// Workflow info id as text; ImportData.Init sets it from the running workflow.
        /// </summary>
        public static String WorkflowInfoID = "";
        /// <summary>
        /// Sink for all log output of this class. WriteMessage and WriteMessageDebug do nothing
        /// while it is null, so it must be set before any check runs.
        /// </summary>
        public static WorkflowInfo CurrentWorkflowInfo = null;


        /// <summary>
        /// Einstiegsmethode in die Datenbankprüfung.
        /// </summary>
        /// <returns>Datenbank vorhanden und i. O.?</returns>
        public static bool DBCheck()
        {
            bool isDatabaseOk = false;
           
            // DBExists returns false both for a missing table and for a failed lookup, and either
            // way a CREATE is attempted. The column check then runs only if the table was found or
            // creation reported success.
            isDatabaseOk = DBExists();
            if (!isDatabaseOk)
                isDatabaseOk = CreateTable();

            if (isDatabaseOk)
                isDatabaseOk = CheckConsistency();

            return isDatabaseOk;
        }

        /// <summary>
        /// Erstellt Tabelle anhand der Tabellen-Beschreibung.
        /// </summary>
        /// <returns>Tabelle erstellt?</returns>
        private static bool CreateTable()
        {
            bool isTableCreated = true;

            try
            {
                ExecuteNonQuery(GetCreateTableQuery());
                WriteMessage(" Created table: " + ImportDataDefinition.DatabaseFile);
            }
            catch (Exception ex)
            {
                isTableCreated = false;
                WriteMessage(" Create table failed. Reason. ");
                WriteMessageDebug(" Create table failed. Reason: " + ex.ToString());
            }

            return isTableCreated;
        }

        /// <summary>
        /// Gibt das Create-Statement für die Datenbanktabelle zurück.
        /// </summary>
        /// <returns>Create Statement</returns>
        private static string GetCreateTableQuery()
        {
            string autoColumn = "";

            // Example: DatabaseFile T with descriptions (Id, int, primary key) and (Name,
            // nvarchar(50)) yields "Create Table [dbo].[T] (Id int IDENTITY(1,1) NOT NULL, Name
            // nvarchar(50) NULL, CONSTRAINT [PK_T] PRIMARY KEY CLUSTERED ([Id] ASC)WITH (...) ON
            // [PRIMARY] ) ON [PRIMARY]". DatabaseField and DataType are inserted verbatim, so
            // DataType must be a valid SQL Server type string.
            string createQuery = "Create Table [dbo].[" + ImportDataDefinition.DatabaseFile + "] (";
            foreach (TableDescription td in ImportDataDefinition.TableDesc)
            {
                // Every column gets a trailing ", ", and both the constraint clause and the trim
                // below rely on it.
                createQuery = createQuery + td.DatabaseField + " " + td.DataType + " ";

                // A primary-key column becomes an IDENTITY(1,1) column. If several descriptions
                // are flagged, each gets IDENTITY, but only the last one becomes the clustered
                // key.
                if(td.PrimaryKey)
                {
                    createQuery += "IDENTITY(1,1) NOT NULL, ";
                    autoColumn = td.DatabaseField;
                }
                else
                    createQuery += "NULL, ";
            }

            // With a key, the pending ", " separates the last column from the CONSTRAINT clause,
            // which also closes the column list.
            if ("" != autoColumn)
            {
                createQuery += "CONSTRAINT [PK_" + ImportDataDefinition.DatabaseFile + "] " +
                             "PRIMARY KEY CLUSTERED ([" + autoColumn + "] ASC)" +
	                         "WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, " +
                             "ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY] ) ON [PRIMARY]";
            }
            else
            {
                // Without a key, the final ", " is cut and the list closed, e.g. "... (Name
                // nvarchar(50) NULL)".
                createQuery = createQuery.Remove(createQuery.Length - 2, 2);
                createQuery += ")";
            }

            return createQuery;
        }

        #region Internal

            /// <summary>
            /// Prüft die Existenz und inhaltliche Sinnhaftigkeit der Datenbank.
            /// </summary>
            /// <returns>Datenbank vorhanden und i. O.?</returns>
            private static bool DBExists()
            {
                bool dbExists = false;

                // xtype 'U' limits the match to user tables, so a view or other object with the
                // same name does not count as existing.
                string sqlCheck = "SELECT * FROM sysobjects WHERE name = @tableName AND xtype = 'U'";

                SqlConnection checkCon = new SqlConnection(Settings.DSN);
                checkCon.Open();
                try
                {
                    SqlDataAdapter da = new SqlDataAdapter(sqlCheck, checkCon);
                    // The table name goes in as a parameter and is compared literally against
                    // sysobjects names.
                    da.SelectCommand.Parameters.AddWithValue("@tableName", ImportDataDefinition.DatabaseFile);
                    DataSet ds = new DataSet();
                    da.Fill(ds);

                    // Any returned row means the table exists; the row contents are not read.
                    if (0 < ds.Tables[0].Rows.Count)
                        dbExists = true;
                    else
                        WriteMessage(" Database does not exist. ");
                }
                catch (Exception ex)
                {
                    dbExists = false;
                    WriteMessage(" Check for table failed. ");
                    WriteMessageDebug(" Check for table failed. Reason: " + ex.ToString());
                }
                finally
                {
                    checkCon.Close();
                }

                return dbExists;
            } // Methode


            /// <summary>
            /// Prüft jede Tabellenspalte sowie den Datentyp anhand der
            /// Tabellenbeschreibung auf die Existenz.
            /// </summary>
            /// <returns>Alle Spalten i. O.?</returns>
            private static bool CheckConsistency()
            {
                bool isConsistOk = true;
                string sqlCheck = "";

                SqlConnection checkCon = new SqlConnection(Settings.DSN);
                checkCon.Open();
                try
                {
                    // 1-based position of the column in TableDesc, used only to label log
                    // messages.
                    int idCounter = 1;
                    // The loop keeps going after a mismatch so that every bad column is logged,
                    // and the result is false if any column fails. An exception stops the
                    // remaining checks and also makes the result false.
                    foreach (TableDescription td in ImportDataDefinition.TableDesc)
                    {
                        //Get all the information abound the column and table 
                        sqlCheck = "SELECT DATA_TYPE, CHARACTER_MAXIMUM_LENGTH,\r\n" +
                                    "(select is_identity from sys.columns where Name = @columnName \r\n" +
                                     " and Object_ID = Object_ID(@tableName)) as isPrimaryKey\r\n" +
                                    "FROM INFORMATION_SCHEMA.COLUMNS\r\n" +
                                    "where table_name = @tableName\r\n" +
                                    "and column_name = @columnName";

                        // All adapters reuse the one connection opened above, and CompareColumn
                        // reads only the first row each query returns.
                        SqlDataAdapter da = new SqlDataAdapter(sqlCheck, checkCon);
                        da.SelectCommand.Parameters.AddWithValue("@columnName", td.DatabaseField);
                        da.SelectCommand.Parameters.AddWithValue("@tableName", ImportDataDefinition.DatabaseFile);
                        DataSet ds = new DataSet();
                        da.Fill(ds);

                        //Compare Information
                        bool isColumnOk = CompareColumn(ds, td, idCounter);
                        if (!isColumnOk)
                            isConsistOk = false;

                        idCounter++;
                    }
                }
                catch (Exception ex)
                {
                    isConsistOk = false;
                    WriteMessage(" Consistency check for column failed. ");
                    WriteMessageDebug(" Consistency check for column failed. Reason: " + ex.ToString());
                }
                finally
                {
                    checkCon.Close();
                }

                return isConsistOk;
            } //Methode
        

            /// <summary>
            /// Vergleicht Datentyp und Datensatzlänge mit der Tabellenbeschreibung.
            /// Die Anfrage muss folgende SQL Anweisung sein:
            /// select DATA_TYPE, CHARACTER_MAXIMUM_LENGTH from INFORMATION_SCHEMA.COLUMNS 
            /// where table_name = 'TABELLENNAME' and column_name = 'SPALTENNAME'
            /// </summary>
            /// <param name="dSet">Ergebnis der Spaltenabfrage</param>
            /// <param name="td">Tabellenbeschreibung der Spalte</param>
            /// <param name="iColumnID">Laufende Nummer der Spalte</param>
            /// <returns>Spalte i. O.?</returns>
            private static bool CompareColumn(DataSet dSet, TableDescription td, int iColumnID)
            {
                bool isColumnOk = true;
                string ErrMsg = "";

                // No row means the column is missing from the table.
                if (0 < dSet.Tables[0].Rows.Count)
                {
                    // Lower-cased on both sides so the type comparison ignores case.
                    string dbDataType = dSet.Tables[0].Rows[0]["DATA_TYPE"].ToString().ToLower();
                    string dbDataSize = "";
                    // For non-character columns the field holds DBNull. Its ToString() is empty,
                    // and that empty string is what makes the length check below skip such
                    // columns.
                    if(null != dSet.Tables[0].Rows[0]["CHARACTER_MAXIMUM_LENGTH"])
                        dbDataSize = dSet.Tables[0].Rows[0]["CHARACTER_MAXIMUM_LENGTH"].ToString().ToLower();

                    //Check database type against defined Type
                    if (!td.DataType.ToLower().Contains(dbDataType))
                    {
                        // Reached when the lower-cased definition does not contain the database
                        // type. For example, "NVarChar(50)" becomes "nvarchar(50)", which contains
                        // "nvarchar" and so skips this branch.
                        isColumnOk = false;

                        ErrMsg += " Column " + (iColumnID).ToString() + ", data type is different. ";
                        ErrMsg += "(" + td.DatabaseField + "," + td.DataType + ") ";
                        ErrMsg += "(expected:" + dbDataType + ")";
                        WriteMessage(ErrMsg);
                    }

                    //Check database lenght against defined lenght
                    if(null != dSet.Tables[0].Rows[0]["CHARACTER_MAXIMUM_LENGTH"])
                        if ("" != dbDataSize && !td.DataType.ToLower().Replace(" ", "").Contains("-1" == dbDataSize ? "(max)" : "(" + dbDataSize + ")"))
                        {
                            // Reached when the length does not match. A -1 from INFORMATION_SCHEMA
                            // stands for (max) and is looked for as "(max)". Other lengths are
                            // looked for as "(n)" in the definition with spaces removed, so length
                            // 50 accepts "nvarchar (50)" and rejects "nvarchar(100)".
                            isColumnOk = false;

                            ErrMsg += " Column " + (iColumnID).ToString() + ", data lenght is different. ";
                            ErrMsg += "(" + td.DatabaseField + "," + td.DataType + ") ";
                            ErrMsg += "(expected:" + dbDataSize + ")";
                            WriteMessage(ErrMsg);
                        }
                }
                else
                {
                    isColumnOk = false;

                    ErrMsg += " Column " + (iColumnID).ToString() + " does not exist. ";
                    ErrMsg += "(" + td.DatabaseField + "," + td.DataType + ") ";

                    WriteMessage(ErrMsg);

                }

                return isColumnOk;
            }     
        #endregion

        #region Query execution
            /// <summary>
            /// Runs the query text as given on a fresh connection and returns the filled DataSet.
            /// It returns null if the query fails after connecting, so callers must check for null
            /// before touching Tables.
            /// </summary>
            public static DataSet GetDataSet(String strQuery)
            {
                DataSet dSet = null;

                SqlConnection checkCon = new SqlConnection(Settings.DSN);
                checkCon.Open();
                try
                {
                    SqlDataAdapter da = new SqlDataAdapter(strQuery, checkCon);
                    dSet = new DataSet();
                    da.Fill(dSet);
                    
                }
                catch (Exception ex)
                {
                    dSet = null;
                    WriteMessage("DatabaseManager.GetDataSet failed. ");
                    WriteMessageDebug("DatabaseManager.GetDataSet failed: " + ex.ToString());
                }
                finally
                {
                    checkCon.Close();
                }

                return dSet;
            }

            /// <summary>
            /// Runs a command on its own connection. A failing command is logged and swallowed, so
            /// the caller gets no sign of it.
            /// </summary>
            public static void ExecuteNonQuery(String strQuery)
            {
                SqlConnection cmdCon = new SqlConnection(Settings.DSN);
                cmdCon.Open();

                try
                {
                    SqlCommand cmd = new SqlCommand(strQuery, cmdCon);
                    cmd.ExecuteNonQuery();

                    cmd.Dispose();
                    cmd = null;

                }
                catch (Exception ex)
                {
                    WriteMessage("DatabaseManager.ExecuteNonQuery failed. ");
                    WriteMessageDebug("DatabaseManager.ExecuteNonQuery failed: " + ex.ToString());
                }
                finally
                {
                    cmdCon.Close();
                }
            }

            /// <summary>
            /// Same as the overload above, but attaches the given parameters to the command first.
            /// Failures are likewise logged and not rethrown.
            /// </summary>
            public static void ExecuteNonQuery(String strQuery, params SqlParameter[] parameters)
            {
                SqlConnection cmdCon = new SqlConnection(Settings.DSN);
                cmdCon.Open();

                try
                {
                    SqlCommand cmd = new SqlCommand(strQuery, cmdCon);
                    cmd.Parameters.AddRange(parameters);
                    cmd.ExecuteNonQuery();

                    cmd.Dispose();
                    cmd = null;

                }
                catch (Exception ex)
                {
                    WriteMessage("DatabaseManager.ExecuteNonQuery failed. ");
                    WriteMessageDebug("DatabaseManager.ExecuteNonQuery failed: " + ex.ToString());
                }
                finally
                {
                    cmdCon.Close();
                }
            }
        #endregion


        #region Logging
        /// <summary>
        /// Forwards to the current workflow's log; until CurrentWorkflowInfo is set, the message is
        /// silently discarded.
        /// </summary>
        public static void WriteMessage(String message)
        {
            if (null != CurrentWorkflowInfo)
                CurrentWorkflowInfo.WriteMessage(message);
        }

        /// <summary>
        /// Debug counterpart of WriteMessage, with the same null guard.
        /// </summary>
        public static void WriteMessageDebug(String message)
        {
            if (null != CurrentWorkflowInfo)
                CurrentWorkflowInfo.WriteMessageDebug(message);
        }
        #endregion
    }
}
