/*
 * Query parameter names, the configuration key name and fixed values shared by the handlers and
 * renderers.
 */
namespace Renmenex.NewsletterImage
{
    /// <summary>
    /// This class contains only constants to avoid magic strings and to keep centralized apstrophes
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// "fm" also acts as the switch for the barcode renderer when its value is "barcode".
        /// </summary>
        public const string FontFamily = "fm";
        public const string FontSize = "fs";
        public const string FontColor = "fc";

        public const string BackgroundColor = "bc";
        public const string Width = "w";
        public const string Height = "h";
        public const string Text = "t";

        public const string TextAlignment = "ta";
        public const string VerticalAlignment = "va";
        public const string Code = "code";

        public const string Preview = "preview";
        public const string Margin = "ma";

        public const string UpperCase = "up";
        public const string PaddingLeft = "pl";
        public const string PaddingTop = "pt";
        /// <summary>
        /// This is the name of the appSettings entry that holds the encryption key, not the key
        /// itself.
        /// </summary>
        public const string EncryptionKey = "PublicKeyBarcode";

        /// <summary>
        /// Matches the PNG format that both renderers save.
        /// </summary>
        public const string ContentType = "image/png";

        public const string DefaultBarcode = "Ë,,,,,Ì";
        public const string DefaultBarcodeOriginal = "1111111111";


        /// <summary>
        /// Start and stop character codes that Interleaved2of5 wraps around the encoded digit
        /// pairs.
        /// </summary>
        public const int ASCII_START_I2OF5 = 203;
        public const int ASCII_STOP_I2OF5 = 204;
    }
}
