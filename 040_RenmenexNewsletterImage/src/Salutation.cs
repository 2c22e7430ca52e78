/*
 * Draws a line of text onto a filled background and returns it as PNG bytes, following a
 * SalutationDto built by Image. Generate picks the font through GetFontFamily and places the text
 * in a rectangle shrunk by whichever margin is set. GetImageBytes then saves the bitmap.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Web;

namespace Renmenex.NewsletterImage
{
    public class Salutation
    {
        private SalutationDto _dto;
        private readonly ImageFormat _format = ImageFormat.Png;

        public Salutation(SalutationDto dto)
        {
            _dto = dto;
        }

        /// <summary>
        /// A left margin moves and narrows the text area, while a right margin only narrows it; the
        /// left margin wins if both are set. For example, Width 300 with MarginLeft 20 gives x 20
        /// and width 280.
        /// </summary>
        private RectangleF CreateRectangleF()
        {
            if (_dto.MarginLeft > 0)
            {
                return new RectangleF(_dto.MarginLeft, 0, _dto.Width - _dto.MarginLeft, _dto.Height);
            }
            if (_dto.MarginRight > 0)
            {
                return new RectangleF(0, 0, _dto.Width - _dto.MarginRight, _dto.Height);
            }
            return new RectangleF(0, 0, _dto.Width, _dto.Height);
            
        }

        private Bitmap Generate()
        {
            var result = new Bitmap(_dto.Width, _dto.Height);
            var graphics = Graphics.FromImage(result);
            var background = new SolidBrush(_dto.BackgroundColor);
            graphics.FillRectangle(background, 0, 0, _dto.Width, _dto.Height);

            FontFamily fontFamily = GetFontFamily();

            var font = new Font(fontFamily, _dto.FontSize, FontStyle.Regular);
            graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            var rectangle = CreateRectangleF();
            var brush = new SolidBrush(_dto.FontColor);

            // GenericTypographic drops the default padding GDI+ adds around text, so the alignment
            // settings place the text against the rectangle's edges.
            var format = StringFormat.GenericTypographic;

            format.Alignment = _dto.TextAlignment;
            format.LineAlignment = _dto.VerticalAlignment;

            graphics.DrawString(_dto.Text, font, brush, rectangle, format);

            return result;
        }

        /// <summary>
        /// A family name that cannot be resolved makes the FontFamily constructor throw, and
        /// control falls through to GetPrivateFont.
        /// </summary>
        private FontFamily GetFontFamily()
        {
            try 
            { 
                return new FontFamily(_dto.FontFamily); 
            }
            catch 
            { 
                return GetPrivateFont(); 
            }

        }

        /// <summary>
        /// Tries a font file at a fixed Windows path. If loading fails, it returns the first
        /// installed family that offers a Regular style, or the first installed family when none
        /// does.
        /// </summary>
        private System.Drawing.FontFamily GetPrivateFont()
        {
            var fontFamily = System.Drawing.FontFamily.Families[0];

            try
            {
                string file = @"C:\Windows\Fonts\akzidenzgroteskregular.ttf";

                var privateFonts = new PrivateFontCollection();
                privateFonts.AddFontFile(file);

                return privateFonts.Families[0];
            }
            catch
            {
                foreach (var fFamily in FontFamily.Families)
                {
                    if (fFamily.IsStyleAvailable(FontStyle.Regular))
                    {
                        fontFamily = fFamily;
                        break;
                    }
                }
            }

            return fontFamily;
        }

        public byte[] GetImageBytes()
        {
            byte[] result;
            using (var bitmap = Generate())
            {
                using (var mStream = new MemoryStream())
                {
                    bitmap.Save(mStream, _format);
                    result = mStream.ToArray();
                }
            }
            return result;
        }
    }
}
