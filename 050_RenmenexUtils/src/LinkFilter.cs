using System;
using System.Linq;
using System.Text;
using System.IO;

namespace Renmenex.Utils
{
    /// <summary>
    /// Stream that rewrites mailto addresses in each written chunk before passing it on to the
    /// sink.
    /// </summary>
    public class LinkFilter : Stream
    {
        private Stream _sink;
        private long _position;

        public LinkFilter(Stream sink)
        {
            _sink = sink;
        }

        public override bool CanRead
        {
            get { return true; }
        }

        public override bool CanSeek
        {
            get { return true; }
        }

        public override bool CanWrite
        {
            get { return true; }
        }

        public override long Length
        {
            get { return 0; }
        }

        public override long Position
        {
            get
            {
                // Position only keeps the value it was last given. Write and Read never advance
                // it, and Length is always 0.
                return _position;
            }
            set
            {
                _position = value;
            }
        }

        /// <summary>
        /// Seek, SetLength, Read, Flush and Close all go straight to the sink, so the filter never
        /// buffers anything itself.
        /// </summary>
        public override long Seek(long offset, System.IO.SeekOrigin direction)
        {
            return _sink.Seek(offset, direction);
        }

        public override void SetLength(long length)
        {
            _sink.SetLength(length);
        }

        public override void Close()
        {
            _sink.Close();
        }

        public override void Flush()
        {
            _sink.Flush();
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            return _sink.Read(buffer, offset, count);
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            // Each call is filtered on its own, so a mailto link split across two writes is not
            // rewritten, and a chunk that ends inside a multi-byte UTF-8 character is decoded
            // lossily.
            byte[] data = new byte[count];
            Buffer.BlockCopy(buffer, offset, data, 0, count);
            string html = Encoding.UTF8.GetString(data);

            try
            {
                //We need to forward until we have reached the body tag, otherwise we will get a lot of incorrect links.
                //The head tag can contain links to javascript and stylsheets that we want to remain unchanged.
                int index = html.IndexOf("<body");
                // Without a body tag, the search starts at offset 0, so links in the head are
                // rewritten too.
                if (index == -1)
                {
                    //We could not find the body-tag, we match links from the begining of the html instead
                    index = 0;
                }

                //Extraxt all mailto links
                int mailchr = html.IndexOf("mailto:", index, StringComparison.CurrentCultureIgnoreCase);
                // Each search restarts one character past the previous match in the rewritten
                // string. A link that cannot be fully parsed throws and falls through to the
                // catch.
                while (mailchr > -1)
                {
                    //Get the complete mail link element
                    //Extract mail 
                    string mail = html.Substring(mailchr, html.IndexOf("\"", mailchr) - mailchr);
                    //Extract any text used as link
                    string text = html.Substring(html.IndexOf(">", mailchr) + 1);
                    //Chop of any spaces after the mail link element
                    text = text.Substring(0, text.IndexOf("<")).Trim();

                    //Find beginning of element
                    int linkstart = html.Substring(0, mailchr).LastIndexOf("<");

                    //Extract the element containing the mail link (it can be spread out on several rows
                    int linkend = html.IndexOf(">", linkstart);
                    //Find closing tag
                    linkend = html.IndexOf(">", linkend + 1);

                    //Extract element with mail
                    string element = html.Substring(linkstart, linkend - linkstart);

                    //Replace link for element
                    string newelement = element;

                    //Replace mail-link (mailto:....@sample.com) with a modified version that doesn't include the mail-address or the mailto-tag
                    //Creates a modified version of email so sentit is still identifyable
                    string newmail = mail.Replace(".", "__").Replace("@", "--").Replace("mailto:", "");
                    //Reverse string
                    char[] chars = newmail.ToCharArray();
                    Array.Reverse(chars);
                    newmail = new string(chars);

                    // The "L_" prefix marks the result as a scrambled token.
                    newmail = "L_" + newmail;

                    //Replace text inside link if there is a text linking directly to the mail and nothing else
                    string newtext = text;
                    if (("mailto:" + text).Trim() == mail)
                        newtext = newmail;

                    //Handle the special case where the mail is found inside the title-tag. This mostly happens when using the banner-tool
                    //Find title attribute if it exists
                    if (element.IndexOf("title=") > -1)
                    {
                        //Extract content of title attribure
                        string title = element.Substring(element.IndexOf("title=") + 7);
                        // The offset of 7 past "title=" assumes the value is in double quotes.
                        title = title.Substring(0, title.IndexOf("\""));

                        //Test if title-attribute including email when preceeded with mailto is the same as the mail address we are checking aginst
                        if (("mailto:" + title).Trim() == mail)
                        {
                            //Replace title attribute with a modified version with a modified mail address (see above)
                            newelement = newelement.Replace("title=\"" + title, "title=\"" + newmail);
                        }
                    }

                    //Do the actual replacements
                    newelement = newelement.Replace(mail, newmail);
                    if (text.Length > 0)
                        newelement = newelement.Replace(text, newtext);
                    // Replace changes every copy of the element in the page, not only this one.
                    html = html.Replace(element, newelement);

                    //Move past the current mail-link
                    mailchr = html.IndexOf("mailto:", mailchr + 1, StringComparison.CurrentCultureIgnoreCase);
                }

                // The rewritten page is re-encoded, so its byte length can differ from count.
                data = Encoding.UTF8.GetBytes(html);
                
                _sink.Write(data, 0, data.Length);
            }
            catch (Exception)
            {
                // On any failure the copy taken before the loop is written, so the caller's bytes
                // reach the sink unchanged.
                _sink.Write(data, 0, data.Length);
            }
        }

        public static void Main()
        {
        }
    }
}
