using System;
using System.Collections.Generic;
using Renmenex.Labelling;


namespace Renmenex.ContentUpdate.CUBusinessLogic
{

	/// <summary>
	/// Provides information about the fields to display in the document management table.
	/// </summary>
	public class DocumentManager_FieldToDisplay
	{
		/// <summary>
		/// Name of the file property holding the fields to display in the table.
		/// </summary>
		public const string FieldsToDisplayInTable = "FieldsToDisplayOnDocumentManagerTable";
		/// <summary>
		/// Name of the file property holding the fields to edit.
		/// </summary>
		public const string FieldsToEdit = "FieldsToEditInDocumentManager";
		/// <summary>
		/// Name of the file property holding the fields to display on the information page.
		/// </summary>
		public const string FieldToDisplayOnInformation = "FieldToDisplayOnInformation";

		/// <summary>
		/// The labelling module.
		/// </summary>
		private Renmenex.Labelling.Labelling CULabelling;

		/// <summary>
		/// The raw field string as configured.
		/// </summary>
		private string originalStringValue;

		// Methods:
		#region Methods

		/// <summary>
		/// Initializes a new instance of the DocumentManager_FieldToDisplay clas.
		/// </summary>
		/// <param name="originalStr"></param>
		/// <param name="language"></param>
		public DocumentManager_FieldToDisplay(string originalStr, int language)
		{
			originalStringValue = originalStr;

			Init_Lang(language);
		}

		/// <summary>
		/// Initializes CULabelling.
		/// </summary>
		/// <param name="language"></param>
		private void Init_Lang(int language)
		{
			this.LanguageID = language;
			CULabelling = new Renmenex.Labelling.Labelling(this.LanguageID);
		}

		/// <summary>
		/// Defines the type of the field.
		/// </summary>
		public FieldDataOrigin FieldType
		{
			get
			{
				if (originalStringValue.StartsWith("file:"))
				{
					return FieldDataOrigin.CUFileProperty;
				}
				else
				{
					return FieldDataOrigin.CUProperty;
				}
			}
		}

		/// <summary>
		/// Returns the raw fieldname.
		/// </summary>
		public string FieldName
		{
			get
			{
				if (FieldType == FieldDataOrigin.CUFileProperty)
				{
					return originalStringValue.Remove(0, 5);
				}
				else
				{
					return originalStringValue;
				}
			}
		}

		/// <summary>
		/// Returns a human readable title for the field.
		/// </summary>
		public string TitleCaption
		{
			get
			{
				return ResolveFieldTitle();
			}
		}

		/// <summary>
		/// Contains the number of rows that should be available for input for this field.
		/// </summary>
		private string FieldRowsCountValue;
		/// <summary>
		/// Get: Returns the number of rows that should be available for input for this field.
		/// Set: Set the number of rows that should be available for input for this field.
		/// </summary>
		public string FieldRowsCount 
		{
			get
			{
				return FieldRowsCountValue;
			}
			set
			{
				FieldRowsCountValue = value;
			}
		}

		/// <summary>
		/// Returns and set the language ID.
		/// </summary>
		private int LanguageIDValue;
		public int LanguageID
		{
			get
			{
				return LanguageIDValue;
			}
			set
			{
				LanguageIDValue = value;
			}
		}


		/// <summary>
		/// Get and set the unique ID of the selected field i.e. "test_jpg_0"
		/// </summary>
		private string idValue;
		public string ID
		{
			get
			{
				return this.idValue;
			}
			set
			{
				this.idValue = value;
			}
		}


		/// <summary>
		/// Returns the raw fieldname.
		/// </summary>
		public string OriginalString
		{
			get
			{
				return originalStringValue;
			}
		}


