using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// Base class for importing data records into the database.
    /// </summary>
    public class ImportManager
    {
        /// <summary>
        /// Holds the mapped column values of the record currently being saved; the subclass
        /// replaces it for each source record before calling SaveCurrentDataElement.
        /// </summary>
        protected List<DataElement> DataElementList = new List<DataElement>();

        #region Functions
        /// <summary>
        /// This function contains the main code for parsing/importing the XML file.
        /// A custom implementation is needed to parse the specific XML file.
        /// </summary>
        public virtual void ImportFile()
        {
        }

        /// <summary>
        /// Upserts the current record: a select on the identifying columns decides between update
        /// and insert. Returns false instead of throwing, so one bad record does not stop the
        /// import; counters only move on success.
        /// </summary>
        protected bool SaveCurrentDataElement()
        {
            bool blnRetVal = true;

            try
            {
                // If no column is flagged Identification, the condition reduces to a bare " Where
                // " and the query fails, which lands in the catch below.
                DataSet tempDataSet = DatabaseManager.GetDataSet(GetDataRowExistQuery());

                // If a record is found, we want to update it
                if (0 < tempDataSet.Tables[0].Rows.Count)
                {
                    DatabaseManager.ExecuteNonQuery(GetUpdateQuery());
                    // Counted after the statement runs, so a failing update leaves NumUpdates and
                    // NumRecords unchanged.
                    DefaultValue.NumUpdates++;
                }
                // Otherwise we write a new record
                else
                {
                    DatabaseManager.ExecuteNonQuery(GetInsertQuery());
                    DefaultValue.NumInserts++;
                }

                // Counts every saved record, so NumRecords equals NumUpdates plus NumInserts.
                DefaultValue.NumRecords++;
            }
            catch (Exception exp)
            {
                blnRetVal = false;
                // The short message goes to the normal log; the full exception text only to the
                // debug log.
                DatabaseManager.WriteMessage("ImportManager.SaveCurrentDataElement failed. ");
                DatabaseManager.WriteMessageDebug("ImportManager.SaveCurrentDataElement failed: " + exp.ToString());
            }

            return blnRetVal;
        }

        /// <summary>
        /// Generates a SQL insert query
        /// </summary>
        private string GetInsertQuery()
        {
            // Each item is prefixed with a comma and the leading "(," is removed afterwards, e.g.
            // "(,a,b)" becomes "(a,b)".
            string strFields = "(";
            string strValues = "(";

            foreach (DataElement tempDataElement in DataElementList)
            {
                strFields = strFields + "," + tempDataElement.TableColumn;
                strValues = strValues + "," + PrepValueForQuery(tempDataElement);
            }

            //Strip of unnecessary commas
            strFields += ")";
            strValues += ")";

            // With an empty element list the result is "()" for both parts, which the database
            // rejects.
            strFields = strFields.Replace("(,", "(");
            strValues = strValues.Replace("(,", "(");

            return "Insert into " + ImportDataDefinition.DatabaseFile + " " + strFields + " Values " + strValues;
        }

        /// <summary>
        /// Generates a SQL update query
        /// </summary>
        private string GetUpdateQuery()
        {
            // Columns are emitted in TableDesc order, not element order; identifying columns are
            // set as well, to the same value they are matched on.
            string strFields = " Set ";

            //Loop through all table descriptions
            foreach (TableDescription tempTableDesc in ImportDataDefinition.TableDesc)
            {
                //Loop through all data elements
                foreach (DataElement tempDataElement in DataElementList)
                {
                    if (tempDataElement.TableColumn == tempTableDesc.DatabaseField)
                    {
                        // The separator is " , ", so the first item yields "Set  , x = 1", which
                        // the Replace below turns into "Set x = 1".
                        strFields = strFields + " , " + tempTableDesc.DatabaseField + " = " + PrepValueForQuery(tempDataElement);
                    }
                } //End Foreach DataElement
            } //End Foreach TableDescription

            //Strip of unnecessary commas
            strFields = strFields.Replace("Set  ,", "Set");

            return "Update " + ImportDataDefinition.DatabaseFile + strFields + GetConditionForQuery();
        }

        /// <summary>
        /// Returns a sql-query selecting the record identified by the current data elements.
        /// </summary>
        private string GetDataRowExistQuery()
        {
            // Uses the same condition as the update, so the update touches exactly the rows this
            // select found, possibly more than one.
            return "Select * From " + ImportDataDefinition.DatabaseFile + GetConditionForQuery();
        }

        /// <summary>
        /// Returns the Where-Part of the sql-query.
        /// </summary>
        private string GetConditionForQuery()
        {
            // Each match adds " And col = value"; the first becomes "Where  And", reduced to
            // "Where" below. Example: " Where  And id = 5 And code = 'A'" becomes " Where id = 5
            // And code = 'A'".
            string strQuery = " Where ";

            //Loop through all table descriptions
            foreach (TableDescription tempTableDesc in ImportDataDefinition.TableDesc)
            {
                if (tempTableDesc.Identification)
                {//Do your check on fields which identifies the Datarow!
                    //Loop through all data elements
                    foreach (DataElement tempDataElement in DataElementList)
                    {
                        if (tempDataElement.TableColumn == tempTableDesc.DatabaseField)
                        {
                            strQuery = strQuery + " And " + tempTableDesc.DatabaseField + " = " + PrepValueForQuery(tempDataElement);
                        }
                    } //End Foreach DataElement
                }
            } //End Foreach TableDescription

            //Strip of unnecessary And
            strQuery = strQuery.Replace("Where  And", "Where");

            return strQuery;
        }

        /// <summary>
        /// Sets a value inside of ''
        /// </summary>
        private string PrepValueForQuery(DataElement dElement)
        {
            // The type is matched by substring, so "nvarchar", "datetime" and "ntext" all take the
            // quoted branch; every other type is treated as numeric.
            string strDataType = dElement.DataType.ToLower();
            string strValue = dElement.Value;

            //Check what type of field we have to deal with and what kind of procession strValue needs
            if (-1 != strDataType.IndexOf("char") ||
                -1 != strDataType.IndexOf("date") ||
                -1 != strDataType.IndexOf("bit") ||
                -1 != strDataType.IndexOf("text"))
            {//String Type
                // Only an exact empty string becomes NULL for quoted types; whitespace stays a
                // quoted value. Single quotes are doubled, so O'Brien becomes 'O''Brien'.
                if ("" == strValue)
                    strValue = "NULL";
                else
                    strValue = "'" + (dElement.Value ?? "").Replace("'", "''") + "'";
            }
            else
            {//No String Type
                // Numeric values that are empty or whitespace become NULL.
                if ("" == strValue.Trim())
                    strValue = "NULL";
                else
                    strValue = PrepNumberForQuery(strValue);
            }

            return strValue;
        }

        /// <summary>
        /// Returns a numeric value as it is written into the query.
        /// </summary>
        private static string PrepNumberForQuery(string strValue)
        {
            // Accepts only what parses as a double under the invariant culture (dot as decimal
            // separator), so "1,5" throws and the record is recorded as failed.
            double dblValue;
            string strTrimmed = strValue.Trim();

            if (!double.TryParse(strTrimmed, NumberStyles.Float, CultureInfo.InvariantCulture, out dblValue))
                throw new FormatException("Value is not a number.");

            // The trimmed original text is written, not a reformatted double, so precision and
            // notation are kept as given.
            return strTrimmed;
        }
        #endregion
    }
}
