/*
 * Checks each request's full URL at BeginRequest against redirect mappings read from an XML file
 * and, on a match, answers with a permanent 301 redirect. The mappings are loaded once, on first
 * access of Mappings, into two static dictionaries shared by every module instance: exact
 * source-to-target pairs and regex pairs. Exact matches are tried first, then regex patterns in
 * the dictionary's enumeration order, where the first match wins.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml;

namespace Renmenex.WebModule
{
    public class RedirectionModule : IHttpModule
    {
        private const string mappingFile = "redirects.xml";
        private static Dictionary<string, string> _mappings = new Dictionary<string, string>();
        private static Dictionary<string, string> _regexMappings = new Dictionary<string, string>();
        private const string regexComparisonType = "regex";
        /// <summary>
        /// Set only after LoadMappings returns, so a load that throws leaves it false and the next
        /// access tries again.
        /// </summary>
        private static bool MappingsLoaded = false;

        public static Dictionary<string, string> Mappings
        {
            get 
            {
                if (!MappingsLoaded)
                {
                    lock (_mappings)
                    {
                        string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, mappingFile);
                        LoadMappings(file);
                        MappingsLoaded = true;
                    }
                }

                return _mappings;
            }
        }

        private static void LoadMappings(string xmlFile)
        {
            try
            {
                XmlDocument xDoc = new XmlDocument();
                // With no resolver, external DTDs and entities are not fetched while the file
                // loads.
                xDoc.XmlResolver = null;
                xDoc.Load(xmlFile);

                XmlElement root = xDoc.DocumentElement;

                // Each element under the root is one mapping, and comments or text nodes are
                // skipped.
                foreach (XmlNode childNode in root.ChildNodes)
                {
                    XmlElement node = childNode as XmlElement;
                    if (node == null)
                        continue;

                    string sourceAttr = node.GetAttribute("source").Trim();
                    string typeAttr = node.GetAttribute("type");

                    // The type is compared ignoring case, so "Regex" also counts, and a missing or
                    // other value makes an exact mapping.
                    if (!string.IsNullOrEmpty(typeAttr) && typeAttr.Equals(regexComparisonType, StringComparison.OrdinalIgnoreCase))
                    {
                        // Duplicates are checked against the trimmed source, so the first entry
                        // wins.
                        if(!_regexMappings.ContainsKey(sourceAttr))
                            _regexMappings.Add(sourceAttr.Trim(), node.GetAttribute("target").Trim());
                    }
                    else if (!_mappings.ContainsKey(sourceAttr))
                    {
                        _mappings.Add(sourceAttr.Trim(), node.GetAttribute("target").Trim());
                    }
                }

            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        #region IHttpModule Members

        public void Dispose()
        {

        }

        public void Init(HttpApplication context)
        {
            context.BeginRequest += new EventHandler(context_BeginRequest);
        }

        #endregion

        private void context_BeginRequest(object sender, EventArgs e)
        {
            HttpApplication application = sender as HttpApplication;
            // This is the absolute URL with scheme, host and query, so exact sources must be
            // written in that form.
            string requestedUrl = application.Context.Request.Url.ToString();

            //first check in the list of simple mappings

            string redirectionAddress = string.Empty;

            // Reading Mappings triggers the one-time load, which also fills _regexMappings, so it
            // must run before the regex loop.
            if (Mappings.ContainsKey(requestedUrl))
            {
                redirectionAddress = Mappings[requestedUrl];
            }
            else
            {
                //now check against regex mappings

                foreach (KeyValuePair<string, string> regexMapping in _regexMappings)
                {
                    string regexPattern = regexMapping.Key;

                    RegexOptions regOptions = RegexOptions.IgnoreCase | RegexOptions.Multiline | RegexOptions.IgnorePatternWhitespace;
                   
                    // IsMatch is unanchored, so a pattern matching anywhere in the URL counts
                    // unless it uses ^ and $, and unescaped spaces in the pattern are ignored.
                    Regex regEx = new Regex(regexPattern, regOptions);

                    if (regEx.IsMatch(requestedUrl))
                    {
                        redirectionAddress = regexMapping.Value;
                        break;
                    }
                }

            }

            // A matched mapping with an empty target produces no redirect.
            if (!string.IsNullOrEmpty(redirectionAddress))
            {
                application.Context.Response.StatusCode = 301;
                application.Context.Response.Status = "301 Moved Permanently";
                application.Context.Response.RedirectLocation = redirectionAddress;
                // Ending the response stops further processing, so no handler runs for the old
                // URL.
                application.Context.Response.End();
            }
        }
    }
}