		/// <summary>
		/// Returns a human readable title for this field.
		/// </summary>
		/// <returns></returns>
		protected string ResolveFieldTitle()
		{
			string returnValue = null;
			returnValue = this.FieldName;
			
			// resolve cufile property captions
			if (FieldType == FieldDataOrigin.CUFileProperty)
			{
				if(returnValue.ToLower()== "size")
				{ returnValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Size"),false); }
				else if (returnValue.ToLower()== "filetype")
				{ returnValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Filetype"),false); }
				else if (returnValue.ToLower()== "caption")  
				{ returnValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Caption"),false); }
				else if (returnValue.ToLower()== "filename")
				{ returnValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Filename"),false); }		
				else if (returnValue.ToLower()== "date")
				{ returnValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Date"),false); }
				else if (returnValue.ToLower()== "author")
				{ returnValue =UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Author"),false); }
				else if (returnValue.ToLower()== "legend")
				{ returnValue =UtilCommon.ConvertSpecialCharacterToHtmlEntites(CULabelling.getString("FileManager_FileProperty_Legend"),false); }				
				else
				{
					// unknown property: show the possible values instead of an empty title
					returnValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites("Unknown File:Property configured! Possible values are: size, filetype, caption, filename, date, author, legend",false);
				}			
			}

			return returnValue;
		}
		#endregion Methods




		#region Fields

		public enum FieldDataOrigin
		{
			CUProperty,
			CUFileProperty
		}

		#endregion Fields
		// Static Methods:
		#region Static Methods
		/// <summary>
		/// Creates the field objects for a comma separated list of field names.
		/// </summary>
		/// <param name="fieldsString"></param>
		/// <param name="masterEntry"></param>
		/// <param name="language"></param>
		/// <returns></returns>
		private static List<DocumentManager_FieldToDisplay> ResolveFieldsToDisplay(Container masterEntry, string fieldsString, int language)
		{
			List<DocumentManager_FieldToDisplay> returnValue = new List<DocumentManager_FieldToDisplay>();
			
			// get entries to display from CU properties if available
		
			string[] fields;
			
			if (!string.IsNullOrEmpty(fieldsString))
			{
				fields = fieldsString.Split(',');
				foreach (string field in fields)
				{
					string tmpField = field.Trim();

					DocumentManager_FieldToDisplay tmpDMfield = new DocumentManager_FieldToDisplay(tmpField, language);

					if (tmpDMfield.FieldType == FieldDataOrigin.CUProperty) 
					{ tmpDMfield.FieldRowsCount = masterEntry.FindObj(tmpField).LoadProperties("Rows")[1].Value; }

					returnValue.Add(tmpDMfield);
				}
			}

			return returnValue;
		}


		/// <summary>
		/// Returns all fields that should be displayed in the documentmanager table for the given container, as objects
		/// </summary>
		/// <param name="container"></param>
		/// <param name="language"></param>
		/// <returns></returns>
		public static List<DocumentManager_FieldToDisplay> GetTableFieldsByContainer(Container container, int language)
		{
			return GetFieldsByPropertyForContainerID(FieldsToDisplayInTable, container, language);
		}



		/// <summary>
		/// Gets the fields to display on detail page seleciton from documentmanager 
		/// </summary>
		/// <param name="container"></param>
		/// <param name="language"></param>
		/// <returns></returns>
		public static List<DocumentManager_FieldToDisplay> GetDetailFieldsByContainer(Container container, int language)
		{
			return GetFieldsByPropertyForContainerID(FieldsToEdit, container, language);
		}


		/// <summary>
		/// Gets the fields to display on information page seleciton from documentmanager 
		/// </summary>
		/// <param name="container"></param>
		/// <param name="language"></param>
		/// <returns></returns>
		public static List<DocumentManager_FieldToDisplay> GetInfoFieldByContainer(Container container, int language)
		{
			return GetFieldsByPropertyForContainerID(FieldToDisplayOnInformation, container, language);
		}


		/// <summary>
		/// Returns all document-fields bound to the given container as objects
		/// </summary>
		/// <param name="propertyName"></param>
		/// <param name="masterEntry"></param>
		/// <param name="language"></param>
		/// <returns></returns>
		private static List<DocumentManager_FieldToDisplay> GetFieldsByPropertyForContainerID(string propertyName, Container masterEntry, int language)
		{

			try
			{
				if(masterEntry.Files != null && masterEntry.Files.Count > 0)
				{
					try
					{
						return ResolveFieldsToDisplay(masterEntry, masterEntry.Files[1].Properties[propertyName].Value, language);
					}
					catch (Exception)
					{
					}
				}
			}
			catch
			{
			}
			return new List<DocumentManager_FieldToDisplay>();
		}
		#endregion Static Methods
	}
}
