/*
 * Settings for one salutation image, filled by Image.GenerateSalutation; MarginLeft and
 * MarginRight are set by SetMargins, which leaves at most one of them non-zero.
 */
using System.Drawing;

namespace Renmenex.NewsletterImage
{
    public class SalutationDto
    {
        public string FontFamily { get; set; }
        public int FontSize { get; set; }
        public Color FontColor { get; set; }
        public Color BackgroundColor { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public string Text { get; set; }
        public StringAlignment VerticalAlignment { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
    }
}
