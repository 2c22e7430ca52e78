namespace Renmenex.Helper
{
    /// <summary>
    /// Định dạng của nhãn
    /// </summary>
    public struct LabelStructure
    {
        /// <summary>
        /// Nội dung nhãn
        /// </summary>
        public string Text;

        /// <summary>
        /// Có đã định dạng hay chưa
        /// </summary>
        public bool Formatted;

        public LabelStructure(string text, bool formatted)
        {
            this.Text = text;
            this.Formatted = formatted;
        }
    }
}
