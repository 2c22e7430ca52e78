/*
 * Names the application settings used by document management, reached as
 * Constants.AppSettingKeys.DocumentManagement members.
 */
namespace Renmenex.ContentUpdate.CUBusinessLogic
{
	/// <summary>
	/// Summary description for Constants.
	/// </summary>
	public class Constants
	{
		#region AppSettingKeys

		/// <summary>
		/// AppSettingKeys
		/// </summary>
		public class AppSettingKeys
		{
			#region DocumentManagement
			public class DocumentManagement
			{
				public static readonly string FILE_DOWNLOAD_HANDLER = "FileDownloadHandler";
				public static readonly string PUBLISHED_FILE_DOWNLOAD_HANDLER = "PublishedFileDownloadHandler";
				public static readonly string ALLOWED_DOMAIN = "AllowedDomain";

				/// <summary>
				/// Unlike the readonly fields above, a const is copied into calling assemblies at
				/// compile time, so changing it needs callers rebuilt.
				/// </summary>
				public const string EXTRANET_CALLBACK_PAGE = "ExtranetCallbackPage";
			}
			#endregion DocumentManagement
		}
		#endregion AppSettingKeys
	}
}
