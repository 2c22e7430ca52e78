namespace Renmenex.Product
{
    /// <summary>
    /// Switch and language-variant codes shared by the product classes; they are public static
    /// fields, so any caller can reassign them at run time.
    /// </summary>
    public class Setting
    {
        //Methoden zu einem Produkt
        public static int PRODUCT_SWITCH = 1;
        public static int ACCESSORIES_SWITCH = 2;

        //Sprachvarianten:
        //alle Inhalte identisch
        public static int LANGUAGE_ONLY = 1;
        //Beschreibung identisch, Bilder unterschiedlich
        public static int LANGUAGE_IDENTICAL = 2;
        //Bilder identisch, Beschreibung unterschiedlich
        public static int LANGUAGE_TEXT_DIFFERENT_IMAGE_IDENTICAL = 3;
        //nichts identisch
        public static int LANGUAGE_TEXT_IMAGE_DIFFERENT = 4;
    }
}
