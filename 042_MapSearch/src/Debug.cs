/*
 * Writes diagnostic text into a TextBox according to a level held per instance. At the Retail
 * level it hides the box. At Detail it appends, and at Normal it replaces the text under a level
 * header. The constructor fixes the level, and WriteDebugInfo reads it on every call. GetEnumDesc
 * turns a level into its Description text for that header.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Web.UI.WebControls;

namespace MapSearch
{
    public class Debug
    {
        #region Constructor
        // ------------------------------------------------------------------
        public Debug(TextBox textBox)
        {
            // 3-> set Debug Level to detail
            mDebugLevel = (int)DebugLevel.Detail;

            // At the Retail level the output box is hidden as soon as the object is created.
            if (((int)DebugLevel.Retail) == mDebugLevel)
                textBox.Visible = false;
        }
        #endregion constructor

        #region Methods
        //--------------------------------------------------------------------
        public static string GetEnumDesc(Enum e)
        {
            // Finds the enum member by name through reflection and returns the text of its first
            // DescriptionAttribute, or the plain member name when none is attached.
            FieldInfo fi = e.GetType().GetField(e.ToString());

            DescriptionAttribute[] attributes = (DescriptionAttribute[]) fi.GetCustomAttributes(typeof(DescriptionAttribute), false);

            return (attributes.Length > 0) ? attributes[0].Description : e.ToString();
        }
        //--------------------------------------------------------------------
        public void WriteDebugInfo(TextBox textBox, string DebugInfo)
        {
            if (((int)DebugLevel.Retail) == mDebugLevel)
                return;

            // Turns simple HTML into plain text for the TextBox; for example "a<br><b>b</b>"
            // becomes "a\nb".
            DebugInfo = DebugInfo.Replace("<br>", "\n");
            DebugInfo = DebugInfo.Replace("<b>", "");
            DebugInfo = DebugInfo.Replace("</b>", "");
            // Normal overwrites the box with the level description, a blank line and this message.
            // Detail keeps the earlier text and appends the message plus a blank line, so messages
            // accumulate.
            if (((int)DebugLevel.Normal) == mDebugLevel)
                textBox.Text = GetEnumDesc((DebugLevel)mDebugLevel) + "\n\n" + DebugInfo;
            else
                if( ((int)DebugLevel.Detail) == mDebugLevel )
                    textBox.Text = textBox.Text + DebugInfo + "\n\n";
        }
        //--------------------------------------------------------------------
        #endregion

        #region Declaration
        //--------------------------------------------------------------------
        private int mDebugLevel;
        //--------------------------------------------------------------------
        private enum DebugLevel
        {
            [Description("No Debuglevel is set. Ready for use.")]
            Retail = 1,
            [Description("Normal Debuglevel is set. Basic information will be written.")]
            Normal = 2,
            [Description("Detailed Debuglevel is set. More explicid information will be written.")]
            Detail = 3
        }
        //-------------------------------------------------------------------
        #endregion
    }
}
