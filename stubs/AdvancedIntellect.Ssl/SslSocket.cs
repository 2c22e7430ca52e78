// Stand-in for AdvancedIntellect.Ssl (the SSL add-on of the aspNetEmail component), which no registry serves.
// The callers only create one and hand it to EmailMessage.LoadSslSocket; the stand-in EmailMessage then sends
// over SMTP with TLS (System.Net.Mail's EnableSsl), which does the encryption.
namespace AdvancedIntellect.Ssl
{
    public class SslSocket
    {
    }
}
