/*
 * Checks, as the logged-in admin, that product 3's article form wires its image and file links to
 * the dialogs, and that a file posted through the upload dialog is stored and then listed on the
 * form. A new image entry and a new file entry are created first, so the form has links to find.
 * The file's id, the first field of the ';'-separated answer, is then matched in the form's
 * productFileWindow call. That yields the file component slot the upload URL needs.
 */
using System;
using System.IO;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>045's article form (ShopAdmin/ProductAdmin.aspx, control ArticleAdmin): an article's image and file links
    /// call productImageWindow and productFileWindow, which open 013's ImageDialog.aspx and fileupload.aspx for the list
    /// entry; a file uploaded there lands in the back end's product files (the seeded lists' template path).</summary>
    public class Part_045_ArticleLinks_Tests
    {
        const string Tool = "ContentUpdate/tool/";

        [Fact]
        public void AnArticlesImageAndFileLinksOpenTheirDialogsAndTheFileIsUploadedThere()
        {
            using (var client = Admin())
            {
                // Only the side effect is needed, an image entry so the form has an image link to
                // match; the answer is ignored.
                Html(client.GetAsync(Tool + "ShopAdmin/CreateNewProductImage.aspx?prod_id=3").Result);
                string file = Html(client.GetAsync(Tool + "ShopAdmin/CreateNewProductFile.aspx?prod_id=3").Result).Trim().Split(';')[0];
                string form = Html(client.GetAsync(Tool + "ShopAdmin/ProductAdmin.aspx?prod_id=3").Result);
                Assert.Contains("function productImageWindow(imageId, lang, webId, imgId) { window.open('../ImageDialog.aspx?image_id=' + imageId + '&lang=' + lang + '&webid=' + webId", form);
                Assert.Contains("function productFileWindow(fileId, lang, linkId) { window.open('../fileupload.aspx?image_id=' + fileId + '&Lang=' + lang + '&filecomponent=' + linkId", form);
                // Groups 1 to 3 capture the arguments in call order; the third may be negative.
                var image = Regex.Match(form, "javascript:productImageWindow\\((\\d+), (\\d+), (-?\\d+),").Groups;
                // the dialog names the image, its language and web
                Assert.Contains("\n" + image[1] + "\n" + image[2] + "\n" + image[3] + "\n",
                    Html(client.GetAsync(Tool + "ImageDialog.aspx?image_id=" + image[1] + "&lang=" + image[2] + "&webid=" + image[3]).Result));
                // The new file's id is put into the pattern, so the slot found belongs to this
                // file and not an older one.
                string slot = Regex.Match(form, "javascript:productFileWindow\\(" + file + ", 0, '(file\\d+)' \\)").Groups[1].Value;
                Assert.NotEqual("", slot);

                string url = Tool + "fileupload.aspx?image_id=" + file + "&Lang=0&filecomponent=" + slot;
                var body = new MultipartFormDataContent();
                // The upload page's own fields go in as string parts, with UploadButton added so
                // the page runs its upload handler.
                foreach (var f in Form(Html(client.GetAsync(url).Result), "UploadButton", "Upload")) body.Add(new StringContent(f.Value), f.Key);
                string name = Unique("blatt") + ".pdf";
                // The file part is named filefield and carries the unique .pdf name with a
                // four-byte body.
                body.Add(new ByteArrayContent(new byte[] { 37, 80, 68, 70 }), "filefield", name);
                Html(client.PostAsync(url, body).Result);
                // The upload is checked on disk under <run>/sites/ContentUpdate/files/product,
                // then by its link text on a freshly loaded form.
                Assert.True(File.Exists(Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "ContentUpdate", "files", "product", name)));
                Assert.Contains(">" + name + "</a>", Html(client.GetAsync(Tool + "ShopAdmin/ProductAdmin.aspx?prod_id=3").Result));
            }
        }
    }
}
