using System;
using Renmenex.Product;
using Xunit;

namespace Tests
{
    /// <summary>034 product library: the rules of its models and settings that 023's screens rest on, called as 023
    /// calls them (the DSN of the test configuration; no request, so settings are read from cu_Settings directly).
    /// Seed (db/seed.sql, 034): download type 1 Datenblatt / Data sheet, 2 Handbuch / Manual.</summary>
    public class Part_034_Tests
    {
        [Fact]
        public void DownloadTypeNameIsTakenOnlyByAnotherTypeOfTheSameLanguage()
        {
            // ps_DownloadTypes.btnSave_Click: _IsExist(id being edited, data language, name)
            var type = new Model_PROD_code_Download_Type();
            Assert.True(type._IsExist(0, 0, "Datenblatt"));
            Assert.True(type._IsExist(2, 0, "Datenblatt"));
            Assert.False(type._IsExist(1, 0, "Datenblatt"));
            Assert.False(type._IsExist(0, 3, "Datenblatt"));
        }

        [Fact]
        public void ADeletedProductCanNoLongerBeRead()
        {
            var product = new Model_PROD_base_Product { __product_nr = "L-034", __product_name = "Bibliothek 034", __fk_language_id = 0, __active = true };
            Assert.True(product._Save());
            int id = product.__PROD_base_Product_id;
            Assert.True(id > 0);

            var read = new Model_PROD_base_Product { __fk_language_id = 0 };
            Assert.True(read._Read(id));
            Assert.Equal("L-034", read.__product_nr);
            Assert.Equal("Bibliothek 034", read.__product_name);

            // in English the product has no texts yet, but it is still there
            var english = new Model_PROD_base_Product { __fk_language_id = 3 };
            Assert.True(english._Read(id));
            Assert.Equal("", english.__product_name);

            Assert.True(read._Delete());
            Assert.False(new Model_PROD_base_Product { __fk_language_id = 0 }._Read(id));
        }

        [Fact]
        public void ALinkedDownloadCanBeReadAgain()
        {
            // pd_Download.Save links the download (which renumbers the product's downloads), then the screen reads it back
            var link = new Model_PROD_base_Product_Download { __fk_PROD_base_Product_id = 90341, __fk_PROD_base_download_id = 1 };
            Assert.True(link._Create());
            var read = new Model_PROD_base_Product_Download();
            Assert.True(read._Read(link.__PROD_base_Product_Download_id));
            Assert.Equal(90341, read.__fk_PROD_base_Product_id);

            // a specification type keeps its main type
            var type = new Model_PROD_code_Specification_Type { __specificationTypeName = "Typ 034", __fk_language_id = 0, __active = true,
                __fk_PROD_code_Specification_Main_Type_id = 90342 };
            Assert.True(type._Save());
            var readType = new Model_PROD_code_Specification_Type { __fk_language_id = 0 };
            Assert.True(readType._Read(type.__PROD_code_Specification_Type_id));
            Assert.Equal(90342, readType.__fk_PROD_code_Specification_Main_Type_id);
        }

        [Fact]
        public void EmptyInputFallsBackToTheDefault()
        {
            // pd_Images: the image language list may be empty; pd_BasicTechData: a description may be missing
            Assert.Equal(Setting.LANGUAGE_ONLY, Utility.ToInt32(new System.Web.UI.WebControls.DropDownList(), Setting.LANGUAGE_ONLY));
            Assert.Equal("", Utility.TruncateText(null, 100));
        }

        [Fact]
        public void ImageSizeSettingGivesWidthBeforeHeight()
        {
            // pd_Images and the upload pages size images from settings such as PROD_Image_Size_ProductMnt ("WxH")
            Site.Scalar("INSERT INTO cu_Settings (cu_key, cu_value) VALUES ('PROD_Test034_Size', '200x150')");
            int height = -1, width = -1;
            Utility.GetHeightWidth("PROD_Test034_Size", ref height, ref width);
            Assert.Equal(200, width);
            Assert.Equal(150, height);

            Utility.GetHeightWidth("PROD_Test034_Missing", ref height, ref width);
            Assert.Equal(0, width);
            Assert.Equal(0, height);
        }
    }
}
