using System;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
	/// <summary>
	/// Reads the dash separated link parameter of course and landing pages into course, form,
	/// delivery and object settings.
	/// </summary>
	public class Query
	{
		/// <summary>
		/// Constructor of the Query class
		/// </summary>
		public Query()
		{
			Course = new Renmenex.Contact.Course();
		}
		
		Renmenex.Contact.Course Course;
		Address Address = new Address();
		UtilityCheck UtilityCheck = new UtilityCheck();
		
		/// <summary>
		/// mCourseExternalURL
		/// </summary>
		private string mCourseExternalURL = "";
		/// <summary>
		/// CourseExternalURL: gets and sets mCourseExternalURL
		/// </summary>
		public string CourseExternalURL
		{
			get { return this.mCourseExternalURL; }
			set { this.mCourseExternalURL = value; }
		}
		
		/// <summary>
		/// mFormId
		/// </summary>
		private string mFormID = "1"; 
		/// <summary>
		/// FormId: gets and sets mFormId
		/// </summary>
		public string FormID
		{
			get { return this.mFormID; }
			set { this.mFormID = value; }
		}
		
		/// <summary>
		/// mNLDeliveryId
		/// </summary>
		private string mNLDeliveryID = "0"; 
		/// <summary>
		/// NLDeliveryID: gets and sets mNLDeliveryID
		/// </summary>
		public string NLDeliveryID
		{
			get { return this.mNLDeliveryID; }
			set { this.mNLDeliveryID = value; }
		}
	
		/// <summary>
		/// mLabellingId
		/// </summary>
		private string mLabellingID = "1"; 
		/// <summary>
		/// LabellingID: gets and sets mLabellingId
		/// </summary>
		public string LabellingID
		{
			get { return this.mLabellingID; }
			set { this.mLabellingID = value; }
		}
		
		/// <summary>
		/// mCourseID
		/// </summary>
		private string mCourseID = "0";
		/// <summary>
		/// CourseID: gets and sets mCourseID
		/// </summary>
		public string CourseID
		{
			get { return this.mCourseID; }
			set { this.mCourseID = value; }
		}
		
		/// <summary>
		/// mCourseCaption
		/// </summary>
		private string mCourseCaption = "";
		/// <summary>
		/// CourseCaption: gets and sets mCourseCaption
		/// </summary>
		public string CourseCaption
		{
			get { return this.mCourseCaption; }
			set { this.mCourseCaption = value; }
		}
		
		/// <summary>
		/// mPart
		/// </summary>
		private string mPart = "0";
		/// <summary>
		/// Part: gets and sets mPart
		/// </summary>
		public string Part
		{
			get { return this.mPart; }
			set { this.mPart = value; }
		}
		
		/// <summary>
		/// mObjID
		/// </summary>
		private string mObjID = "";
		/// <summary>
		/// ObjID: gets and sets mObjID
		/// </summary>
		public string ObjID
		{
			get { return this.mObjID; }
			set { this.mObjID = value; }
		}

        /// <summary>
        /// Splits the course Q parameter, loads the course and the newsletter delivery
        /// and returns the result of the contact permission check.
        /// </summary>
        public string CourseSettingsQuery(string Query)
		{
			// Parts beyond the Slots throw IndexOutOfRangeException; missing parts
			// default to "0".
			string[] QueryParts = Query.Split('-');
			string[] Slots = new string[5]; 
			Slots[0] = "0";
			Slots[1] = "0";
			Slots[2] = "0";
			Slots[3] = "0";
			Slots[4] = "0";
			for (int i = 0; i < QueryParts.Length; i++)
			{
				Slots[i] = QueryParts[i];
			}

            this.mPart = Slots[0];
            // Slot 3 is the course id and must be numeric or Convert.ToInt32 throws; checkCourse
            // decides the id that is loaded.
            this.mCourseID = this.Course.checkCourse(Convert.ToInt32(Slots[3]));
            this.LoadCourse(Convert.ToInt32(this.mCourseID));

			// The delivery id is taken only when the check accepts it; otherwise the default "0"
			// or an earlier value stays.
			if (this.UtilityCheck.CheckNewsletterDeliveryID(Slots[4]) == true)
			{
                this.mNLDeliveryID = Slots[4];
			}
			// Slots 1 and 2 go to the permission check with the fixed mode 3, and its result is
			// returned.
			return UtilityCheck.CheckContactPermission(Slots[1], Slots[2], Permission.read);
		}


		/// <summary>
		/// Layout is part-labelling-x-course; slot 2 is returned as it stands, without any check.
		/// </summary>
		public string CourseRegistrationQuery(string Query)
		{
			string[] QueryParts = Query.Split('-');
			string[] Slots = new string[4]; 
			Slots[0] = "0";
			Slots[1] = "0";
			Slots[2] = "0";
			Slots[3] = "0";
			for (int i = 0; i < QueryParts.Length; i++)
			{
				Slots[i] = QueryParts[i];
			}

			mPart = Slots[0];
            mLabellingID = Slots[1];
			mCourseID = Course.checkCourse(Convert.ToInt32(Slots[3]));
            LoadCourse(Convert.ToInt32(this.mCourseID));
            return Slots[2];
		}


        /// <summary>
        /// Layout is two permission values then the object id; only the object id is stored.
        /// </summary>
        public string CourseMailQuery(string Query)
        {
            string[] QueryParts = Query.Split('-');
            string[] Slots = new string[3];
            Slots[0] = "0";
            Slots[1] = "0";
            Slots[2] = "0";
            for (int i = 0; i < QueryParts.Length; i++)
            {
                Slots[i] = QueryParts[i];
            }

            mObjID = Slots[2];
            return UtilityCheck.CheckContactPermission(Slots[0], Slots[1], Permission.read);
        }
      

        /// <summary>
        /// Layout is object-language-delivery and the language is returned. Extra parts are
        /// swallowed by the empty catch after the first three slots are copied.
        /// </summary>
        public string LandingPageQuery(string Query)
		{

            string LanguageID = "0";
            string[] QueryParts = Query.Split('-');
            string[] Slots = new string[3];
            Slots[0] = "0";
            Slots[1] = "0";
            Slots[2] = "0";
            try
            {
                for (int i = 0; i < QueryParts.Length; i++)
                {
                    Slots[i] = QueryParts[i];
                }
            }
            catch
            {
            }

                try
                {
                    mObjID = Slots[0];
                    mNLDeliveryID = Slots[2];
                    LanguageID = Slots[1];
                }
                catch
                {
                }
            return LanguageID;
        }
     
		/// <summary>
		/// Form id, public URL and caption all come from the course object, so FormID changes with
		/// the course loaded.
		/// </summary>
		private void LoadCourse(int CourseID)
		{
			Obj Course = new Obj(CourseID);

            this.mCourseExternalURL = Course.Properties["PublicURL"].Value;
            this.mFormID = Course.Properties["FormID"].Value;
            this.mCourseCaption = Course.Caption;
		}

    }
}
