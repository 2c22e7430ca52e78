/*
 * Imports products and quantity-price tiers from an XML export into the shop database. ImportFiles
 * first rewrites the file into a sibling copy whose name ends in an extra "p", patching text that
 * a strict XML parser would reject. It then reads that copy in one forward pass: each ARTIKEL_H
 * element becomes a saved Product with descriptions for language IDs 0 and 1. Each later item
 * element becomes a QuantityPrice tied to the most recently saved product. XML and I/O errors are
 * collected as text in ImportStats, but conversion errors from malformed field values propagate to
 * the caller.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using System.Web;
using System.IO;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
    /// <summary>
    /// Import XML File
    /// </summary>
    public class ImportXML
    {
        /// <summary>
        /// Accumulates error text and trace output across calls and is never reset, so it keeps
        /// growing with each import on the same instance.
        /// </summary>
        public String ImportStats = "";
        /// <summary>
        /// Removes every quantity-pricing row for every product, not only the rows for products in
        /// the next file.
        /// </summary>
        public void ClearQuantityPrices()
        {
            string sql = "TRUNCATE TABLE SHOP_QUANTITYPRICING";
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, sql);
        }

        /// <summary>
        /// Clears the promotion flag on every product that has it set.
        /// </summary>
        public void ClearPromotions()
        {
            string sql = "UPDATE SHOP_PRODUCT SET promotion = 0 WHERE (promotion = 1)";
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, sql);
        }

        public void ImportFiles(String fileName)
        {
            // Reads the file with code page 850 and writes the copy with StreamWriter's default
            // UTF-8, which is why the encoding declaration is rewritten to UTF-8 below.
            StreamReader MyInputFile = new System.IO.StreamReader(fileName, System.Text.Encoding.GetEncoding(850));
            StreamWriter MyOutPutfile = new System.IO.StreamWriter(fileName + "p");
            try
            {
                String D = "<EINHEIT_D>\r\n";
                String F = "<EINHEIT_F>\r\n";
                // Each replacement works on raw text. Every & is escaped, so "A & B" becomes "A
                // &amp; B". Doubled angle brackets are collapsed to single ones, and an EINHEIT_D
                // or EINHEIT_F opening tag at the end of a line is turned into the matching
                // closing tag.
                MyOutPutfile.Write(MyInputFile.ReadToEnd().Replace("&", "&amp;").Replace(">>", ">").Replace("<<", "<").Replace("encoding=\"ascii\"", "encoding=\"UTF-8\"").Replace(D, "</EINHEIT_D>\n").Replace(F, "</EINHEIT_F>\n"));
            }
            catch (Exception ex)
            {
                // The error is recorded, but parsing still goes ahead on whatever the copy holds,
                // which may be partial or empty.
                ImportStats += "File I/O Error: " + ex;
            }
            finally
            {
                MyInputFile.Close();
                MyOutPutfile.Close();
            }

            using (XmlTextReader textReader = new XmlTextReader(fileName + "p"))
            {
                // A null resolver stops the reader from fetching external resources, such as a
                // DTD, that the file references.
                textReader.XmlResolver = null;
                try
                {
                    ProcessXML(textReader);
                }
                catch (XmlException xmlEx)
                {
                    ImportStats += "XML Parsing Error: " + xmlEx;
                }
                catch (IOException ioEx)
                {
                    ImportStats += "File I/O Error: " + ioEx;
                }
            }
        }
        
        /// <summary>
        /// ARTIKEL_H starts a product and records its ID, and item elements attach tiers to that
        /// ID. Any item that comes before the first product gets ID 0.
        /// </summary>
        private void ProcessXML(XmlTextReader reader)
        {
            int currentProduct = 0;
            while (reader.Read())
            {
                if ((reader.Name.Equals("ARTIKEL_H")) && (reader.NodeType == XmlNodeType.Element))
                {
                    currentProduct = ProcessArtikel(reader);
                }
                if ((reader.Name.Equals("item")) && (reader.NodeType == XmlNodeType.Element))
                {
                    ProcessArtikelStaffelung(reader, currentProduct);
                }
            }
        }

        /// <summary>
        /// Collects the recognised child fields into one Product and two ProductDescriptions, then
        /// saves the product with both descriptions and returns product.ID as it stands after Save.
        /// </summary>
        private int ProcessArtikel(XmlTextReader reader)
        {
            Product product = new Product();
            ProductDescription productGerman = new ProductDescription(){LanguageID = 0};
            ProductDescription productFrench = new ProductDescription() { LanguageID = 1 };

            // ReadString leaves the reader on the child's end tag, and the Read that follows steps
            // past it. For recognised fields, the next EndElement the loop stops on is therefore
            // the one closing ARTIKEL_H.
            while (reader.NodeType != XmlNodeType.EndElement && reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "ARTIKEL_NR":
                            product.Nr = reader.ReadString();
                            reader.Read();
                            break;

                        case "CREATE_DATE":
                            product.Created = reader.ReadString();
                            reader.Read();
                            break;

                        case "STATUS":
                            product.Status = Convert.ToInt32(reader.ReadString());
                            reader.Read();
                            break;

                        case "BEZ_1_D":
                            productGerman.Description1 = reader.ReadString();
                            reader.Read();
                            break;

                        case "BEZ_2_D":
                            productGerman.Description2 = reader.ReadString();
                            reader.Read();
                            break;

                        case "BEZ_3_D":
                            productGerman.Description3 = reader.ReadString();
                            reader.Read();
                            break;

                        case "BEZ_1_F":
                            productFrench.Description1 = reader.ReadString();
                            reader.Read();
                            break;

                        case "BEZ_2_F":
                            productFrench.Description2 = reader.ReadString();
                            reader.Read();
                            break;

                        case "BEZ_3_F":
                            productFrench.Description3 = reader.ReadString();
                            reader.Read();
                            break;

                        case "TEXT_D":
                            productGerman.Text1 = reader.ReadString();
                            reader.Read();
                            break;

                        case "TEXT_F":
                            productFrench.Text1 = reader.ReadString();
                            reader.Read();
                            break;

                        case "GRAVUR_FLAG":
                            product.CustomAttribute = convertToBoolean(reader.ReadString());
                            reader.Read();
                            break;

                        case "A_TEXTFELD_D":
                            productGerman.Text2 = reader.ReadString();
                            reader.Read();
                            break;

                        case "A_TEXTFELD_F":
                            productFrench.Text2 = reader.ReadString();
                            reader.Read();
                            break;

                        case "ART_GRUPPE":
                            product.CategoryID = Convert.ToInt32(reader.ReadString());
                            reader.Read();
                            break;

                        case "POOL_NR":
                            product.PoolNr = Convert.ToInt32(reader.ReadString());
                            reader.Read();
                            break;

                        case "REIHENFOLGE":
                            product.PoolPosition = Convert.ToInt32(reader.ReadString());
                            reader.Read();
                            break;

                        case "FLAG_NEUHEIT":
                            product.New = convertToBoolean(reader.ReadString());
                            reader.Read();
                            break;

                        // Appends the raw code and the stored RetailCode to ImportStats as a trace
                        // line.
                        case "W_CODE":
                            this.ImportStats += "W_CODE";
                            int myW_Code = Convert.ToInt32(reader.ReadString());
                            this.ImportStats += myW_Code.ToString();
                            product.RetailCode = myW_Code;
							this.ImportStats += product.RetailCode.ToString() + "<br>";
                            reader.Read();
                            break;

                        case "W_RABATT_FLAG":
                            product.RetailDiscount = convertToBoolean(reader.ReadString());
                            reader.Read();
                            break;

                        case "AKTIONEN_FLAG":
                            product.Promotion = convertToBoolean(reader.ReadString());
                            reader.Read();
                            break;

                        case "MWST_CODE":
                            product.TaxCode = Convert.ToInt32(reader.ReadString());
                            reader.Read();
                            break;

                        // Prices arrive as whole hundredths, so "1250" becomes 12.5; the same
                        // scaling applies to AKTIONS_PREIS and STAFFEL_PREIS.
                        case "BASIS_PREIS":
                            product.Price = (Convert.ToDouble(reader.ReadString()) / 100);
                            reader.Read();
                            break;

                        case "AKTIONS_PREIS":
                            product.PromotionPrice = (Convert.ToDouble(reader.ReadString()) / 100);
                            reader.Read();
                            break;
                    }
                }
            }
            product.ProductDescriptions.Add(productGerman);
            product.ProductDescriptions.Add(productFrench);
            product.Save();

            return product.ID;
        }

        /// <summary>
        /// Builds one tier from STAFFEL_AB and STAFFEL_PREIS and saves it under the given product
        /// ID. Unlike ProcessArtikel, it matches on names without checking the node type, and it
        /// stops at the first end tag it does not consume.
        /// </summary>
        private void ProcessArtikelStaffelung(XmlTextReader reader, int productId)
        {
            QuantityPrice quantity = new QuantityPrice();
            quantity.ProductID = productId;
            
            while (reader.NodeType != XmlNodeType.EndElement && reader.Read())
            {
                switch (reader.Name)
                {
                    case "STAFFEL_AB":
                        quantity.Quantity = Convert.ToInt32(reader.ReadString());
                        reader.Read();
                        break;

                    case "STAFFEL_PREIS":
                        quantity.Price = (Convert.ToDouble(reader.ReadString()) / 100);
                        reader.Read();
                        break;
                }
            }
            // One marker is appended per tier, before the save runs.
            ImportStats += "Save  ";
            quantity.Save();
        }


        /// <summary>
        /// Parses the text as Int16 and then converts it, so "1" and "-1" give true and "0" gives
        /// false. Non-numeric text or values outside the Int16 range throw.
        /// </summary>
        private bool convertToBoolean(string nr)
        {
            return Convert.ToBoolean(Convert.ToInt16(nr));
        }
    }
}
