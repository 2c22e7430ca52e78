/*
 * Holds one column mapping: two strings, empty by default, and an Identifier flag that starts
 * false.
 */
namespace Renmenex.ContentUpdate
{
    public class ColumnInfo
    {
        public string SpalteXLS = "";
        public string ContactValue = "";
        public bool Identifier = false;
    }
}
