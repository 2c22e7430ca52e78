/*
 * Settings for one barcode image, filled by Image.GenerateBarCode; Barcode's constructor replaces
 * Text on this same object with its encoded form.
 */
using System.Drawing;

namespace Renmenex.NewsletterImage
{
    public class BarcodeDto
    {
        public int FontSize { get; set; }
        public Color FontColor { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public string Text { get; set; }
        public StringAlignment VerticalAlignment { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingLeft { get; set; }
        public bool Preview { get; set; }
    }
}
