// System.IO stands outside the namespace so that File is this program's CU file, not System.IO.File.
using System.IO;

namespace Renmenex.ContentUpdate.CUBusinessLogic
{

	#region Using Directives

	using System;
	using System.Data.SqlClient;
	using DetailFileInfo;
	using Labelling;

	#endregion Using Directives

	/// <summary>
	/// Summary description for FileUpload.
	/// </summary>
	public class FileUpload
	{

		/// <summary>
		/// The labelling module.
		/// </summary>
		private Labelling CULabelling = new Labelling(0);

		/// <summary>
		/// File id
		/// </summary>
		public int FileID = 0;

		/// <summary>
		/// Whether an existing file is overridden
		/// </summary>
		public bool isOverride = false;
		
        /// <summary>
        /// Used to establish connection with database using the connection string
        /// defined in web.config
        /// </summary>
		private SqlConnection conn = new SqlConnection(Utility.ConnString);

		/// <summary>
		/// The selected file type
		/// </summary>
		public string selectedFileType = "";
		
        string message = "";
        /// <summary>
        /// default - false, true - if editor validation failed. Used to determine
        /// whether or not to a javascript alert message is written to the web page.
        /// </summary>
		bool ValidationVisible = false;
        /// <summary>
        /// To store the url of the uploaded file. Used by the wysiwyg editor to preview
        /// the image from the 'ADD LINK' dialog box
        /// </summary>
        public string previewLinkFileUrl;
        /// <summary>
        /// To store javascript code used for initialising html editor
        /// </summary>
        public string ClientScriptString;
        /// <summary>
        /// Stores the onload javascript code.
        /// </summary>
        public string strOnLoad;
		
        /// <summary>
        /// Language
        /// </summary>
        public string lang;

        /// <summary>
        /// Default - false, true - if file was uploaded from the wysiwyg editor. 
        /// </summary>
		bool IsFromWysiwyg = false; 

		private string imageidValue = "";
		

		/// <summary>
		///  Gets the userid from the session id
		/// </summary>
        /// <param name="token"> session token </param>
		/// <returns></returns>
        private static int GetUserIDFromCurrentToken(string token)
        {
            int UserID = 0;

            return UserID;
        }

		/// <summary>
		/// Saves a file to the database and the filestore and then inserts a
		/// reference to the Cub_Files table where all file details are saved.
		/// </summary>
		/// <param name="overwrite"></param>
		/// <param name="language"></param>
		/// <param name="File"></param>
		/// <param name="postedFile"></param>
		/// <param name="userID"></param>
		public void NewUpdateFile(bool overwrite, int language, File File, HttpPostedFile postedFile, int userID)
		{
			File.LanguageCode = language;
			if(postedFile != null)
			{
				try
				{
					string oldFilename = File.Properties["filename"].Value;
					string path = File.Properties["templatepath"].Value;
					if (string.IsNullOrEmpty(path.Trim())) 
					{
						return;
					}
						
					// Set maximum file size for system
					var maxSize = 1024000;
					if(!string.IsNullOrEmpty(Utility.GetSettingValue("MaxFileSizeInBytes")))
					{
						// use custom file size configured
						if(!Int32.TryParse(Utility.GetSettingValue("MaxFileSizeInBytes"),out maxSize))
						{
							maxSize = 1024000;
						}
					}

					if(postedFile.ContentLength > maxSize)
					{
						return;
					}
						
					string filename = Path.GetFileName(postedFile.FileName);
						
					string contentType = filename;
					decimal filesize = Convert.ToDecimal(postedFile.ContentLength / 1000);

					string extension = Path.GetExtension(filename);

					// may not be in for instance db file store
					if (extension.Length > 0)
					{
						extension = extension.Replace(".", "");
					}

					contentType = Utility.ReplaceCharacter(contentType, false);	
					string referFilename = string.Empty;	
					if (overwrite == false)							
					{
						contentType = SaveFile(UtilCommon.GetValidFilename(contentType, "file", false), File, postedFile, "", userID);
						
						referFilename = Utility.ReplaceCharacter(filename);		

						Insert_CubFile(File, contentType, oldFilename, referFilename, extension, filesize, userID);
						if (!string.IsNullOrEmpty(oldFilename))
							UpdateStatus_CubFile(File, oldFilename, userID);
						UpdateStatus_CubFile(File, contentType, userID);
					}
					else
					{
						if(UtilCommon.HaveNonASCIIChar(contentType))
						{
							CubFile CubFile_Temp = new CubFile();
							CubFile_Temp.LoadByReferFilePath(path, contentType, File.FileStore);
							if(!string.IsNullOrEmpty(CubFile_Temp.FileName))
							{
								contentType = CubFile_Temp.FileName;
								referFilename = CubFile_Temp.ReferFileName;
							}
							else
							{
								referFilename = Utility.ReplaceCharacter(filename);
								contentType = UtilCommon.GetValidFilename(contentType, "file", false);
							}
						}

						contentType = SaveFile(UtilCommon.GetValidFilename(contentType, "file", false), File, postedFile, "", userID);
						

						bool ret = Override_CubFile(File, contentType, referFilename, filesize, userID);
						if (ret == false) 
						{
							Insert_CubFile(File, contentType, oldFilename, referFilename, extension, filesize, userID);
						}
					
						// if overwriting file, the filename is the same as the old one.
						// So only update status of one file
						if (!string.IsNullOrEmpty(oldFilename))
							UpdateStatus_CubFile(File, oldFilename, userID);
						UpdateStatus_CubFile(File, contentType, userID);
					}

					// Create PDF small pics
					if (UtilCommon.IsSettingTrue("PDFBrowser") &&
						contentType.ToLower().LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) == contentType.Length - 4 &&
						(File.Properties["UsePDFBrowser"].Value == "1" || File.Properties["UsePDFBrowser"].Value == "true"))
					{
						UtilFile.SendPDFConvertRequest(File);
					}
				}
				catch (Exception err)
				{
					DevLog.Write("FileUpload.NewUpdateFile", "Message:" + err.Message);
					string myString = CULabelling.getString("UploadFileFailedMessage") + "-" + err.Message;
					throw new Exception(myString, err);
				}
			}
		}



