/*
 * Declares per-client setting reads: all SettingDto entries for a client, or one string value by
 * key.
 */
namespace Renmenex.ContentProperty.Services
{
    using Domain.Setting;
    using System.Collections.Generic;

    public interface ISettingService
    {
        #region Setting
        List<SettingDto> GetAllSetting(int clientId);
        string GetSetting(string key, int clientId);
        #endregion
    }
}
