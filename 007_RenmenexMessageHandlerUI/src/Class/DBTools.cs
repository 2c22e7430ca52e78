/*
 * Static database helpers: the connection string from the DSN app setting with a semicolon
 * appended, and conversion of text to an integer SQL value.
 */
using System;
using System.Configuration;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.MessageHandler.UI.Class
{
    public class DBTools
    {
        public DBTools()
	    {
	    }

        public static string DSN
        {
            get
            {
                return ConfigurationManager.AppSettings["DSN"] + ";" ;
            }
        }

        public static object ConvToDBInt(string txtvalue)
        {
            // Empty text becomes DBNull.Value; non-numeric text makes Convert.ToInt32 throw
            // FormatException.
            if (txtvalue != "")
            {
                return Convert.ToInt32(txtvalue);
            }

            return DBNull.Value;
        }
    }
}
