using System;
using System.Collections.Generic;



namespace Renmenex.ContentUpdate.CUBusinessLogic
{

	/// <summary>
	/// Summary description for Action.
	/// </summary>
	public class Action
	{
		#region ActionEnums
		/// <summary>
		/// The actions that are possible for document management
		/// </summary>
		public enum ActionEnum
		{
			/// <summary>
			/// File can be downloaded without check-out
			/// </summary>
			DowloadingForViewing = 1,
			/// <summary>
			/// File can be downloaded for editing
			/// </summary>
			DownloadForEditing,
			/// <summary>
			/// File can be replaced using check-out user
			/// </summary>
			ReplaceWithNewDocument,
			/// <summary>
			/// Information about the document can be editedt 
			/// </summary>
			EditDocumentInformation,
			/// <summary>
			/// Documens can be deleted/unlinked
			/// </summary>
			DeleteDocument,
			/// <summary>
			/// User can upload a single document
			/// </summary>
			UploadSingleDocument,
			/// <summary>
			/// User can upload multiple documents
			/// </summary>
			UploadMultipleDocuments
		}
		#endregion ActionEnums


		#region PublicProperties
		private int actionId;
		private string description;
		/// <summary>
		///  PK. The action id
		/// </summary>
		public int ActionId
		{
			get
			{
				return actionId;
			}
			set
			{
				actionId = value;
			}
		}
		/// <summary>
		/// The description of the action
		/// </summary>
		public string Description
		{
			get
			{
				return description;
			}
			set
			{
				description = value;
			}
		}

		#endregion PublicProperties

		#region Static methods
		/// <summary>
		/// Returns true if the user has the right to perform the action on the Obj (container)
		/// </summary>
		/// <param name="action"></param>
		/// <param name="userID"></param>
		/// <param name="objId"></param>
		/// <returns></returns>
		public static bool AllowUserToDoActionOnObj(ActionEnum action, int userID, int objId)
		{
			bool retVal = true;
			Obj obj = new Obj();
			obj.Load(objId);
			// Check checkout state of file
			if (obj.ClassId == (int)CUClass.Container)
			{
				File file = obj.Files[1];
				if(DisallowedActionsBasedOnCheckOutState(file, userID).Contains((int)action))
				{
					return false;
				}
			}
			else if (obj.ClassId == (int)CUClass.File) // need this check when there is a file that is not linked to any containers
			{
				File file = new File(); 
				file.Load(obj.Id);
				if (DisallowedActionsBasedOnCheckOutState(file, userID).Contains((int)action))
				{
					return false;
				}
			}
			// load all categories topics ids.
			List<string> list = obj.GetCategoriesTopicsList();
			// Get user rights ids
			string rights  = Renmenex.SessionState.CUSessionState.GetUserRightIds(userID, list);
			List<int> tmpList = new List<int>();
			if(!string.IsNullOrEmpty(rights))
			{
				string[] ids = rights.Split(',');
				for(int i = 0; i < ids.Length; i++)
				{
					// GetAllowedIds
					Right right = new Right();
					right.rights_id = int.Parse(ids[i]);
					Right r = right;
					// SetAllowedIds

					foreach(int y in r.GetDocumentManagementActionIds())
					{
						if (!tmpList.Contains(y))
						{
							tmpList.Add(y);
						}
					}

				}
			}



			if(!tmpList.Contains((int)action))
			{
				return false;
			}

			return retVal;
		}



		/// <summary>
		/// Returns true if the user has the right to perform the action on the file directly
		/// </summary>
		/// <param name="action"></param>
		/// <param name="userID"></param>
		/// <param name="file"></param>
		/// <returns></returns>
		public static bool AllowUserToDoActionOnFile(ActionEnum action, int userID, File file)
		{

			// Check checkout state of file
			if (file.ClassId == (int)CUClass.File) // need this check when there is a file that is not linked to any containers
			{
				if (DisallowedActionsBasedOnCheckOutState(file, userID).Contains((int)action))
				{
					return false;
				}
			}

			// based upon a file get its container
			Obj container = file.ParentObjects[file.ParentObjects.Count];
			
			// load all categories topics ids.
			List<string> list = container.GetCategoriesTopicsList();
			// Get user rights ids
			string rights  = Renmenex.SessionState.CUSessionState.GetUserRightIds(userID, list);

			if(!string.IsNullOrEmpty(rights))
			{
				string[] ids = rights.Split(',');
				for(int i = 0; i < ids.Length; i++)
				{
					// GetAllowedIds
					Right right = new Right();
					right.rights_id = int.Parse(ids[i]);
					Right r = right;
					// SetAllowedIds

					foreach(int y in r.GetDocumentManagementActionIds())
					{
						if (y == (int)action)
						{
							return true;
						}
					}

				}
			}


			return false;
		}



		/// <summary>
		/// Returns a list containing actions that are not allowed based on the file's check out state
		/// </summary>
		/// <param name="file"></param>
		/// <param name="userID"></param>
		/// <returns></returns>
		static List<int> DisallowedActionsBasedOnCheckOutState(File file, int userID)
		{
			List<int> nonAllowedActions = new List<int>();
			CubFile cubFile =  file.GetCubFile(); 
			if(userID >= 0)
			{
				string state = cubFile.GetCheckedOutState(userID);
				if (state == "self")// current user is the checked out user
				{
					// only downloading for viewing is not allowed
					nonAllowedActions.Add((int)ActionEnum.DowloadingForViewing);
				}
				else if (state == "other")// other user than current check out user then dont allow any action
				{
					foreach(Renmenex.ContentUpdate.CUBusinessLogic.Action.ActionEnum action in Enum.GetValues(typeof(Renmenex.ContentUpdate.CUBusinessLogic.Action.ActionEnum)))
					{
						nonAllowedActions.Add((int)action);
					}

					// can still download for viewing
					nonAllowedActions.Remove((int)ActionEnum.DowloadingForViewing);
				}
			}
			

			return nonAllowedActions;
		}
		#endregion Static methods
	}
}
