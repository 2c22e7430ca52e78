/*
 * Declares an internal class whose only method, the private __WebEntry, takes fields describing a
 * web request event and returns false.
 */
using System;
using System.Data.SqlClient;
using System.Xml.XPath;
using System.Xml.Xsl;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Utility
{
    internal class dCULog
    {
        private bool __WebEntry(
            DateTime initTime,
            string eventType,
            string url,
            string server,
            string userName,
            string userAgent,
            string userIP,
            string info)
        {
            return false;
        }
    }
}
