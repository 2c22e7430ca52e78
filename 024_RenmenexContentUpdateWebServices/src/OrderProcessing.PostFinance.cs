// Stand-in for the card-payment provider (PostFinance), a billing service that can't be had here.
// It answers unpaid: no return call of the provider counts as verified, so SaveOrderHandler never marks an order paid,
// unless a test's own call has set ProviderAnswersPaid. The signature handed to the client's payment form is the
// SHA (ShopSettings.postfinance_sha_method) of the form's values and the key ShopSettings.postfinance_sha_in.
using System;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using Renmenex.Shop;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    public static partial class OrderProcessing
    {
        /// <summary>what the stand-in answers for the provider's return call; only a test sets it</summary>
        public static bool ProviderAnswersPaid { get; set; }

        public static bool VerifyPostFinanceParameters(string acceptance, string amount, string brand, string cardNo, string currency,
            string ncError, string orderID, string payId, string pm, string status, string shasign)
        {
            return ProviderAnswersPaid;
        }

        public static string ComputeHashForPostFinance(SaveOrderDTO dto)
        {
            string key = ShopSettings.postfinance_sha_in;
            string[,] values =
            {
                { "ACCEPTURL", ShopSettings.postfinance_accept_url },
                { "AMOUNT", Math.Round((dto.TotalCosts ?? 0) * 100).ToString(CultureInfo.InvariantCulture) },
                { "CN", (dto.BillingAddress.FirstName + " " + dto.BillingAddress.LastName).Trim() },
                { "CURRENCY", ShopSettings.postfinance_currency },
                { "DECLINEURL", ShopSettings.postfinance_decline_url },
                { "LANGUAGE", ShopSettings.postfinance_language },
                { "ORDERID", dto.OrderId.ToString(CultureInfo.InvariantCulture) },
                { "OWNERADDRESS", dto.BillingAddress.Address1 },
                { "OWNERTOWN", dto.BillingAddress.City },
                { "PSPID", ShopSettings.postfinance_pspid }
            };
            StringBuilder text = new StringBuilder();
            for (int i = 0; i < values.GetLength(0); i++)
            {
                if (!string.IsNullOrEmpty(values[i, 1])) text.Append(values[i, 0]).Append('=').Append(values[i, 1]).Append(key);
            }
            using (HashAlgorithm sha = HashAlgorithm.Create(string.IsNullOrEmpty(ShopSettings.postfinance_sha_method) ? "SHA1" : ShopSettings.postfinance_sha_method))
            {
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text.ToString()))).Replace("-", "");
            }
        }
    }
}
