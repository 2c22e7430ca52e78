/*
 * Renders barcode text as a PNG byte array. The constructor encodes the DTO's text in place with
 * Security.Interleaved2of5, Generate paints it in a font embedded in the assembly, and
 * GetImageBytes saves the bitmap. The font family is loaded once and held in static fields shared
 * by every instance, so later renders reuse it.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Web;

namespace Renmenex.NewsletterImage
{
    public class Barcode
    {
        /// <summary>
        /// This is the caller's DTO object, and the constructor overwrites its Text.
        /// </summary>
        private readonly BarcodeDto _dto;
        /// <summary>
        /// Static cache filled by the first GetFontFamily call; once it is set, every later call in
        /// any Barcode instance returns it directly.
        /// </summary>
        private static FontFamily _fontFamily;
        private static PrivateFontCollection _privateFonts;
        private static System.IntPtr _fontMemPointer;
        /// <summary>
        /// Manifest resource name of the embedded font. If no resource has this name, GetFontFamily
        /// falls back to the first installed family.
        /// </summary>
        private readonly string _trueTypeFont = "Renmenex.NewsletterImage.idautomationshi25m.ttf";

        private readonly Color _background = Color.White;
        private readonly ImageFormat _format = ImageFormat.Png;

        public Barcode(BarcodeDto dto)
        {
            _dto = dto;
            // From here on Text holds the encoded form with start and stop characters, so the
            // comparison in Generate sees encoded text.
            _dto.Text = Security.Interleaved2of5(_dto.Text);
        }

        private Bitmap Generate()
        {
            var result = new Bitmap(_dto.Width, _dto.Height);
            var graphics = Graphics.FromImage(result);
            var background = new SolidBrush(_background);
            graphics.FillRectangle(background, 0, 0, _dto.Width, _dto.Height);

            FontFamily fontFamily = GetFontFamily();
            var font = new Font(fontFamily, _dto.FontSize, FontStyle.Regular);
            graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            
            // Padding moves the rectangle's origin but keeps its full size, so the rectangle
            // overhangs the image. For example, Width 300 with PaddingLeft 10 spans x 10 to 310,
            // which shifts centered text 5 pixels right.
            var rectangle = new RectangleF(_dto.PaddingLeft, _dto.PaddingTop, _dto.Width, _dto.Height);
            var brush = new SolidBrush(_dto.FontColor);
            var format = new StringFormat
            {
                Alignment = _dto.TextAlignment,
                LineAlignment = _dto.VerticalAlignment
            };

            // Without this check the result wasn't looking as it should be like
            if (!_dto.Preview)
            {
                // Outside preview, text equal to DefaultBarcode is not drawn, which leaves a plain
                // white image of the requested size.
                if (_dto.Text != Constants.DefaultBarcode)
                    graphics.DrawString(_dto.Text, font, brush, rectangle, format);
            }
            else
                graphics.DrawString(_dto.Text, font, brush, rectangle, format);

            return result;
        }

        private FontFamily GetFontFamily()
        {
            if (_fontFamily != null) return _fontFamily;
            using (Stream fontStream = GetType().Assembly.GetManifestResourceStream(_trueTypeFont))
            {
                if (fontStream == null)
                {
                    _fontFamily = FontFamily.Families[0];
                }
                else
                {
                    var privateFonts = new System.Drawing.Text.PrivateFontCollection();
                    _privateFonts = privateFonts;

                    // The unmanaged buffer is the size of the resource stream; the bytes are
                    // copied into it and then handed to AddMemoryFont.
                    var fontMemPointer = Marshal.AllocCoTaskMem((int)fontStream.Length);

                    var fontArray = new byte[fontStream.Length];
                    fontStream.Read(fontArray, 0, (int)fontStream.Length);

                    Marshal.Copy(fontArray, 0, fontMemPointer, (int)fontStream.Length);
                    privateFonts.AddMemoryFont(fontMemPointer, (int)fontStream.Length);
                    // The pointer is kept in a static field alongside the collection so both stay
                    // reachable after this method returns.
                    _fontMemPointer = fontMemPointer;

                    _fontFamily = privateFonts.Families[0];
                }
            }
            return _fontFamily;
        }

        /// <summary>
        /// Calls Generate, then saves the result as PNG; the bitmap is disposed once the bytes are
        /// copied out.
        /// </summary>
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
