/*
 * Detects the ASP.NET trust level and restarts the web application, choosing the restart method by
 * that level. GetTrustLevel is computed once and cached in a static field. Below High,
 * RestartAppDomain touches web.config and global.asax through MapPath, which also resolves paths
 * outside a hosting environment. An optional redirect sends the browser back with an apprestart
 * marker.
 */
using System;
using System.IO;
using System.Security;
using System.Web;
using System.Web.Hosting;

namespace Renmenex.Utility {

	public class CUWebApp {

		private static AspNetHostingPermissionLevel? _trustLevel;
		/// <summary>
		/// Demands each level from most to least privileged and keeps the first that does not
		/// throw; if every demand fails, the cached value stays None. Later calls return the cache
		/// without new demands.
		/// </summary>
		public static AspNetHostingPermissionLevel GetTrustLevel() {
			if (_trustLevel == null) {
				_trustLevel = AspNetHostingPermissionLevel.None;

				foreach (var trustLevel in new[] {
                        AspNetHostingPermissionLevel.Unrestricted,
                        AspNetHostingPermissionLevel.High,
                        AspNetHostingPermissionLevel.Medium,
                        AspNetHostingPermissionLevel.Low,
                        AspNetHostingPermissionLevel.Minimal
                    }) {
					try {
						new AspNetHostingPermission(trustLevel).Demand();
						_trustLevel = trustLevel;
						break;
					}
					catch (SecurityException) {
						continue;
					}
				}
			}

			return _trustLevel.Value;
		}

		public static string MapPath(string opath) {
			if (HostingEnvironment.IsHosted) {
				return HostingEnvironment.MapPath(opath);
			}
			else {
                // Outside hosting, "~/App_Data/x.xml" becomes the base directory plus
                // App_Data\x.xml.
                var baseDir = AppDomain.CurrentDomain.BaseDirectory;
				opath = opath.Replace("~/", "").TrimStart("/".ToCharArray()).Replace("/", @"\");
				return Path.Combine(baseDir, opath);
			}
		}

		public static void RestartAppDomain(bool makeRedirect = false, string redirectUrl = "") {
			// High and Unrestricted allow UnloadAppDomain directly; the result of the global.asax
			// touch after it is ignored.
			if (GetTrustLevel() > AspNetHostingPermissionLevel.Medium) {
				HttpRuntime.UnloadAppDomain();

				TryWriteGlobalAsax();
			}
			else {
				// At Medium or lower, the restart depends on ASP.NET noticing a changed file
				// timestamp. Both files must be writable, or an IOException is thrown.
				if (!TryWriteWebConfig()) {
					throw new IOException("Application needs to be restarted due to a configuration change, but was unable to do so."
                                                + Environment.NewLine +
												"To prevent this issue in the future, a change to the web server configuration is required:"
                                                + Environment.NewLine + "- run the application in a full trust environment, or" + Environment.NewLine +
												"- give the application write access to the 'web.config' file.");
				}
				if (!TryWriteGlobalAsax()) {
					throw new IOException("Application needs to be restarted due to a configuration change, but was unable to do so."
                                                + Environment.NewLine +
                                                "To prevent this issue in the future, a change to the web server configuration is required:"
                                                + Environment.NewLine + "- run the application in a full trust environment, or" + Environment.NewLine +
                                                "- give the application write access to the 'Global.asax' file.");
				}
			}

			if (makeRedirect) {
				var context = HttpContext.Current;
				if (context != null) {
					if (string.IsNullOrEmpty(redirectUrl)) {
						redirectUrl = context.Request.Url.AbsoluteUri;
					}

					const string appRestartTag = "apprestart";
					// The apprestart check keeps a restarted page from redirecting again, and a
					// URL that already carries the tag is not redirected at all. Redirect with
					// true ends the current response.
					if (redirectUrl.IndexOf(appRestartTag, StringComparison.OrdinalIgnoreCase) < 0) {
						var redirectTag = appRestartTag + "=1";
						if (redirectUrl.IndexOf("?", StringComparison.OrdinalIgnoreCase) > 0) {
							redirectUrl = redirectUrl + "&" + redirectTag;
						}
						else {
							redirectUrl = redirectUrl + "?" + redirectTag;
						}
						context.Response.Redirect(redirectUrl, true);
					}
				}
			}
		}

		private static bool TryWriteWebConfig() {
			try {
				File.SetLastWriteTimeUtc(MapPath("~/web.config"), DateTime.UtcNow);
				return true;
			}
			catch (Exception) {
				return false;
			}
		}

		private static bool TryWriteGlobalAsax() {
			try {
				File.SetLastWriteTimeUtc(MapPath("~/global.asax"), DateTime.UtcNow);
				return true;
			}
			catch (Exception) {
				return false;
			}
		}

	}

}
