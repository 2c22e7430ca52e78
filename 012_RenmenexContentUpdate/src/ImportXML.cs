using System;
using System.Collections.Generic;
using System.Xml;

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// Imports the records of an XML file.
    /// </summary>
    public class ImportXML : ImportManager
    {
        /// <summary>
        /// This function contains the main code for parsing/importing the XML file.
        /// A custom implementation is needed to parse the specific XML file.
        /// </summary>
        public override void ImportFile()
        {
            // Joining then collapsing "\\\\" copes with FilePath ending in a backslash; e.g.
            // "C:\in\" + "\" + "a.xml" becomes "C:\in\a.xml".
            string strFile = BasicDefinition.FilePath + "\\" + BasicDefinition.FileName;
            strFile = strFile.Replace("\\\\", "\\");

            XmlDocument tempXmlDoc = new XmlDocument();
            // No resolver, so external DTDs and entities are not fetched while loading.
            tempXmlDoc.XmlResolver = null;
            tempXmlDoc.Load(strFile);

            //Save the date of creation in the default date format if attribute does not exist
            if (null != tempXmlDoc.DocumentElement.Attributes["CreationDate"])
                DefaultValue.CreationDate = tempXmlDoc.DocumentElement.Attributes["CreationDate"].Value;
            else
                DefaultValue.CreationDate = DefaultValue.CurrentDate;

            // Zero-based index of the child node, used as the record ID in errors; it also counts
            // comment and whitespace nodes under the root.
            int intCounter = 0;
            foreach (XmlNode tempNode in tempXmlDoc.DocumentElement.ChildNodes)
            {
                ErrorValue tempError;

                try
                {
                    DataElementList.Clear();
                    // A fresh list replaces the old one, so nothing from the previous record is
                    // carried over.
                    DataElementList = PrepareDataElements(tempNode);

                    // Throw an exception if processing current data element failed.
                    if (!SaveCurrentDataElement())
                        throw new Exception("Import record failed.");

                    //If an exception is thrown, this code will not be executed.
                    if (0 != intCounter && 0 == intCounter % 100)
                        DatabaseManager.WriteMessage("Processed Records: " + intCounter.ToString() + "...");
                }
                catch (Exception exp)
                {
                    // Any failure, from mapping or from saving, is stored and the loop continues
                    // with the next node.
                    tempError = new ErrorValue();
                    tempError.ID = intCounter;
                    tempError.ExceptionMessage = exp.Message;
                    tempError.ExceptionComplete = exp.ToString();

                    DefaultValue.ErrorList.Add(tempError);

                    DatabaseManager.WriteMessage("Failed to import record: " + intCounter.ToString());
                    DatabaseManager.WriteMessageDebug("Failed to import record: " + intCounter.ToString() + " (" + exp.Message + ")");
                }

                // Incremented after the catch so failed records still advance the index.
                intCounter ++;
            }
        }
        
        /// <summary>
        /// This method is used for preparing all tableColumns with according values (for Query)
        /// </summary>
        /// <param name="node">XML-Node</param>
        /// <returns>List of data elements</returns>
        private List<DataElement> PrepareDataElements(XmlNode node)
        {
            XmlNode tempNode;
            List<DataElement> dElementList = new List<DataElement>();

            foreach (TableDescription tempDesc in ImportDataDefinition.TableDesc)
            {
                // Mapped fields come from an XPath relative to the record node; a missing node
                // adds no column, leaving it out of insert, update and condition.
                if (tempDesc.ImportField != "")
                {
                    tempNode = node.SelectSingleNode(tempDesc.ImportField);
                    if (null != tempNode)
                    {
                        DataElement currentDataElement = new DataElement();
                        currentDataElement.DataType = tempDesc.DataType;
                        currentDataElement.TableColumn = tempDesc.DatabaseField;
                        currentDataElement.Value = tempNode.InnerText;
                        dElementList.Add(currentDataElement);
                    }
                } 
                else
                {
                    // Unmapped primary key columns are skipped so the database can supply them;
                    // other unmapped columns take a value looked up from DefaultValue by key.
                    if (!tempDesc.PrimaryKey)
                    {
                        DataElement currentDataElement = new DataElement();
                        currentDataElement.DataType = tempDesc.DataType;
                        currentDataElement.TableColumn = tempDesc.DatabaseField;
                        currentDataElement.Value = DefaultValue.GetValueFromKey(tempDesc.DefaultValue);
                        dElementList.Add(currentDataElement);
                    }
                }
            }

            return dElementList;
        }
    }
}
