/*
 * Value type that pairs a contact id and a version string with a Contact.ModificationType.
 */
namespace Renmenex.Contact
{
    public struct ModificationVersion
    {
        public string ContactId;
        public Renmenex.Contact.Contact.ModificationType Type;
        public string Version;
    }
}
