/*
 * Holds one category together with one of its topics as a serializable data object, with the
 * category values first and the topic values after them. Values are read and set through
 * properties over private fields. ChildCategoriesTopics lets instances nest into a tree, and
 * TopicLanguages carries per-language entries for the topic.
 */
using System;
using System.Collections.Generic;

namespace Renmenex.Contact
{
    /// <summary>
    /// Opts the type into .NET runtime serialization, which covers every instance field, including
    /// the backing fields of the auto-properties. A populated TopicLanguages list serializes only
    /// if TopicLanguage is serializable too.
    /// </summary>
    [Serializable()]
    public class CategoriesTopic 
    {
        private Int32 mCategoryTopicID;
        private Int32 mCategoryTopicStatus;
        private Int32 mCategoryID;
        private String mCategory;
        private Int32 mCategoryPosition;
        private Boolean mCategoryTitle;
        private Boolean mCategoryEditText;

        private Int32 mTopicID;
        private String mTopic;
        private Boolean mTopicChecked;
        private Boolean mTopicObjVisible;
        private Boolean mTopicVisible;
        private String mTopicTitle;
        private Int32 mTopicLevel;
        private Int32 mTopicPosition;
        private Boolean mIndividualLanguage;


        private Boolean mShowText;

        /// <summary>
        /// Null until assigned, so a caller must create the list before adding children.
        /// </summary>
        public List<CategoriesTopic> ChildCategoriesTopics
        {
            get; set;
        }
        /// <summary>
        /// Also null until assigned; nothing in this type fills it.
        /// </summary>
        public List<TopicLanguage> TopicLanguages
        {
            get; set;
        }

        public Int32 CategoryTopicID
        {
            get { return mCategoryTopicID; }
            set { mCategoryTopicID = value; }
        }

        public Int32 CategoryTopicStatus
        {
            get { return mCategoryTopicStatus; }
            set { mCategoryTopicStatus = value; }
        }

        public Int32 CategoryID
        {
            get { return mCategoryID; }
            set { mCategoryID = value; }
        }

        public String Category
        {
            get { return mCategory; }
            set { mCategory = value; }
        }

        public Int32 CategoryPosition
        {
            get { return mCategoryPosition; }
            set { mCategoryPosition = value; }
        }

        public Boolean CategoryTitle
        {
            get { return mCategoryTitle; }
            set { mCategoryTitle = value; }
        }

        public Boolean CategoryEditText
        {
            get { return mCategoryEditText; }
            set { mCategoryEditText = value; }
        }

        public Int32 TopicID
        {
            get { return mTopicID; }
            set { mTopicID = value; }
        }

        public String Topic
        {
            get { return mTopic; }
            set { mTopic = value; }
        }

        public Boolean TopicChecked
        {
            get { return mTopicChecked; }
            set { mTopicChecked = value; }
        }

        public Boolean TopicVisible
        {
            get { return mTopicVisible; }
            set { mTopicVisible = value; }
        }

        public String TopicTitle
        {
            get { return mTopicTitle; }
            set { mTopicTitle = value; }
        }

        public Int32 TopicPosition
        {
            get { return mTopicPosition; }
            set { mTopicPosition = value; }
        }

        public Boolean ShowText
        {
            get { return mShowText; }
            set { mShowText = value; }
        }

        /// <summary>
        /// Only TopicText has an initializer, so it starts as an empty string. The other strings
        /// start as null, the ints at 0 and the flags at false.
        /// </summary>
        private String mTopicText = String.Empty;
        public String TopicText
        {
            get { return mTopicText; }
            set { mTopicText = value; }
        }

        public Boolean IndividualLanguage
        {
            get { return mIndividualLanguage; }
            set { mIndividualLanguage = value; }
        }
    }
}
