/*
 * Decrypted Export access token holding the expected host and timestamp.
 */
using System;

namespace Renmenex.ContentProperty.Web.Controllers
{
    public class ExportSecureDto
    {
        public string Host { get; set; }

        public DateTime Timestamp { get; set; }
    }
}