		/// <summary>
		/// Reads the InputStream's bytes and copies to a byte array.
		/// </summary>
		/// <param name="stream"></param>
		/// <returns></returns>
		public static byte[] ReadToEnd(Stream stream)
		{
			long originalPosition = stream.Position;

			byte[] readBuffer = new byte[4096];

			int totalBytesRead = 0;
			int bytesRead;

			while ((bytesRead = stream.Read(readBuffer, totalBytesRead, readBuffer.Length - totalBytesRead)) > 0)
			{
				totalBytesRead += bytesRead;

				if (totalBytesRead == readBuffer.Length)
				{
					int nextByte = stream.ReadByte();
					if (nextByte != -1)
					{
						byte[] temp = new byte[readBuffer.Length * 2];
						Buffer.BlockCopy(readBuffer, 0, temp, 0, readBuffer.Length);
						Buffer.SetByte(temp, totalBytesRead, (byte)nextByte);
						readBuffer = temp;
						totalBytesRead++;
					}
				}
			}

			byte[] buffer = readBuffer;
			if (readBuffer.Length != totalBytesRead)
			{
				buffer = new byte[totalBytesRead];
				Buffer.BlockCopy(readBuffer, 0, buffer, 0, totalBytesRead);
			}
			return buffer;
		}



		/// <summary>
		/// Saves the file either to the database or the file system.
		/// </summary>
		/// <param name="filename"></param>
		/// <param name="File"></param>
		/// <param name="postedFile"></param>
		/// <param name="legend"></param>
		/// <param name="userID"></param>
		/// <returns></returns>
		private string SaveFile(string filename, File File, HttpPostedFile postedFile, string legend, int userID)
		{
			string path = System.Web.HttpContext.Current.Server.MapPath(File.Properties["templatepath"].Value);
			// Ensure trailing backslash.
			if (path.EndsWith(@"\") == false)
				path += @"\";
			string ContentType = postedFile.ContentType;
			string FileType = Path.GetExtension(postedFile.FileName);
			int FileSize = postedFile.ContentLength;
			if (FileTypeTest(FileType))
			{
				if (File.FileStore == FileStoreStatus.Database)
				{
					DBFile objDBFile = new DBFile();
					byte[] FileData = new byte[FileSize];
					objDBFile.Filename = filename;
					objDBFile.Path = File.Properties["templatepath"].Value;
					objDBFile.Filetype = FileType.Replace(".","").Trim();
					objDBFile.Size = FileSize;
					objDBFile.Counter = 0;
					objDBFile.ContentType = ContentType;
					objDBFile.CreationDate = DateTime.Now;

					// If Dbfile type save in dbfile
					try
					{
						postedFile.InputStream.Read(FileData, 0, FileSize);

						objDBFile.File = FileData;

						objDBFile.Save();

						File.Properties["Date"].Value = objDBFile.CreationDate.ToString();	
					}
					catch (Exception)
					{
						throw;
					}
				}
					// If File type save in file
				else
				{
					var fs = new FileStream(path+filename, FileMode.Create, FileAccess.Write, FileShare.Write);
					using (fs)
					{
						var fileBytes = ReadToEnd(postedFile.InputStream);
						fs.Write(fileBytes,0,fileBytes.Length);
					}

					var cFile = new DetailFileInfo.CFileInfo(path + filename);
					
					File.Properties["Author"].Value = Security.GetUploadAuthor(userID);
					File.Properties["Date"].Value = cFile.FileModificationDate + "";
				}

				File.Properties["size"].Value = Convert.ToInt32(FileSize / 1000) + "";		
				File.Properties["filetype"].Value = FileType.Replace(".", "");
				File.FileName = filename;
				File.Properties["Legend"].Value = UtilCommon.ConvertSpecialCharacterToHtmlEntites(legend, false);


				// set valid flag when saving - otherwise container will disappear
				foreach (Relation objRel in File.Relations)
				{
						objRel.Status = RelationStatus.Changed;
				}
			}
			
			return filename;
		}



		/// <summary>
		/// If insert the File into the Cub_Files table
		/// </summary>
		/// <param name="File"></param>
		/// <param name="fileName"></param>
		/// <param name="oldFileName"></param>
		/// <param name="referFilename"></param>
		/// <param name="fileType"></param>
		/// <param name="fileSize"></param>
		/// <param name="userID"></param>
		private void Insert_CubFile(File File, string fileName, string oldFileName, string referFilename, string fileType, decimal fileSize, int userID)
		{
			// search file in DB
			CubFile CubFile = new CubFile();
			string templatepath = File.Properties["Templatepath"].Value;
			// if the file name has non ascii characters, search by the refer file name
			CubFileObject objCubFileObject;
			if(UtilCommon.HaveNonASCIIChar(referFilename))
			{
				CubFile.LoadByReferFilePath(templatepath, referFilename, File.FileStore);
			}
			else
			{
				CubFile.LoadByFilePath(templatepath, fileName, File.FileStore);
			}

			// if the file doesnt exist yet, then insert it
			if (CubFile.FileID <= 0)
			{
				CubFile.Path = File.Properties["path"].Value;
				CubFile.TemplatePath = templatepath;
				CubFile.FileName = fileName;
				CubFile.ReferFileName = referFilename;
				CubFile.FileSize = fileSize;
				CubFile.FileType = fileType;
				CubFile.Disabled = false;
				CubFile.Inused = true;
				CubFile.Hide = false;
				CubFile.LastUser = userID;
				CubFile.Created = DateTime.Now;
				CubFile.Modified = CubFile.Created;
				// if this file is an file upload into DB
				CubFile.Fk_DocumentStore_id = GetFk_Document_id(File, fileName);

				CubFile.Insert();
			}
			else
			{
				CubFile.FileSize = fileSize;
				CubFile.Disabled = false;
				CubFile.Inused = true;
				CubFile.Hide = false;
				CubFile.LastUser = userID;
				CubFile.Update();
			}

			// save reference to CubCubFileObject

			objCubFileObject = new CubFileObject();
			objCubFileObject.Insert(CubFile.FileID, File.Id, File.LanguageCode, File.Web.ClassId, File.Web.Id, CubFile.LastUser);

			// update Cub_File UsageCount
			CubFile.UpdateUsageCount();

			if (!oldFileName.Equals(fileName))
			{
				// update Cub_File UsageCount for oldFile that has been replaced
				UpdateUsageCountForOldFile( File,  oldFileName);
			}
		}



		/// <summary>
		/// Returns the id of the file in the given file list that refers to the given file name, or -1.
		/// </summary>
		/// <param name="fileList"></param>
		/// <param name="fileName"></param>
		/// <returns></returns>
		public int FindExistingFileId(ObjectSet fileList, string fileName)
		{
			Container master = fileList.GetMaster();
			File file = master.Files[1];

			// Templatepath (which is to tell where the file is from the content type) is uniquely defined
			string Templatepath = file.Properties["Templatepath"].Value;

			CubFile cubFile = new CubFile();
			cubFile.LoadByFilePath(Templatepath, fileName, file.FileStore);

			int retVal = -1;
			if (cubFile.FileID > 0) 
			{
				retVal = CubFileObject.FindFileIdInObjectSetChildrenByCubFileId(cubFile.FileID, fileList.Id);
			}

			return retVal;
		}



		/// <summary>
		/// FindExistingFile
		/// </summary>
		/// <param name="fileList"></param>
		/// <param name="fileName"></param>
		/// <returns></returns>
		public File FindExistingFile(ObjectSet fileList, string fileName)
		{
			int fileId = FindExistingFileId(fileList, fileName);
			File retVal = null;
			if (fileId > 0)
			{
				retVal = new File();
				retVal.Load(fileId);
			}
			return retVal;
		}



		/// <summary>
		/// Will update/override a CubFile in the DB and filesystem
		/// </summary>
		/// <param name="File"></param>
		/// <param name="fileName"></param>
		/// <param name="referFilename"></param>
		/// <param name="fileSize"></param>
		/// <param name="UserID"></param>
		/// <returns></returns>
		bool Override_CubFile(File File, string fileName, string referFilename, decimal fileSize, int UserID)
		{
			bool ret = false;
			// if page exists, then set true for inused and false for disabled

			// search file in DB
			CubFile CubFile = new CubFile();
			string templatepath = File.Properties["Templatepath"].Value;
			CubFile.LoadByFilePath(templatepath, fileName, File.FileStore);

			if (CubFile.FileID > 0)
			{
				ret = true;
				CubFile.ReferFileName = referFilename;
				CubFile.FileSize = fileSize;
				CubFile.Inused = true;
				CubFile.Hide = false;
				CubFile.LastUser = UserID;
				CubFile.Modified = DateTime.Now;
				CubFile.Update();
			}
			return ret;
		}



		/// <summary>
		/// UpdateStatus_CubFile.
		/// </summary>
		/// <param name="File"></param>
		/// <param name="fileName"></param>
		/// <param name="userID"></param>
		void UpdateStatus_CubFile(File File, string fileName, int userID)
		{
			string templatepath = File.Properties["Templatepath"].Value;

			// check if this file is used in another container as well.

			// Status.None if there's no connection to a container
			// Status.Enable or Status.Disable if there is connection already to a container
			Status status = File.CheckFileStatus(templatepath, fileName, File.FileStore);

			// Save in lnk_file_entry the new CubFile and the content container
			CubFile CubFile = new CubFile();
			CubFile.LoadByFilePath(templatepath, fileName, File.FileStore);
			if (CubFile.FileID > 0)
			{
				try
				{
					CubFileObject objCubFileObject = new CubFileObject();
					objCubFileObject.Insert(CubFile.FileID, File.Id, File.LanguageCode, File.Web.ClassId, File.Web.Id, userID);
					// update Cub_File UsageCount
					CubFile.UpdateUsageCount();
				}
				catch(Exception ex)
				{
					DevLog.Write("UpdateStatus_CubFile", "error: " + ex.Message);
				}

				if (status != Status.None)
				{
					CubFile.Inused = true; // true even CubFile.disabled = true
				}
				else
				{
					CubFile.Inused = false;
					CubFile.Disabled = false; // set false if CubFile disabled before, ready for re-upload
				}
				CubFile.Hide = false;
				CubFile.LastUser = userID;
				CubFile.Update();
			}
		}



		/// <summary>
		/// UpdateUsageCountForOldFile.
		/// </summary>
		/// <param name="File"></param>
		/// <param name="oldFilename"></param>
		void UpdateUsageCountForOldFile(File File, string oldFilename)
		{
			CubFile CubFile = new CubFile();
			CubFile.LoadByFilePath(File.Properties["templatepath"].Value, oldFilename, File.FileStore);
			CubFile.UpdateUsageCount();
		}



		/// <summary>
		/// Tests if a given file's type can be uploaded/saved in the database.
		/// </summary>
		/// <param name="fileType"></param>
		/// <returns></returns>
		public bool FileTypeTest(string fileType)
		{

			bool ret = false;
			string buffer="";
			string[] deny=null;
			ret=true;

			if(!string.IsNullOrEmpty(fileType))
			{

				buffer = "asa,asax,ascx,ashx,asmx,asp,aspx,axd,ade,adp,bas,bat,cer,chm,cfm,cmd,com,config,cpl,crt,cshtml,exe,hlp,hta,inf,ins,isp,js," +
					"jse,jsp,lnk,mda,mde,mdz,msc,msi,msp,mst,pcd,php,php3,pif,reg,scr,sct,shs,shtml,stm,svc,url,vb,vbe,vbhtml,vbs,wsc,wsf,wsh";


				deny = buffer.Split(',');

				foreach (string s in deny) 
				{
					if(s==fileType.ToLower().TrimStart('.'))
					{
						ret=false;
						break;
					}
				}

			}

			return ret;

		}



		/// <summary>
		/// Returns the id of the database file for the given file name, or 0 if the file is not stored in the database.
		/// </summary>
		/// <param name="File"></param>
		/// <param name="fileName"></param>
		/// <returns></returns>
		private int GetFk_Document_id(File File, string fileName)
		{
			int retVal = 0;

			if (File.FileStore == FileStoreStatus.Database)
			{
				DBFile dbFile = new DBFile();
				dbFile.Path = File.Properties["templatepath"].Value;
				dbFile.Filename = fileName;
				dbFile.Search();
				retVal = dbFile.ID;
			}

			return retVal;
		}


	}
}
