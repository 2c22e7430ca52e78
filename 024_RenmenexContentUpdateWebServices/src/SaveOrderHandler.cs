/*
 * Serves three shop order flows from one endpoint, picked by query string. A payment callback with
 * paymentSuccess verifies the provider parameters, marks the order and redirects to a success or
 * fail page. A newsletter-contact flow reads a URL-encoded JSON body, saves the contact and the
 * order, and either mails the confirmation at once or, for credit-card payment, parks the DTO in
 * application state and returns payment data. The payment callback later picks up that parked DTO
 * to send the mail. The default flow saves a SaveOrderDTO from the request and answers with the
 * order result as JSON or JSONP.
 */
using System;
using System.Web;
using Renmenex.Shop;
using Renmenex.ContentUpdate;
using System.Web.Script.Serialization;
using Renmenex.ContentUpdate.CUBusinessLogic;
using System.Text;
using System.Security.Cryptography;
using Renmenex.MessageHandler;
using System.IO;
using System.Web.UI;
using System.Text.RegularExpressions;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    /// <summary>
    /// Saves Order Content by processing a web service call
    /// </summary>
    public class SaveOrderHandler : IHttpHandler
    {
        private const string CREDIT_CARD_ORDER = "CREDIT_CARD_ORDER";
        /// <summary>
        /// Indicates whether another IHttpHandler instance can use the current instance. 
        /// </summary>
        public bool IsReusable
        {
            // Returning false means ASP.NET creates a fresh handler for each request instead of
            // sharing this one.
            get { return false; }
        }

        private static bool IsValidCallbackName(string name)
        {
            // Accepts only dotted JavaScript identifiers such as cb or app.done. The \z anchor
            // also rejects a trailing newline, so only a plain name is echoed into the JSONP
            // response.
            return Regex.IsMatch(name, @"^[A-Za-z_$][\w$]*(\.[A-Za-z_$][\w$]*)*\z");
        }

        private string ReplaceAddressItem (string template, string label, string value) {
            // An empty or null value yields an empty string, so that address row is left out of
            // the mail. Example: label "City", value "Bern" gives the template with [Label] set to
            // City and [Value] set to Bern.
            string result = string.Empty;

            if (!string.IsNullOrEmpty(value)) {
                // Only the customer-supplied value is HTML-encoded; the label comes from the
                // backend container and is inserted as is.
                result = template.Replace("[Label]", label).Replace("[Value]", HttpUtility.HtmlEncode(value));
            }

            return result;
        }
        
        /// <summary>
        /// Sends an Email Confirmation
        /// </summary>
        private void CallMailer(SaveOrderDTO dto, string pdfPath)
        {
            // Any failure while building or sending the main mail is logged and rethrown to the
            // caller. A failure of the BCC copy is only logged.
            try
            {
                // load the order content of the cart label, in order to be able to show the cart
                Container cartContainer = new Container();
                cartContainer.LanguageCode = dto.LanguageId;
                // Each container is loaded by name in the order language, and its fields supply
                // the labels and templates used below. A missing field name makes the indexer
                // fail, which ends up in the outer catch.
                cartContainer.LoadByName("shoppingcartlabel");

                // load the order content of the form label, in order to be able to handle the form input values
                Container formContainer = new Container();
                formContainer.LanguageCode = dto.LanguageId;
                formContainer.LoadByName("orderformlabel");

                // load the order content of the users confirm order label, in order to be able to format the users e-mail content
                Container orderConfirmationContainer = new Container();
                orderConfirmationContainer.LanguageCode = dto.LanguageId;
                orderConfirmationContainer.LoadByName("orderconfirmationlabel");

                Container orderSummaryContainer = new Container();
                orderSummaryContainer.LanguageCode = dto.LanguageId;
                orderSummaryContainer.LoadByName("ordersummarylabel");

                // load the email subject and the email template
                string emailSubject = orderConfirmationContainer.Fields["email_subject"].Value;
                string emailTemplate = orderConfirmationContainer.Fields["email_template"].Value;
                // These three values come from the confirmation container; the intro is inserted
                // first so that the label placeholders it may contain are replaced by the lines
                // that follow.
                string bodyIntro = orderConfirmationContainer.Fields["email_bodyintro"].Value;

                // replace the words, set in the backend, by the [simple] words inside the template
                // [BodyIntro], [ProductLabel], [QuantityLabel], [PriceLabel], [AmountLabel], [OrderNumberLabel], [OrderNumberValue], [OrderDateLabel], [OrderDateValue]
                // before adding them to the body, otherwise there might be special characters inside the given values, that might be interpreted as template words
                emailTemplate = emailTemplate.Replace("[BodyIntro]", bodyIntro);
                emailTemplate = emailTemplate.Replace("[ProductLabel]", cartContainer.Fields["cart_product"].Value);
                emailTemplate = emailTemplate.Replace("[QuantityLabel]", cartContainer.Fields["cart_quantity"].Value);
                emailTemplate = emailTemplate.Replace("[PriceLabel]", cartContainer.Fields["cart_yourprice"].Value);
                emailTemplate = emailTemplate.Replace("[AmountLabel]", cartContainer.Fields["cart_amount"].Value);
                emailTemplate = emailTemplate.Replace("[VATLabel]", cartContainer.Fields["cart_vat"].Value);
                emailTemplate = emailTemplate.Replace("[OrderNumberLabel]", orderConfirmationContainer.Fields["email_ordernumber"].Value);
                // The order number is the DTO's OrderNr, not a freshly generated one.
                emailTemplate = emailTemplate.Replace("[OrderNumberValue]", dto.OrderNr.ToString());
                emailTemplate = emailTemplate.Replace("[PaymentMethodLabel]", orderSummaryContainer.Fields["summary_paymenttitle"].Value);
                emailTemplate = emailTemplate.Replace("[OrderDateLabel]", orderConfirmationContainer.Fields["email_orderdatetime"].Value);
                // The date is the time the mail is built, formatted with the shop's shared order
                // date format, not a date read from the stored order.
                emailTemplate = emailTemplate.Replace("[OrderDateValue]", DateTime.Now.ToString(Renmenex.Shop.Order.OrderDateFormat));

                // Get payment name
                string paymentName = string.Empty;
                // Without a payment id the payment method placeholder is replaced with an empty
                // string.
                if (dto.PaymentID != null)
                {
                    Payment payment = new Payment();
                    payment.LanguageID = dto.LanguageId;
                    payment.Load(dto.PaymentID.Value);
                    paymentName = payment.PaymentName;
                }
                emailTemplate = emailTemplate.Replace("[PaymentMethodValue]", paymentName);

                string bankAccountForPayinadvance = string.Empty;
                // Bank account text appears only for pay-in-advance orders; for every other
                // payment type the placeholder is cleared.
                if (dto.PaymentID != null && dto.PaymentID == (int)Payment.PaymentType.PayInAdvance)
                {
                    bankAccountForPayinadvance = orderConfirmationContainer.Fields["email_bankaccountforpayinadvance"].Value;
                }
                emailTemplate = emailTemplate.Replace("[BankAccountInformation]", bankAccountForPayinadvance);

                // create the items of the products list temaplate and replace it's variable names
                string itemTemplate = orderConfirmationContainer.Fields["email_productitemtemplate"].Value;
                // Two item templates exist: one for priced products and one for products that
                // carry a price text instead of a price.
                string itemTextTemplate = orderConfirmationContainer.Fields["email_productitemtexttemplate"].Value;

                // fill the products list
                string productsList = string.Empty;
                bool textPriceInUse = false;
                for (int i = 0; i < dto.Products.Count; i++)
                {
                    // A product uses the priced template only when ProductPriceText is empty.
                    // Otherwise its text is marked with an asterisk and the footnote flag is set.
                    if (string.IsNullOrEmpty(dto.Products[i].ProductPriceText))
                    {
                        productsList += itemTemplate.Replace("[ProductNumber]", HttpUtility.HtmlEncode(dto.Products[i].Serial)).
                                                        Replace("[ProductName]", HttpUtility.HtmlEncode(dto.Products[i].ProductName)).
                                                        Replace("[Quantity]", dto.Products[i].Quantity.ToString()).
                                                        Replace("[YourPrice]", HttpUtility.HtmlEncode(dto.Products[i].FormattedPrice)).
                                                        Replace("[YourAmount]", (dto.Products[i].Price * dto.Products[i].Quantity).ToString("###,###,##0.00")).
                                                        Replace("[VATRate]", HttpUtility.HtmlEncode(dto.Products[i].TaxPercentage));
                    }
                    else
                    {
                        productsList += itemTextTemplate.Replace("[ProductNumber]", HttpUtility.HtmlEncode(dto.Products[i].Serial)).
                                                         Replace("[ProductName]", HttpUtility.HtmlEncode(dto.Products[i].ProductName)).
                                                         Replace("[Quantity]", dto.Products[i].Quantity.ToString()).
                                                         Replace("[ProductText]", HttpUtility.HtmlEncode(dto.Products[i].ProductPriceText) + " *");

                        // The flag records that at least one product was priced by text, so the
                        // footnote explaining the asterisk is added once below.
                        textPriceInUse = true;
                    }
                }

                // add the products list
                if (textPriceInUse)
                {
                    // The footnote starts with "* " to match the asterisk appended to each
                    // text-priced product.
                    emailTemplate = emailTemplate.Replace("[PriceTextInfo]", "* " + cartContainer.Fields["cart_NotFinalPriceInformation"].Value);
                }
                else
                {
                    emailTemplate = emailTemplate.Replace("[PriceTextInfo]", string.Empty);
                }

                // The product list is inserted only after the template-level placeholders above
                // have been replaced.
                emailTemplate = emailTemplate.Replace("[ProductsList]", productsList);

                // add the total product value
                emailTemplate = emailTemplate.Replace("[TotalProductValueLabel]", cartContainer.Fields["cart_totalproductvalue"].Value).
                                              Replace("[TotalProductValue]", dto.TotalProductsValue.Value.ToString("###,###,##0.00"));

                // load the fee template
                string feeTemplate = orderConfirmationContainer.Fields["email_feetemplate"].Value;

                // add the order fees
                string orderFees = string.Empty;
                // Fees are listed only when positive. A null nullable compares as false here, so a
                // missing surcharge or shipping cost is simply skipped.
                if (dto.LowQuantitySurchargeWithoutTax > 0)
                {
                    orderFees += feeTemplate.Replace("[Label]", cartContainer.Fields["cart_smallordersurcharge"].Value).Replace("[Value]", dto.LowQuantitySurchargeWithoutTax.Value.ToString("###,###,##0.00"));
                }
                if (dto.ShippingCostsWithoutTax > 0)
                {
                    orderFees += feeTemplate.Replace("[Label]", cartContainer.Fields["cart_shippingcosts"].Value).Replace("[Value]", dto.ShippingCostsWithoutTax.Value.ToString("###,###,##0.00"));
                }
                emailTemplate = emailTemplate.Replace("[OrderFees]", orderFees);

                // load the tax item template
                string taxTemplate = orderConfirmationContainer.Fields["email_taxtemplate"].Value;
                // The taxes label is set once in the template, so every tax row built below
                // carries it.
                taxTemplate = taxTemplate.Replace("[Taxes]", cartContainer.Fields["cart_taxes"].Value);

                // add the taxes
                string taxes = string.Empty;
                for (int i = 0; i < dto.TaxesByGroup.Count; i++)
                {
                    // One row is built per tax group. The rate uses the ###.0 pattern, so 7.7
                    // shows as 7.7 and 8 as 8.0, while the amount always has two decimals.
                    taxes += taxTemplate.Replace("[TaxVAT]", dto.TaxesByGroup[i].VAT.Value.ToString("###,###,###.0")).
                                                          Replace("[TaxValue]", dto.TaxesByGroup[i].TotalPrice.Value.ToString("###,###,##0.00"));
                }
                // With no tax groups the placeholder becomes empty.
                emailTemplate = emailTemplate.Replace("[OrderTaxes]", taxes);

                // add the total order value
                emailTemplate = emailTemplate.Replace("[TotalOrderValueLabel]", cartContainer.Fields["cart_totalordervalue"].Value).
                                              Replace("[TotalOrderValue]", dto.TotalCosts.Value.ToString("###,###,##0.00"));

                // load the address template
                string addressTemplate = orderConfirmationContainer.Fields["email_addresstemplate"].Value;
                string addressItemTemplate = orderConfirmationContainer.Fields["email_addressitemtemplate"].Value;

                // add shipping address
                string shippingAddress = string.Empty;
                string billingAddress = string.Empty;

                // differentAddress must have a value; reading .Value on a null nullable throws,
                // and that is caught and rethrown by the outer handler.
                if (!dto.differentAddress.Value)
                {
                    // When both addresses are the same, a single block titled with both the
                    // billing and the shipping title is shown, and the billing block stays empty.
                    shippingAddress = addressTemplate.Replace("[Title]", formContainer.Fields["form_billingtitle"].Value + " / " + formContainer.Fields["form_shippingtitle"].Value);
                }
                else
                {
                    // add shipping address
                    shippingAddress = addressTemplate.Replace("[Title]", formContainer.Fields["form_shippingtitle"].Value);

                    // add billing address
                    billingAddress = addressTemplate.Replace("[Title]", formContainer.Fields["form_billingtitle"].Value);

                    // fill in billing address values
                    string billingValues = string.Empty;
                    // Company and department rows are added only for ContactType 2; every other
                    // contact type starts with the salutation.
                    if (dto.BillingAddress.ContactType == 2)
                    {
                        billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_companyname"].Value, dto.BillingAddress.Company);
                        billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_department"].Value, dto.BillingAddress.Department);
                    }

                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_salutation"].Value, dto.BillingAddress.Salutation);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_firstname"].Value, dto.BillingAddress.FirstName);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_lastname"].Value, dto.BillingAddress.LastName);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_street"].Value, dto.BillingAddress.Address1);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_postbox"].Value, dto.BillingAddress.PostBox);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_postalcode"].Value, dto.BillingAddress.PostalCode);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_city"].Value, dto.BillingAddress.City);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_country"].Value, dto.BillingAddress.Country);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_email"].Value, dto.BillingAddress.EMail);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_phone"].Value, dto.BillingAddress.Phone);
                    billingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_customercard"].Value, dto.BillingAddress.CustomerNr);

                    // The billing rows are built only when the addresses differ and are inserted
                    // into the billing block's [Items] placeholder.
                    billingAddress = billingAddress.Replace("[Items]", billingValues);
                }

                // fill in shipping address values
                string shippingValues = string.Empty;
                // The shipping rows are built in every case, because the shipping block also
                // serves as the combined block when the addresses are the same.
                if (dto.ShippingAddress.ContactType == 2)
                {
                    shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_companyname"].Value, dto.ShippingAddress.Company);
                    shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_department"].Value, dto.ShippingAddress.Department);
                }

                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_salutation"].Value, dto.ShippingAddress.Salutation);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_firstname"].Value, dto.ShippingAddress.FirstName);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_lastname"].Value, dto.ShippingAddress.LastName);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_street"].Value, dto.ShippingAddress.Address1);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_postbox"].Value, dto.ShippingAddress.PostBox);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_postalcode"].Value, dto.ShippingAddress.PostalCode);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_city"].Value, dto.ShippingAddress.City);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_country"].Value, dto.ShippingAddress.Country);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_email"].Value, dto.ShippingAddress.EMail);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_phone"].Value, dto.ShippingAddress.Phone);
                shippingValues += ReplaceAddressItem(addressItemTemplate, formContainer.Fields["form_customercard"].Value, dto.ShippingAddress.CustomerNr);

                // Rows whose values are empty add nothing, so the block lists only the fields the
                // customer filled in.
                shippingAddress = shippingAddress.Replace("[Items]", shippingValues);

                // The shipping block always goes into the mail. The billing block is filled below
                // only when the addresses differ and is otherwise replaced by an empty string.
                emailTemplate = emailTemplate.Replace("[ShippingAddress]", shippingAddress);

                if (dto.differentAddress.Value)
                {
                    emailTemplate = emailTemplate.Replace("[BillingAddress]", billingAddress);
                }
                else
                {
                    emailTemplate = emailTemplate.Replace("[BillingAddress]", string.Empty);
                }

                MessageHandler.SendMessage mailToUser = new MessageHandler.SendMessage();

                orderConfirmationContainer.Fields["email_sendermail"].IsMail = true;
                orderConfirmationContainer.Fields["email_senderalias"].IsMail = true;
                orderConfirmationContainer.Fields["email_blindcopymail"].IsMail = true;

                // The sender address comes from the confirmation container; the body is sent as
                // HTML because all values above were HTML-encoded.
                mailToUser.Sender = orderConfirmationContainer.Fields["email_sendermail"].Value;
                mailToUser.HTML = true;

                // mail to shipping address email
                mailToUser.Recipient = dto.ShippingAddress.EMail;
                // add attachment
                mailToUser.AttachementPath = pdfPath;
                // Only this customer mail is flagged to be saved to the database; the BCC copy
                // below is not.
                mailToUser.IsSavedToDB = true;
                // The recipient is overwritten when the addresses differ, so then only the billing
                // address receives the mail, never both.
                if (dto.differentAddress.Value)
                {
                    // mail to billing address email if addresses are different
                    mailToUser.Recipient = dto.BillingAddress.EMail;
                }

                mailToUser.Subject = emailSubject;
                mailToUser.Body = emailTemplate;

                // If this send throws, the outer catch rethrows and the BCC copy is never
                // attempted.
                mailToUser.Send();

                // send BCC email
                try
                {
                    // The BCC copy gets the same subject, body and attachment, sent to the
                    // backend's blind copy address. An empty address is logged together with the
                    // language code instead of sent.
                    if (!string.IsNullOrEmpty(orderConfirmationContainer.Fields["email_blindcopymail"].Value))
                    {
                        MessageHandler.SendMessage bccEmail = new MessageHandler.SendMessage
                        {
                            Sender = orderConfirmationContainer.Fields["email_sendermail"].Value,
                            Subject = emailSubject,
                            HTML = true,
                            Body = emailTemplate,
                            AttachementPath = pdfPath,
                            Recipient = orderConfirmationContainer.Fields["email_blindcopymail"].Value
                        };

                        bccEmail.Send();
                    }
                    else
                    {
                        Renmenex.ContentUpdate.DevLog.Write("CallMailer", "SaveOrderHandler", "Send BCC email", "email_blindcopymail object has no value, languageCode: " + formContainer.LanguageCode);
                    }
                }
                catch (Exception bccEx)
                {
                    Renmenex.ContentUpdate.DevLog.Write("CallMailer", "SaveOrderHandler", "Send BCC email", bccEx.Message);
                }
            }
            catch (Exception ex)
            {
                Renmenex.ContentUpdate.DevLog.Write("CallMailer", "SaveOrderHandler", "error during calling mailer", ex.Message);
                // Rethrowing makes the calling flow fail as well, so a mail error surfaces to the
                // request.
                throw ex;
            }
        }
        /// <summary>
        /// Handles the payment service callback (redirects to the success or the fail page),
        /// the newsletter contact order flow and the default order flow,
        /// which expects a web service call containing a SaveOrderDTO object
        /// and saves this object (calls OrderProcessing)
        /// </summary>
        /// <param name="context"></param>
        public void ProcessRequest(HttpContext context)
        {
            // Any non-empty paymentSuccess marks a redirect from the payment provider, which takes
            // precedence over the other two flows.
            if (!string.IsNullOrEmpty(context.Request.QueryString["paymentSuccess"]))
            {
                string paymentSuccess = context.Request.QueryString["paymentSuccess"];
                string acceptance = context.Request.QueryString["ACCEPTANCE"];
                string paypalAmount = context.Request.QueryString["amount"];
                string brand = context.Request.QueryString["BRAND"];
                string cardNo = context.Request.QueryString["CARDNO"];
                string currency = context.Request.QueryString["currency"];
                string ncError = context.Request.QueryString["NCERROR"];
                string orderID = context.Request.QueryString["orderID"];
                string payId = context.Request.QueryString["PAYID"];
                string pm = context.Request.QueryString["PM"];
                string status = context.Request.QueryString["STATUS"];
                // All of these query values, the signature among them, are passed together to the
                // verification call below.
                string shasign = context.Request.QueryString["SHASIGN"];

                Container ContainerOrdersummaryPage = new Container();
                // This container supplies the success and fail redirect links and the live server
                // base URL.
                ContainerOrdersummaryPage.LoadByName("part_ordersummary");

                // Only "1" and "0" are handled; any other paymentSuccess value ends this request
                // without writing a response.
                if (paymentSuccess == "1")
                {
                    // verify if parameters are correct
                    if (OrderProcessing.VerifyPostFinanceParameters(acceptance, paypalAmount, brand, cardNo, currency, ncError, orderID, payId, pm, status, shasign))
                    {
                        // accepted PostFinance status codes
                        int statusCode = int.Parse(status);
                        // Only these four status codes count as paid; any other verified status
                        // takes the fail redirect. int.Parse throws if STATUS is not numeric.
                        if (statusCode == 5
                            || statusCode == 9
                            || statusCode == 51
                            || statusCode == 91
                           )
                        {
                            // change order status
                            // PostFinance sent order id with '-1' which means that if a client duplicates sessions and has the same checkout with the same order id which already was payed, it will not fail on the payment service
                            string realOrderId = orderID.Split('-')[0];
                            // The id is the text before the first dash: "1234-1" becomes 1234, and
                            // an id without a dash is used whole.
                            Order.ChangeOrderStatus(Int32.Parse(realOrderId), 0);

                            // perform rest of DoOrder that was not done yet because of the payment service
                            // this info was saved in the current OrderId variable ( we take the first part out because payment will be made it with -1 )
                            if (context.Application[realOrderId] != null)
                            {
                                // The DTO was stored under this key by the credit-card branch of
                                // the newsletter flow. If no entry exists, no mail is sent here,
                                // but the status change and redirect still happen.
                                SaveOrderDTO dto = context.Application[realOrderId] as SaveOrderDTO;
                                // get PDFPath from order
                                Order order = new Order(Int32.Parse(realOrderId));
                                // The PDF path is read from the stored order, so the confirmation
                                // mail carries the order's PDF as its attachment.
                                CallMailer(dto, order.PDFPath);
                                // clear memory of the OrderID variable
                                context.Application[realOrderId] = null;
                            }

                            // success, redirect to success page
                            string redirectSuccessPage = ContainerOrdersummaryPage.Links["redirect_doorder_success"].Url;
                            Uri uriResultRedirectSuccessPage;
                            // An absolute link is used as is. A relative link is resolved against
                            // the live server URL, so "/order/ok" becomes that host plus
                            // /order/ok.
                            if (Uri.TryCreate(redirectSuccessPage, UriKind.Absolute, out uriResultRedirectSuccessPage))
                            {
                                context.Response.RedirectLocation = redirectSuccessPage;
                            }
                            else
                            {
                                var baseUri = new Uri(ContainerOrdersummaryPage.Web.LiveServer);
                                var finalorderform_page_newUri = new Uri(baseUri, redirectSuccessPage);
                                context.Response.RedirectLocation = finalorderform_page_newUri.ToString();
                            }
                            // The redirect is sent as a permanent 301. Response.End stops the
                            // request here, so nothing after this line runs.
                            context.Response.StatusCode = 301;
                            context.Response.End();
                        }
                        else
                        {
                            // fail, manage redirect here
                            Field messageFailPayment = new Field();
                            messageFailPayment.LoadByName("summary_error_payment");
                            if (!string.IsNullOrEmpty(context.Request.QueryString["languageId"])) {
                                // The languageId from the query string, when present, is applied
                                // to the message field; a non-numeric value makes int.Parse throw.
                                messageFailPayment.LanguageCode = int.Parse(context.Request.QueryString["languageId"]);
                            }
                            
                            // The fail message text is appended to the fail link as the
                            // failMessage query value.
                            string redirectErrorPage = ContainerOrdersummaryPage.Links["redirect_doorder_fail"].Url + "?failMessage=" + messageFailPayment.Value;
                            Uri uriResultRedirectErrorPage;
                            // The same absolute-or-relative resolution as for the success page
                            // applies to the fail page.
                            if (Uri.TryCreate(redirectErrorPage, UriKind.Absolute, out uriResultRedirectErrorPage))
                            {
                                context.Response.RedirectLocation = redirectErrorPage;
                            }
                            else
                            {
                                var baseUri = new Uri(ContainerOrdersummaryPage.Web.LiveServer);
                                var finalorderform_page_newUri = new Uri(baseUri, redirectErrorPage);
                                context.Response.RedirectLocation = finalorderform_page_newUri.ToString();
                            }
                            context.Response.StatusCode = 301;
                            context.Response.End();
                        }

                    }
                    else
                    {
                        // A failed signature check throws. Nothing in this method catches it, so
                        // no redirect is sent.
                        throw new Exception("Error: The message was tampered with");
                    }
                }
                else if (paymentSuccess == "0")
                {
                    // fail, manage redirect here
                    Field messageFailPayment = new Field();
                    messageFailPayment.LoadByName("summary_error_payment");
                    if (!string.IsNullOrEmpty(context.Request.QueryString["languageId"])) {
                        messageFailPayment.LanguageCode = int.Parse(context.Request.QueryString["languageId"]);
                    }
                    
                    // This branch builds the same fail URL as above but performs no parameter
                    // verification.
                    string redirectErrorPage = ContainerOrdersummaryPage.Links["redirect_doorder_fail"].Url + "?failMessage=" + messageFailPayment.Value;
                    context.Response.StatusCode = 301;
                    // Unlike the branch above, the live server URL is resolved against the current
                    // request URL first, and the fail link against that; an absolute fail link
                    // replaces both bases.
                    context.Response.RedirectLocation = new Uri(new Uri(context.Request.Url, ContainerOrdersummaryPage.Web.LiveServer), redirectErrorPage).ToString();
                    context.Response.End();
                }
            }
            else if (!string.IsNullOrEmpty(context.Request.QueryString["saveNLcontact"]) && context.Request.QueryString["saveNLcontact"] == "1")
            {
                // The newsletter flow reads its order from the raw request body, not from form
                // fields. orderNr starts at "0".
                string orderNr = "0";
                string hash = string.Empty;
                SaveOrderDTO dto = null;
                string accept_url = string.Empty;
                string decline_url = string.Empty;
                try
                {
                    // The body is read as UTF-8, URL-decoded and then deserialized. An empty body
                    // leaves dto null, so the response below is empty.
                    string encodedData = System.Text.Encoding.UTF8.GetString(Renmenex.ContentUpdate.CUBusinessLogic.Helper.ReadToEnd(context.Request.InputStream));
                    if (!string.IsNullOrEmpty(encodedData))
                    {
                        encodedData = HttpUtility.UrlDecode(encodedData);
                        JavaScriptSerializer jss = new JavaScriptSerializer();
                        dto = jss.Deserialize<SaveOrderDTO>(encodedData);
                        
                        // round the total costs to 0.05
                        if (dto.TotalCosts.HasValue) {
                            // Total costs are rounded to the nearest 0.05: 12.37 times 20 is
                            // 247.4, which rounds to 247, and dividing by 20 gives 12.35.
                            dto.TotalCosts = Math.Round(dto.TotalCosts.Value * 20) / 20;
                        }
                        
                        // Save External contact
                        string contactPassword = context.Request.Headers["contactPassword"];
                        // The contact is saved from the shipping address, with the password taken
                        // from a request header. The returned id is stored on the DTO before
                        // DoOrder runs.
                        dto.ContactId = dto.ShippingAddress.SaveOrderNLContact(contactPassword, dto.LanguageId);

                        // Do order processing
                        orderNr = OrderProcessing.DoOrder(dto);

                        // Handle payment
                        if (dto.PaymentID == (int)Payment.PaymentType.PayByCreditCard)
                        {

                            // encode the parameter values so the payment service can read the strings correctly
                            dto.BillingAddress.FirstName = ShopSettings.Shop_EncodeParameterValues(dto.BillingAddress.FirstName);
                            // The encoding is applied after DoOrder has saved the order, so only
                            // the hash and the JSON returned to the client see the encoded names,
                            // street and city.
                            dto.BillingAddress.LastName = ShopSettings.Shop_EncodeParameterValues(dto.BillingAddress.LastName);
                            dto.BillingAddress.Address1 = ShopSettings.Shop_EncodeParameterValues(dto.BillingAddress.Address1);
                            dto.BillingAddress.City = ShopSettings.Shop_EncodeParameterValues(dto.BillingAddress.City);

                            // create hash for PostFinance
                            hash = OrderProcessing.ComputeHashForPostFinance(dto);
                            // The configured URLs are joined with "&", so they must already
                            // contain a query part; the language id rides along to the callback.
                            accept_url = ShopSettings.postfinance_accept_url + "&languageId=" + dto.LanguageId;
                            decline_url = ShopSettings.postfinance_decline_url + "&languageId=" + dto.LanguageId;

                            // save the SaveOrderDTO object until the payment service is done and it's data become validated.
                            // Then we save save the order without data loose.
                            context.Application[dto.OrderId.ToString()] = dto;
                        }
                        else
                        {
                            // Without card payment the mail is sent now. Under the rule noted
                            // below, a result of 0 or a non-numeric result triggers the mail, and
                            // any other number leaves it to the separate mailer job.
                            int parsedOrderNr = 0;
                            if (Int32.TryParse(orderNr, out parsedOrderNr))
                            {
                                // Only exactly 0 counts as the normal success result here; any
                                // other number skips the mail.
                                if (parsedOrderNr == 0) // correct order number
                                {
                                    // Call the mailer here
                                    CallMailer(dto, new Order(dto.OrderId).PDFPath);
                                }
                                else // error accoured and we need to take the order number from the DB
                                {
                                    // do nothing, mails will be send by the asynchron job: Mailer.exe
                                }
                            }
                            else // exception return codes
                            {   
                                // Call the mailer here
                                CallMailer(dto, new Order(dto.OrderId).PDFPath);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // The error is logged and rethrown, so this flow fails the request instead of
                    // returning a sentinel.
                    Renmenex.ContentUpdate.DevLog.Write(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.FullName, "SaveOrderHandler.cs", "web service call", ex.Message);
                    throw ex;
                }

                // serialize the return value
                JavaScriptSerializer ser = new JavaScriptSerializer();
                // The earlier order result is discarded. Only credit-card orders get a JSON body
                // with the DTO, the hash and both URLs; every other case returns an empty body.
                orderNr = string.Empty;
                if (dto != null && dto.PaymentID == (int)Payment.PaymentType.PayByCreditCard)
                {
                    // The returned DTO already carries the encoded billing values, matching what
                    // went into the hash.
                    orderNr = ser.Serialize(new { Dto = dto, Hash = hash, AcceptUrl = accept_url, DeclineUrl = decline_url});
                }

                // response
                context.Response.ContentType = "application/json";
                // The newsletter flow sends plain JSON without JSONP wrapping or a cross-origin
                // header.
                context.Response.ContentEncoding = Encoding.UTF8;
                context.Response.Write(orderNr);
                
            }
            else
            {
                // The default flow answers "0" when no SaveOrderDTO value is present, because
                // DoOrder is then never called.
                string orderNr = "0";
                // default flow
                // trying to do the order
                try
                {
                    if (context.Request["SaveOrderDTO"] != null)
                    {
                        JavaScriptSerializer jss = new JavaScriptSerializer();
                        string json = context.Request["SaveOrderDTO"];
                        SaveOrderDTO dto = jss.Deserialize<SaveOrderDTO>(json);
                        // The DTO comes from the request's form or query value and is passed to
                        // DoOrder, whose string result becomes the response.
                        orderNr = OrderProcessing.DoOrder(dto);
                    }
                }
                catch (Exception ex)
                {
                    Renmenex.ContentUpdate.DevLog.Write(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.FullName, "SaveOrderHandler.cs", "web service call", ex.Message);
                    // Any failure while deserializing or saving is logged and reported to the
                    // caller as "-1".
                    orderNr = "-1";
                }
                
                // serialize the return value
                JavaScriptSerializer ser = new JavaScriptSerializer();
                // The result is sent as a JSON string, so "0" goes out with quotes.
                orderNr = ser.Serialize(orderNr);

                // encapsulate in jsonp format
                string jsonpCallback = context.Request["callback"];
                if (!string.IsNullOrEmpty(jsonpCallback) && IsValidCallbackName(jsonpCallback))
                {
                    // With a valid callback the body becomes, for example, cb("0"); an invalid
                    // name falls back to plain JSON.
                    orderNr = context.Request["callback"] + "(" + orderNr + ")";
                }

                // response
                context.Response.ContentType = "application/json";
                context.Response.ContentEncoding = Encoding.UTF8;
                // The wildcard origin header lets pages on any host read this response.
                context.Response.AppendHeader("Access-Control-Allow-Origin", "*");
                context.Response.Write(orderNr);
            }
        }
    }
}
