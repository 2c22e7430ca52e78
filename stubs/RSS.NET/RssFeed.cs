// Stand-in for RSS.NET (namespace Rss: RssFeed, RssChannel, RssItem, RssImage, RssCategory), which no registry
// serves. Only the members this project calls; RssFeed.Write writes an RSS 2.0 document with XmlWriter.
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;

namespace Rss
{
    public class RssCategory
    {
        public string Name { get; set; }
    }

    public class RssImage
    {
        public string Title { get; set; }
        public Uri Url { get; set; }
        public Uri Link { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
    }

    public class RssItem
    {
        public RssItem()
        {
            Title = ""; Description = ""; Author = "";
            Categories = new Collection<RssCategory>();
        }

        public string Title { get; set; }
        public string Description { get; set; }
        public Uri Link { get; set; }
        public string Author { get; set; }
        public DateTime PubDate { get; set; }
        public Collection<RssCategory> Categories { get; private set; }
    }

    public class RssChannel
    {
        public RssChannel()
        {
            Title = ""; Description = "";
            Items = new Collection<RssItem>();
        }

        public string Title { get; set; }
        public string Description { get; set; }
        public Uri Link { get; set; }
        public RssImage Image { get; set; }
        public string Copyright { get; set; }
        public string ManagingEditor { get; set; }
        public string Generator { get; set; }
        public string Language { get; set; }
        public DateTime LastBuildDate { get; set; }
        public Collection<RssItem> Items { get; private set; }
    }

    public class RssFeed
    {
        private readonly Encoding encoding;

        public RssFeed() : this(Encoding.UTF8) { }

        public RssFeed(Encoding encoding)
        {
            this.encoding = encoding ?? Encoding.UTF8;
            Channels = new Collection<RssChannel>();
        }

        public Collection<RssChannel> Channels { get; private set; }

        public void Write(string fileName)
        {
            using (FileStream fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
                Write(fs);
        }

        // The stream stays open.
        public void Write(Stream stream)
        {
            XmlWriterSettings settings = new XmlWriterSettings { Encoding = encoding, Indent = true, CloseOutput = false };
            using (XmlWriter w = XmlWriter.Create(stream, settings))
            {
                w.WriteStartDocument();
                w.WriteStartElement("rss");
                w.WriteAttributeString("version", "2.0");
                foreach (RssChannel c in Channels)
                {
                    w.WriteStartElement("channel");
                    w.WriteElementString("title", c.Title ?? "");
                    w.WriteElementString("link", c.Link == null ? "" : c.Link.ToString());
                    w.WriteElementString("description", c.Description ?? "");
                    Optional(w, "language", c.Language);
                    Optional(w, "copyright", c.Copyright);
                    Optional(w, "managingEditor", c.ManagingEditor);
                    Optional(w, "generator", c.Generator);
                    if (c.LastBuildDate != DateTime.MinValue) w.WriteElementString("lastBuildDate", Rfc822(c.LastBuildDate));
                    if (c.Image != null)
                    {
                        w.WriteStartElement("image");
                        w.WriteElementString("url", c.Image.Url == null ? "" : c.Image.Url.ToString());
                        w.WriteElementString("title", c.Image.Title ?? "");
                        w.WriteElementString("link", c.Image.Link == null ? "" : c.Image.Link.ToString());
                        if (c.Image.Width > 0) w.WriteElementString("width", c.Image.Width.ToString(CultureInfo.InvariantCulture));
                        if (c.Image.Height > 0) w.WriteElementString("height", c.Image.Height.ToString(CultureInfo.InvariantCulture));
                        w.WriteEndElement();
                    }
                    foreach (RssItem i in c.Items)
                    {
                        w.WriteStartElement("item");
                        Optional(w, "title", i.Title);
                        if (i.Link != null) w.WriteElementString("link", i.Link.ToString());
                        Optional(w, "description", i.Description);
                        Optional(w, "author", i.Author);
                        foreach (RssCategory cat in i.Categories) Optional(w, "category", cat.Name);
                        if (i.PubDate != DateTime.MinValue) w.WriteElementString("pubDate", Rfc822(i.PubDate));
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                w.WriteEndElement();
                w.WriteEndDocument();
            }
        }

        private static void Optional(XmlWriter w, string name, string value)
        {
            if (!string.IsNullOrEmpty(value)) w.WriteElementString(name, value);
        }

        private static string Rfc822(DateTime d)
        {
            return d.ToUniversalTime().ToString("r", CultureInfo.InvariantCulture);
        }
    }
}
