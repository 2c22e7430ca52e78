// Stand-in for WebSupergoo.ABCpdf8 (Doc, XRect, XColor, the HTML options), which no registry serves. Its HTML
// renderer (a browser engine) is not rebuilt: AddImageHtml takes the text of the HTML, wraps it into the current
// rectangle in Helvetica 10 pt and chains what does not fit onto the pages that follow, and GetData/Save write a
// real PDF of those pages (standard fonts, no embedding, so no font files are needed). Tag positions
// (HtmlOptions.GetTagIDs/GetTagRects) come from the renderer, so they are empty here. Only the members this
// project calls.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace WebSupergoo.ABCpdf8
{
    public enum UnitType { Point = 0, Points = Point, Millimeter = 1, Centimeter = 2, Inch = 3 }

    public enum EngineType { MSHtml = 0, Gecko = 1 }

    public enum MediaType { Screen = 0, Print = 1 }

    public class XColor
    {
        private string value = "0 0 0";
        // "r g b" (0-255) or a single grey level.
        public string String
        {
            get { return value; }
            set { this.value = value ?? "0 0 0"; }
        }

        public void SetColor(XColor other)
        {
            value = other == null ? "0 0 0" : other.String;
        }

        internal string PdfFill()
        {
            double[] v = value.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(s => double.Parse(s, CultureInfo.InvariantCulture) / 255.0).ToArray();
            if (v.Length >= 3) return Doc.N(v[0]) + " " + Doc.N(v[1]) + " " + Doc.N(v[2]) + " rg";
            if (v.Length == 1) return Doc.N(v[0]) + " g";
            return "0 g";
        }
    }

    public class XTextStyle
    {
        public bool Bold { get; set; }
    }

    // A rectangle held in points and shown in the owning document's units; origin at the bottom left.
    public class XRect
    {
        private readonly Doc doc;
        internal double L, B, R, T;

        public XRect() { }
        internal XRect(Doc doc) { this.doc = doc; }

        private double S { get { return doc == null ? 1.0 : doc.UnitScale; } }

        public double Left { get { return L / S; } set { L = value * S; } }
        public double Bottom { get { return B / S; } set { B = value * S; } }
        public double Right { get { return R / S; } set { R = value * S; } }
        public double Top { get { return T / S; } set { T = value * S; } }
        public double Width { get { return (R - L) / S; } set { R = L + value * S; } }
        public double Height { get { return (T - B) / S; } set { T = B + value * S; } }

        public void SetRect(double x, double y, double width, double height)
        {
            L = x * S; B = y * S; R = (x + width) * S; T = (y + height) * S;
        }

        // "left bottom right top" in the document's units, or a paper name (A4, A3, A5, Letter, Legal).
        public string String
        {
            get { return ToString(); }
            set
            {
                string v = (value ?? "").Trim();
                double[] paper = Paper(v);
                if (paper != null) { L = 0; B = 0; R = paper[0]; T = paper[1]; return; }
                double[] n = v.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();
                if (n.Length != 4) throw new ArgumentException("Unable to parse rectangle '" + value + "'");
                L = n[0] * S; B = n[1] * S; R = n[2] * S; T = n[3] * S;
            }
        }

        /// <summary>
        /// Only these five paper names are known. Any other name falls through to the number parse
        /// and throws, whereas ABCpdf knows many more paper sizes.
        /// </summary>
        private static double[] Paper(string name)
        {
            switch (name.ToUpperInvariant())
            {
                case "A3": return new[] { 842.0, 1191.0 };
                case "A4": return new[] { 595.0, 842.0 };
                case "A5": return new[] { 420.0, 595.0 };
                case "LETTER": return new[] { 612.0, 792.0 };
                case "LEGAL": return new[] { 612.0, 1008.0 };
                default: return null;
            }
        }

        public override string ToString()
        {
            return Doc.N(Left) + " " + Doc.N(Bottom) + " " + Doc.N(Right) + " " + Doc.N(Top);
        }
    }

    public class XTransform
    {
        // PDF matrix a b c d e f, applied to what is drawn after it is set.
        internal double[] M = { 1, 0, 0, 1, 0, 0 };

        private void Concat(double a, double b, double c, double d, double e, double f)
        {
            double[] m = M;
            M = new[] { m[0] * a + m[1] * c, m[0] * b + m[1] * d, m[2] * a + m[3] * c, m[2] * b + m[3] * d,
                        m[4] * a + m[5] * c + e, m[4] * b + m[5] * d + f };
        }

        public void Rotate(double angle, double x, double y)
        {
            double r = angle * Math.PI / 180, cos = Math.Cos(r), sin = Math.Sin(r);
            Concat(1, 0, 0, 1, -x, -y);
            Concat(cos, sin, -sin, cos, 0, 0);
            Concat(1, 0, 0, 1, x, y);
        }

        public void Translate(double x, double y)
        {
            Concat(1, 0, 0, 1, x, y);
        }

        public void Reset() { M = new double[] { 1, 0, 0, 1, 0, 0 }; }
    }

    public class XHtmlOptions
    {
        /// <summary>
        /// All of these settings are stored but never read. AddImageHtml makes no links, tags or
        /// script results from them, unlike ABCpdf.
        /// </summary>
        public bool DoMarkup { get; set; }
        public bool AddLinks { get; set; }
        public bool FontEmbed { get; set; }
        public bool UseScript { get; set; }
        public bool TargetLinks { get; set; }
        public bool AddTags { get; set; }
        public int ImageQuality { get; set; }
        public EngineType Engine { get; set; }
        public MediaType Media { get; set; }

        // Tag positions come from an HTML renderer, which the stand-in does not have.
        public string[] GetTagIDs(int id) { return new string[0]; }
        public XRect[] GetTagRects(int id) { return new XRect[0]; }
    }

    public class Doc : IDisposable
    {
        private class Block
        {
            public double X, Y, Size; public bool Bold; public string Fill; public double[] Matrix; public List<string> Lines;
            public double[] Align; // hpos, vpos, rect width, rect height (points) for AddText
        }
        private class PageData
        {
            public int Id; public double[] Media; public List<Block> Blocks = new List<Block>();
            public Dictionary<string, string> Info = new Dictionary<string, string>();
        }

        private const double HtmlSize = 10, Leading = 1.2;
        private const int RootId = 1, PagesId = 2;
        private List<PageData> pages = new List<PageData>();
        private Dictionary<int, List<string>> chains = new Dictionary<int, List<string>>();
        private Dictionary<string, string> pagesInfo = new Dictionary<string, string>();
        private Dictionary<int, string> fonts = new Dictionary<int, string>();
        private int nextId = 3;
        private int current; // index into pages, -1 for none
        private UnitType units = UnitType.Point;

        public Doc()
        {
            MediaBox = new XRect(this);
            Rect = new XRect(this);
            MediaBox.String = "A4";
            Rect.String = "A4";
            HtmlOptions = new XHtmlOptions();
            Transform = new XTransform();
            TextStyle = new XTextStyle();
            Color = new XColor();
            FontSize = HtmlSize;
            current = -1;
        }

        internal static string N(double v) { return Math.Round(v, 3).ToString(CultureInfo.InvariantCulture); }

        internal double UnitScale
        {
            get
            {
                switch (units)
                {
                    case UnitType.Millimeter: return 72 / 25.4;
                    case UnitType.Centimeter: return 72 / 2.54;
                    case UnitType.Inch: return 72;
                    default: return 1;
                }
            }
        }

        public UnitType Units { get { return units; } set { units = value; } }
        public XRect MediaBox { get; private set; }
        public XRect Rect { get; private set; }
        public XHtmlOptions HtmlOptions { get; private set; }
        public XTransform Transform { get; private set; }
        public XTextStyle TextStyle { get; private set; }
        public XColor Color { get; private set; }
        /// <summary>
        /// Font only stores the number. Content always draws with Helvetica, or Helvetica-Bold when
        /// TextStyle.Bold is set, so a font from AddFont never shows, whereas ABCpdf draws AddText
        /// in the font whose ID is set here.
        /// </summary>
        public int Font { get; set; }
        public double FontSize { get; set; }
        public double HPos { get; set; }
        public double VPos { get; set; }
        public int Root { get { return RootId; } }
        public int PageCount { get { return pages.Count; } }

        // The current page's id.
        public int Page
        {
            get { return current < 0 ? 0 : pages[current].Id; }
            set { int i = pages.FindIndex(p => p.Id == value); if (i >= 0) current = i; }
        }

        // The current page's number, 1 for the first.
        public int PageNumber
        {
            get { return current + 1; }
            set { if (value >= 1 && value <= pages.Count) current = value - 1; }
        }

        public int AddPage()
        {
            PageData p = new PageData { Id = nextId++, Media = new[] { MediaBox.L, MediaBox.B, MediaBox.R, MediaBox.T } };
            pages.Add(p);
            if (current < 0) current = 0;
            return p.Id;
        }

        private PageData CurrentPage()
        {
            if (current < 0) AddPage();
            return pages[current];
        }

        public int AddFont(string name)
        {
            int id = nextId++;
            fonts[id] = name;
            return id;
        }

        // The text of the HTML, wrapped into the current rectangle of the current page; the id names what is left.
        public int AddImageHtml(string html)
        {
            return Place(Wrap(HtmlToText(html)));
        }


        public bool Chainable(int id)
        {
            List<string> rest;
            return chains.TryGetValue(id, out rest) && rest.Count > 0;
        }

        public int AddImageToChain(int id)
        {
            List<string> rest;
            if (!chains.TryGetValue(id, out rest)) throw new ArgumentException("No chain with ID " + id);
            chains.Remove(id);
            return Place(rest);
        }

        private int Place(List<string> lines)
        {
            PageData page = CurrentPage();
            double lead = HtmlSize * Leading;
            // Lines are placed by the rectangle's height over a 12-point leading: an A4 rectangle
            // of 842 points takes floor(842 / 12) = 70 lines, and the rest go to the chain. At
            // least one line is placed even where the rectangle is too short for one.
            int fit = Math.Max(1, (int)Math.Floor((Rect.T - Rect.B) / lead));
            List<string> here = lines.Take(fit).ToList();
            if (here.Count > 0)
                page.Blocks.Add(new Block { X = Rect.L, Y = Rect.T - HtmlSize, Size = HtmlSize, Fill = "0 g",
                                            Matrix = (double[])Transform.M.Clone(), Lines = here });
            int id = nextId++;
            chains[id] = lines.Skip(fit).ToList();
            return id;
        }

        private List<string> Wrap(string text)
        {
            // ABCpdf lays out HTML with a browser engine. Here each character counts as half the
            // font size wide, so an A4 rectangle of 595 points gives 595 / 5 = 119 characters a
            // line, and a longer word is cut.
            int perLine = Math.Max(10, (int)((Rect.R - Rect.L) / (HtmlSize * 0.5)));
            List<string> result = new List<string>();
            foreach (string para in text.Split('\n'))
            {
                string line = "";
                foreach (string word in para.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string w = word;
                    while (w.Length > perLine) { if (line.Length > 0) { result.Add(line); line = ""; } result.Add(w.Substring(0, perLine)); w = w.Substring(perLine); }
                    if (line.Length > 0 && line.Length + 1 + w.Length > perLine) { result.Add(line); line = ""; }
                    line = line.Length == 0 ? w : line + " " + w;
                }
                result.Add(line);
            }
            while (result.Count > 0 && result[result.Count - 1].Length == 0) result.RemoveAt(result.Count - 1);
            return result;
        }

        private static string HtmlToText(string html)
        {
            string s = html ?? "";
            s = Regex.Replace(s, @"<!--.*?-->", "", RegexOptions.Singleline);
            s = Regex.Replace(s, @"<(script|style|head)\b.*?</\1\s*>", "", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"\s+", " ");
            s = Regex.Replace(s, @"<(br|/p|/div|/tr|/h[1-6]|/li|/table|p|div|tr|li|h[1-6])\b[^>]*>", "\n", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"</t[dh]\s*>", " ", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"<[^>]*>", "");
            s = WebUtility.HtmlDecode(s).Replace('\u00a0', ' ');
            s = Regex.Replace(s, @" *\n *", "\n");
            s = Regex.Replace(s, @"\n{3,}", "\n\n");
            return s.Trim();
        }

        // Text in the current rectangle, placed by HPos and VPos (0 left/bottom .. 1 right/top).
        public int AddText(string text)
        {
            // Unlike ABCpdf, which wraps the text to the width of Rect, lines here break only at
            // line feeds, and a long line runs past the rectangle.
            PageData page = CurrentPage();
            page.Blocks.Add(new Block { X = Rect.L, Y = Rect.B, Size = FontSize, Bold = TextStyle.Bold, Fill = Color.PdfFill(),
                                        Matrix = (double[])Transform.M.Clone(), Lines = (text ?? "").Replace("\r", "").Split('\n').ToList(),
                                        Align = new[] { HPos, VPos, Rect.R - Rect.L, Rect.T - Rect.B } });
            return nextId++;
        }

        // The text on the current page.
        public string GetText(string type)
        {
            // The type argument is ignored. Whatever format ABCpdf would give for it, this returns
            // the placed lines joined by line feeds, AddText lines included.
            if (current < 0) return "";
            return string.Join("\n", pages[current].Blocks.SelectMany(b => b.Lines));
        }

        public void Delete(int id)
        {
            // Only a page or a chain is removed by its ID. An ID from AddText or AddFont is
            // ignored, whereas ABCpdf deletes any object.
            int i = pages.FindIndex(p => p.Id == id);
            if (i < 0) { chains.Remove(id); return; }
            pages.RemoveAt(i);
            if (current >= pages.Count) current = pages.Count - 1;
        }

        // Layers are not kept apart here: nothing to merge.
        public void Flatten() { }

        public int GetInfoInt(int id, string type)
        {
            // Only the root's Pages entry is known. Any other object or key gives 0, where ABCpdf
            // reads the value from the object.
            if (id == RootId && type.TrimStart('/') == "Pages") return PagesId;
            return 0;
        }

        public void SetInfo(int id, string type, string value)
        {
            string key = type.TrimStart('/');
            // Values go into the dictionary as raw PDF syntax. Only the Pages object and pages
            // take them; any other ID, the root's included, throws, where ABCpdf sets entries on
            // any object.
            if (id == PagesId) { pagesInfo[key] = value; return; }
            PageData p = pages.FirstOrDefault(x => x.Id == id);
            if (p == null) throw new ArgumentException("No object with ID " + id);
            p.Info[key] = value;
        }

        public void Clear()
        {
            pages.Clear(); chains.Clear(); pagesInfo.Clear(); fonts.Clear();
            current = -1; nextId = 3;
            Transform.Reset();
        }

        public void Save(string path)
        {
            File.WriteAllBytes(path, GetData());
        }


        public void Dispose() { Clear(); }

        private static string Escape(string s)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in s)
            {
                // Characters above 255 become '?' and control characters become spaces, since only
                // unembedded standard fonts are written. ABCpdf can show such text through an
                // embedded font.
                if (c == '(' || c == ')' || c == '\\') sb.Append('\\').Append(c);
                else if (c < 32) sb.Append(' ');
                else if (c < 256) sb.Append(c);
                else sb.Append('?');
            }
            return sb.ToString();
        }

        private static string Content(PageData page)
        {
            StringBuilder sb = new StringBuilder();
            foreach (Block b in page.Blocks)
            {
                double[] m = b.Matrix;
                sb.Append("q ").Append(string.Join(" ", m.Select(N))).Append(" cm\n");
                sb.Append(b.Fill).Append("\nBT /").Append(b.Bold ? "F2 " : "F1 ").Append(N(b.Size)).Append(" Tf\n");
                double lead = b.Size * Leading;
                double y = b.Y;
                if (b.Align != null) y = b.Y + b.Align[3] * b.Align[1] + (b.Lines.Count * lead - b.Size) * (1 - b.Align[1]) - b.Size * b.Align[1];
                foreach (string line in b.Lines)
                {
                    double x = b.X;
                    if (b.Align != null) x += (b.Align[2] - line.Length * b.Size * 0.5) * b.Align[0];
                    sb.Append("1 0 0 1 ").Append(N(x)).Append(' ').Append(N(y)).Append(" Tm (").Append(Escape(line)).Append(") Tj\n");
                    y -= lead;
                }
                sb.Append("ET Q\n");
            }
            return sb.ToString();
        }

        public byte[] GetData()
        {
            Encoding latin1 = Encoding.GetEncoding("iso-8859-1");
            MemoryStream ms = new MemoryStream();
            List<long> offsets = new List<long>();
            Action<string> write = s => { byte[] b = latin1.GetBytes(s); ms.Write(b, 0, b.Length); };
            Action<int, string> obj = (n, body) => { while (offsets.Count < n) offsets.Add(0); offsets[n - 1] = ms.Position; write(n + " 0 obj\n" + body + "\nendobj\n"); };
            write("%PDF-1.4\n%\u00e2\u00e3\u00cf\u00d3\n");
            if (pages.Count == 0) AddPage();
            int first = 5; // 1 catalog, 2 pages, 3 Helvetica, 4 Helvetica-Bold, then page and content pairs
            obj(1, "<< /Type /Catalog /Pages 2 0 R >>");
            string kids = string.Join(" ", pages.Select((p, i) => (first + 2 * i) + " 0 R"));
            obj(2, "<< /Type /Pages /Kids [" + kids + "] /Count " + pages.Count
                   + string.Concat(pagesInfo.Select(kv => " /" + kv.Key + " " + kv.Value)) + " >>");
            obj(3, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            obj(4, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pages.Count; i++)
            {
                PageData p = pages[i];
                int n = first + 2 * i;
                obj(n, "<< /Type /Page /Parent 2 0 R /MediaBox [" + string.Join(" ", p.Media.Select(N)) + "]"
                       + " /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents " + (n + 1) + " 0 R"
                       + string.Concat(p.Info.Select(kv => " /" + kv.Key + " " + kv.Value)) + " >>");
                string content = Content(p);
                obj(n + 1, "<< /Length " + latin1.GetByteCount(content) + " >>\nstream\n" + content + "endstream");
            }
            long xref = ms.Position;
            StringBuilder sb = new StringBuilder();
            sb.Append("xref\n0 ").Append(offsets.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (long o in offsets) sb.Append(o.ToString("D10")).Append(" 00000 n \n");
            sb.Append("trailer\n<< /Size ").Append(offsets.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            write(sb.ToString());
            return ms.ToArray();
        }
    }
}

namespace WebSupergoo.ABCpdf8.Objects
{
    // Imported by a caller that uses nothing from it.
    internal static class NamespaceHolder { }
}
