using System.Web;

namespace Renmenex.ProductAdmin
{
    /// <summary>
    /// This is implemented by editable screens so that a host can clear, save, reload and validate
    /// them in the same way. Each method reports success as a bool.
    /// </summary>
    public interface ICooperate
    {
        /// <summary>
        /// 清空
        /// </summary>
        /// <returns></returns>
        bool Clear();

        /// <summary>
        /// 儲存
        /// </summary>
        /// <returns></returns>
        bool Save();

        /// <summary>
        /// 重新載入畫面
        /// </summary>
        /// <returns></returns>
        bool Reload();

        /// <summary>
        /// 資料驗證
        /// </summary>
        /// <returns></returns>
        bool IsValidate();
    }
}
