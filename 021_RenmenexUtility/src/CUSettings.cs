using System;
using System.Configuration;

namespace Renmenex.Utility
{
    /// <summary>
    /// Summary for CUSettings
    /// </summary>
    public class CUSettings
    {
        #region declarations

        #endregion

        #region public functions

        #region app settings

        /// <summary>
        /// Get value in the .Config file for the settings
        /// </summary>
        /// <param name="_aKey"></param>
        /// <param name="_oSetting"></param>
        /// <param name="_oErrorMessage"></param>
        /// <returns></returns>
        public static bool __GetApplicationValue(string _aKey, out string _oSetting, out string _oErrorMessage) {

            try {

                _oSetting = "";

                if (ConfigurationSettings.AppSettings[_aKey] != null)
                {
                    _oSetting = ConfigurationSettings.AppSettings[_aKey];
                    _oErrorMessage = string.Empty;
                    return true;
                }
                else
                {
                    _oSetting = string.Empty;
                    _oErrorMessage = "GetApplicationValue: IS NULL Key: " + _aKey;
                    return false;
                }

            }
            catch (Exception exc) {
                _oSetting = string.Empty;
                _oErrorMessage = "GetApplicationValue: " + exc.Message;
                return false;
            }

        }

        /// <summary>
        /// Get value in the Web.Config file for the settings
        /// </summary>
        /// <param name="_aKey"></param>
        /// <param name="_oSetting"></param>
        /// <returns></returns>
        public static bool __GetApplicationValue(string _aKey, out string _oSetting) {

            string sErrorMessage = "";
            return __GetApplicationValue(_aKey, out _oSetting, out sErrorMessage);

        }

        /// <summary>
        /// Get value in the Web.Config file for the settings
        /// </summary>
        /// <param name="_aKey"></param>
        /// <param name="_oSetting"></param>
        /// <returns></returns>
        public static string __GetApplicationValue(string _aKey) {

            string sSetting = "";
            string sErrorMessage = "";
            __GetApplicationValue(_aKey, out sSetting, out sErrorMessage);
            return sSetting;
        }

        /// <summary>
        /// Set Value in the Web.Config file for the settings
        /// </summary>
        /// <param name="_aKey"></param>
        /// <param name="oSetting"></param>
        /// <param name="_oErrorMessage"></param>
        /// <returns></returns>
        public static bool __SetApplicationValue(string _aKey, string _oSetting, out string _oErrorMessage) {

            try {
                if (ConfigurationSettings.AppSettings[_aKey] != null) {
                    ExeConfigurationFileMap oMap = new ExeConfigurationFileMap();
                    oMap.ExeConfigFilename = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
                    System.Configuration.Configuration oConfig = ConfigurationManager.OpenMappedExeConfiguration(oMap, ConfigurationUserLevel.None);
                    oConfig.AppSettings.Settings[_aKey].Value = _oSetting;
                    oConfig.Save(ConfigurationSaveMode.Modified);
                    ConfigurationManager.RefreshSection("appSettings");
                    _oErrorMessage = string.Empty;
                    return true;
                }
                else {
                    _oErrorMessage = "SetApplicationValue: IS NULL Key: " + _aKey;
                    return false;
                }

            }
            catch (Exception exc) {
                _oErrorMessage = "SetApplicationValue: " + exc.Message;
                return false;
            }

        }

        /// <summary>
        /// Set Value in the Web.Config file for the settings
        /// </summary>
        /// <param name="_aKey"></param>
        /// <param name="oSetting"></param>
        /// <returns></returns>
        public static bool __SetApplicationValue(string _aKey, string _oSetting) {

            string sErrorMessage = "";
            return __SetApplicationValue(_aKey, _oSetting, out sErrorMessage);

        }

        #endregion


        #region config class

        #endregion

        #region MsSql

        #endregion

        #endregion
    }
}
