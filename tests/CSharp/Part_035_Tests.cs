using Renmenex.Helper;
using Xunit;

namespace Tests
{
    /// <summary>035 Renmenex.Helper: settings and labels per module prefix, read from the database at CU_DSN.</summary>
    public class Part_035_Tests
    {
        [Fact]
        public void ProductSettingAsCUProductCategoryReadsIt()
        {
            SettingHelper.RemoveAllSettings();
            Assert.Equal("1", SettingHelper.GetSetting("PROD", "ProductType_Category_Id"));
            // once the cache is filled, another key is read on its own (key lookup is case-insensitive)
            Assert.Equal("2", SettingHelper.GetSetting("PROD", "brand_category_ID"));
        }

        [Fact]
        public void MissingSettingGivesTheDefault()
        {
            SettingHelper.RemoveAllSettings();
            Assert.Equal(string.Empty, SettingHelper.GetSetting("PROD", "No_Such_Setting"));
            Assert.Equal(7, SettingHelper.GetSetting(ProjectPrefix.PROD, "No_Such_Setting", 7));
        }

        [Fact]
        public void CachedSettingsStayPerProjectAndHiddenOnesHidden()
        {
            string key = Site.Unique("Key_");
            Site.ScalarP("INSERT INTO PROD_Code_GeneralSettings (Setting_Key, Setting_Value, hide) VALUES (@p0, 'prod', 0), (@p1, 'hidden', 1); "
                + "INSERT INTO CONT_Code_GeneralSettings (Setting_Key, Setting_Value, hide) VALUES (@p0, 'cont', 0)", key, key + "_Hidden");
            SettingHelper.RemoveAllSettings();
            Assert.Equal("prod", SettingHelper.GetSetting("PROD", key));
            // the cache is filled now: the same key of another project, and a hidden key, are read on their own
            Assert.Equal("cont", SettingHelper.GetSetting("CONT", key));
            Assert.Equal(string.Empty, SettingHelper.GetSetting("PROD", key + "_Hidden"));
        }

        [Fact]
        public void SurveyLabelsPerLanguageAndMissingKeysShown()
        {
            // as 031's UIHelper.LabelHelper calls it; outside a request the language is 0 (German)
            Assert.Equal("Umfrage", LabelHelper.GetProgramString(ProjectPrefix.SM_UI, "LblResults_Survey"));
            Assert.Equal("[LabelKey: LblNoSuchLabel]", LabelHelper.GetProgramString(ProjectPrefix.SM_UI, "LblNoSuchLabel"));
            Assert.Equal("Survey", LabelHelper.GetProgramString(ProjectPrefix.SM_UI, 3, "LblResults_Survey", null));
        }

        [Fact]
        public void AesStringRoundTripsWithAShortKey()
        {
            string cipher = SecurityHelper.EncryptStringToString_Aes("contact=42", "secret");
            Assert.NotEqual("contact=42", cipher);
            Assert.Equal("contact=42", SecurityHelper.DecryptStringFromString_Aes(cipher, "secret"));
        }
    }
}
