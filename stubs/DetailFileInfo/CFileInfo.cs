// Stand-in for DetailFileInfo.CFileInfo, a file-metadata reader that no registry serves. Only the members this
// project calls: name, size and modification date come from the file system; the author is the document's
// creator where the file carries one that the framework can read (Office Open XML: docProps/core.xml), else "".
using System;
using System.IO;
using System.IO.Compression;
using System.Xml;

namespace DetailFileInfo
{
    public class CFileInfo
    {
        public CFileInfo(string path)
        {
            FileInfo fi = new FileInfo(path);
            FileName = fi.Name;
            FileSize = fi.Length;
            FileModificationDate = fi.LastWriteTime;
            FileAuthor = ReadAuthor(fi.FullName);
        }

        public string FileName { get; private set; }

        // In bytes.
        public long FileSize { get; private set; }

        public DateTime FileModificationDate { get; private set; }

        public string FileAuthor { get; private set; }

        private static string ReadAuthor(string path)
        {
            try
            {
                using (ZipArchive zip = ZipFile.OpenRead(path))
                {
                    ZipArchiveEntry core = zip.GetEntry("docProps/core.xml");
                    if (core == null) return "";
                    XmlDocument doc = new XmlDocument { XmlResolver = null };
                    using (Stream s = core.Open()) doc.Load(s);
                    XmlNamespaceManager ns = new XmlNamespaceManager(doc.NameTable);
                    ns.AddNamespace("dc", "http://purl.org/dc/elements/1.1/");
                    XmlNode creator = doc.SelectSingleNode("//dc:creator", ns);
                    return creator == null ? "" : creator.InnerText;
                }
            }
            catch (InvalidDataException) { return ""; }
            catch (XmlException) { return ""; }
        }
    }
}
