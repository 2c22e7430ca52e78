/*
 * Plain data holder pairing an account-name string with an integer Id.
 */
namespace Renmenex.ContentProperty.Services
{
    public class AdDataPair
    {
        public string sAMAccountName;
        public int Id { get; set; }
    }
}
