using System;
using System.IO;
using System.Web;



namespace Renmenex.ContentUpdate.CUBusinessLogic
{
	/// <summary>
	/// FileHandlingUtility
	/// </summary>
	public class FileHandlingUtility
	{

		/// <summary>
		/// Sends the given file to the client as an attachment.
		/// </summary>
		/// <param name="fileName"></param>
		/// <returns></returns>
		public static HttpResponse DownloadFile(string fileName)
		{
			
			
            HttpResponse resp = new HttpResponse(new StreamWriter(new MemoryStream()));
			FileInfo fi = new FileInfo(fileName);
			
			if (fi.Exists)
			{
				long fileLength = fi.Length;

                HttpContext.Current.Response.ClearContent();
                HttpContext.Current.Response.ContentType = MimeType(Path.GetExtension(fileName));
				HttpContext.Current.Response.AddHeader("Content-Disposition", string.Format("attachment; filename = {0}",Path.GetFileName(fileName)));
				HttpContext.Current.Response.AddHeader("Content-Length", fileLength.ToString("F0"));

			
			
					
				// Use TransmitFile to send the file as RAW data and avoid large memory consumption
				HttpContext.Current.Response.TransmitFile(fileName);
				HttpContext.Current.Response.End();


                resp.ClearContent();
                resp.ContentType = MimeType(Path.GetExtension(fileName));
                resp.AddHeader("Content-Disposition", string.Format("attachment; filename = {0}", Path.GetFileName(fileName)));
                resp.AddHeader("Content-Length", fileLength.ToString("F0"));
                // Use TransmitFile to send the file as RAW data and avoid large memory consumption
                resp.TransmitFile(fileName);
                resp.End();

			}
			else
			{
				HttpContext.Current.Response.End();
			}


            return resp;
		}

		/// <summary>
		/// Looks up the MIME type of a file extension in the registry.
		/// </summary>
		/// <param name="Extension"></param>
		/// <returns></returns>
		static string MimeType(string Extension)
		{

			string mime = "application/octet-stream";
			if (string.IsNullOrEmpty(Extension))
			{
				return mime;
			}
			string ext = Extension.ToLower();

			Microsoft.Win32.RegistryKey rk =
				Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext);
			if (rk != null && rk.GetValue("Content Type") != null )
				mime = rk.GetValue("Content Type").ToString();
			return mime;
		}
	}
}
