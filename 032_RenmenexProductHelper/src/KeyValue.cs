namespace Renmenex.Product.Helper
{
    /// <summary>A key with its text, as the order forms post them (e.g. Participant[Key], Participant[Value]).</summary>
    public class KeyValue
    {
        public string Key;
        public string Value;

        public KeyValue(string key, string value)
        {
            Key = key;
            Value = value;
        }
    }
}
