/*
 * Builds and queries an in-memory tree of categories, topics and per-topic languages for one form
 * language, an optional form and an optional contact, and tracks which nodes and languages are
 * checked. The main constructor loads the tree level by level through CategoriesTopics. If a
 * change request is given, it then marks the entries recorded in the contact log.
 * HierarchyAsFlatList turns the tree into indented rows for display, and the SetTopic and
 * SetTopicLanguage walks change check marks by id. The checked state can be read back as flat
 * pairs or grouped by category-topic id, merged with another list, or compared against one.
 */
namespace Renmenex.Contact.UI.Controls
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    [Serializable]
    public class CategoriesList
    {
        public int FormLang { get; private set; }
        /// <summary>
        /// A null FormId is passed to every loader as 0.
        /// </summary>
        public int? FormId { get; private set; }
        /// <summary>
        /// When set, ContactId is passed to every child loader and to the topic-language lookup;
        /// when null, the child loaders are called without it.
        /// </summary>
        public int? ContactId { get; private set; }
        /// <summary>
        /// Root of the tree: the top-level categories; every node below is reached through
        /// ChildCategoriesTopics.
        /// </summary>
        private CategoriesTopics categories;
        public CategoriesTopics CategoriesWithTopics
        {
            get { return categories; }
        }

        #region Constructors

        /// <summary>
        /// Builds a list without any loading: it copies the three settings and assigns the other
        /// list's CategoriesWithTopics to this list's hierarchy field.
        /// </summary>
        public CategoriesList(CategoriesList categoriesList)
        {
            FormLang = categoriesList.FormLang;
            FormId = categoriesList.FormId;
            ContactId = categoriesList.ContactId;
            categories = categoriesList.CategoriesWithTopics;
        }

        /// <summary>
        /// Every instance made this way carries a fully built tree. The changeRequestId marks are
        /// applied only after that tree exists, because they are set on nodes found by walking it.
        /// </summary>
        public CategoriesList(int formLang, int? formId, int? contactId, int? changeRequestId = null)
        {
            FormLang = formLang;
            FormId = formId;
            ContactId = contactId;

            LoadFullHierarchy(changeRequestId);
        }

        #endregion

        /// <summary>
        /// Loads the top level using only the form language. It then loads each category's
        /// first-level children with topic id 0 and descends through GetTopicsRecursive, so every
        /// reachable node gets ChildCategoriesTopics assigned, even if empty. The checked-state
        /// readers below rely on that when they walk children without a null test.
        /// </summary>
        private void LoadFullHierarchy(int? changeRequestId)
        {
            categories = new CategoriesTopics(FormLang);
            foreach (CategoriesTopic currCat in categories)
            {
                // The two branches differ only in whether the contact id is passed.
                if (ContactId != null)
                {
                    currCat.ChildCategoriesTopics = new CategoriesTopics(FormLang, (FormId ?? 0), currCat.CategoryID, 0, ContactId.Value);
                }
                else
                {
                    currCat.ChildCategoriesTopics = new CategoriesTopics(FormLang, (FormId ?? 0), currCat.CategoryID, 0);
                }
                if (currCat.ChildCategoriesTopics.Count > 0)
                {
                    foreach (CategoriesTopic tempTopic in currCat.ChildCategoriesTopics)
                    {
                        GetTopicsRecursive(currCat, tempTopic);
                    }
                }
            }

            // Log marks are only ever set to true here; nothing is cleared, so they add to
            // whatever the loaders already marked checked.
            if (changeRequestId != null)
            {
                var topicLangsForLog = Contact.contactLog.LoadAllTopicCategories(changeRequestId.Value);
                foreach (ITopicCategoryForContactLogData tempTopicLanguage in topicLangsForLog)
                {
                    // A log row with a language marks that language under the matching
                    // category-topic, with the topic id left as a wildcard. A row without a
                    // language marks the category-topic node itself.
                    if (tempTopicLanguage.language != null)
                    {
                        SetTopicLanguageRecursive(null, new int?(tempTopicLanguage.language.Value), tempTopicLanguage.categoryTopicId, true);
                    }
                    else
                    {
                        SetTopicRecursive(tempTopicLanguage.categoryTopicId, true);
                    }
                }
            }
        }

        /// <summary>
        /// Fills one topic and everything below it. The category argument stays the top-level
        /// category at every depth, so all descendants are loaded with that CategoryID and their
        /// own parent's TopicID.
        /// </summary>
        private void GetTopicsRecursive(CategoriesTopic category, CategoriesTopic topic)
		{
            // Languages are loaded only for topics flagged IndividualLanguage; other topics are
            // left as the loader produced them.
            if (topic.IndividualLanguage)
            {
                topic.TopicLanguages = categories.GetTopicLanguagesByCategoryTopic(topic.TopicID, ContactId);
            }
			
			if (ContactId != null)
			{
              topic.ChildCategoriesTopics = new CategoriesTopics(FormLang, (FormId ?? 0), category.CategoryID, topic.TopicID, ContactId.Value);
			}
			else
			{
			   topic.ChildCategoriesTopics = new CategoriesTopics(FormLang, (FormId ?? 0), category.CategoryID, topic.TopicID);
			}

			if (topic.ChildCategoriesTopics.Count > 0)
			{
				foreach (CategoriesTopic newTopic in topic.ChildCategoriesTopics)
				{
					GetTopicsRecursive(category, newTopic);
				}
			}
        }

        /// <summary>
        /// Flattens the tree in pre-order: each node is followed by its language rows, then by its
        /// children, each one level deeper. Example: a category (level 0) whose topic A has
        /// languages 3 and 5 gives the category at 0, A at 1, then language 3 and language 5 at 2.
        /// A new list is built on every read.
        /// </summary>
        public List<CategoryTopicLanguageListItem> HierarchyAsFlatList
        {
            get
            {
                var returnValue = new List<CategoryTopicLanguageListItem>();

                foreach (var tempCategoryTopic in categories)
                {
                    returnValue = GetTopicAndChildLanguagesRecursive(tempCategoryTopic, returnValue);
                }
                return returnValue;
            }
        }

        /// <summary>
        /// Appends to the list it was given and returns that same list, so the caller's
        /// reassignment changes nothing. The title is the Topic text, falling back to Category when
        /// that text is empty.
        /// </summary>
        private List<CategoryTopicLanguageListItem> GetTopicAndChildLanguagesRecursive(CategoriesTopic catTop, List<CategoryTopicLanguageListItem> list, int levelCounter = 0)
        {
            var languagesPresent = (catTop.TopicLanguages != null && catTop.TopicLanguages.Count > 0);
            var subCatTopsPresent = (catTop.ChildCategoriesTopics != null && catTop.ChildCategoriesTopics.Count > 0);

            var title = string.IsNullOrEmpty(catTop.Topic) ? catTop.Category : catTop.Topic;

            //Only an entry without individual language and with nothing underneath it gets a checkbox
            list.Add(new CategoryTopicLanguageListItem(
                                levelCounter, catTop.CategoryTopicID, catTop.CategoryID, catTop.TopicID, null, title,
                                !catTop.IndividualLanguage && !languagesPresent && !subCatTopsPresent,
                                catTop.TopicChecked, catTop.CategoryTitle, catTop.IndividualLanguage));

            // Language rows always get a checkbox and take the language name as title. They carry
            // the parent's ids plus the LanguageId, which later code uses to tell them apart from
            // topic rows.
            if (languagesPresent)
            {
                foreach (var curLanguage in catTop.TopicLanguages)
                {
                    list.Add(new CategoryTopicLanguageListItem(
                                    levelCounter + 1, catTop.CategoryTopicID, catTop.CategoryID, catTop.TopicID,
                                    curLanguage.LanguageId, curLanguage.LanguageName, true,
                                    curLanguage.Checked, false, true));
                }
            }
            if (subCatTopsPresent)
            {
                foreach (var curChildCatTopic in catTop.ChildCategoriesTopics)
                {
                    GetTopicAndChildLanguagesRecursive(curChildCatTopic, list, levelCounter + 1);
                }
            }
            return list;
        }

        /// <summary>
        /// Sets TopicChecked on every node in the tree whose CategoryTopicID equals the id. The
        /// walk does not stop at the first match, and a null id walks the whole tree but matches
        /// nothing.
        /// </summary>
        public void SetTopicRecursive(int? categoryTopicId, bool valueToSet)
        {
            foreach (var tempCategoryTopic in CategoriesWithTopics)
            {
                SetTopicRecursive(categoryTopicId, valueToSet, tempCategoryTopic);
            }
        }

        private void SetTopicRecursive(int? categoryTopicId, bool valueToSet, CategoriesTopic categoriesTopic)
        {
            var currCatTopMatchesParameters = CheckMatchingCategoriesTopic(categoriesTopic, categoryTopicId);

            if (currCatTopMatchesParameters)
            {
                categoriesTopic.TopicChecked = valueToSet;
            }

            if (categoriesTopic.ChildCategoriesTopics != null && categoriesTopic.ChildCategoriesTopics.Count > 0)
            {
                foreach (var tempChildCatTop in categoriesTopic.ChildCategoriesTopics)
                {
                    SetTopicRecursive(categoryTopicId, valueToSet, tempChildCatTop);
                }
            }
        }

        /// <summary>
        /// True only for a non-null id equal to the node's CategoryTopicID.
        /// </summary>
        private static bool CheckMatchingCategoriesTopic(CategoriesTopic categoriesTopic,  int? categoryTopicId)
		{
			bool categoryTopicIdIsEqual = false;
			
			if (categoryTopicId != null && categoryTopicId == categoriesTopic.CategoryTopicID)
			{
				categoryTopicIdIsEqual = true;
			}
	
			if (categoryTopicIdIsEqual) { return true; }
			
			return false;
		}

        /// <summary>
        /// Sets Checked on every topic language anywhere in the tree that matches the filters of
        /// CheckMatchingTopicLanguage; no other entries are touched.
        /// </summary>
        public void SetTopicLanguageRecursive(int? topicId, int? languageId, int? categoryTopicId, bool valueToSet)
        {
            foreach (CategoriesTopic tempCategoryTopic in CategoriesWithTopics)
            {
                SetTopicLanguageRecursive(topicId, languageId, categoryTopicId, valueToSet, tempCategoryTopic);
            }
        }

        private void SetTopicLanguageRecursive(int? topicId, int? languageId, int? categoryTopicId, bool valueToSet, CategoriesTopic categoriesTopic)
        {
            SetMatchingTopicLanguage(categoriesTopic, topicId, languageId, categoryTopicId, valueToSet);

            if (categoriesTopic.ChildCategoriesTopics != null && categoriesTopic.ChildCategoriesTopics.Count > 0)
            {
                foreach (var tempChildCatTop in categoriesTopic.ChildCategoriesTopics)
                {
                    SetTopicLanguageRecursive(topicId, languageId, categoryTopicId, valueToSet, tempChildCatTop);
                }
            }
        }

        /// <summary>
        /// Compares the node's languages one by one against the filters, with the node itself
        /// supplying the topic and category-topic ids.
        /// </summary>
        private void SetMatchingTopicLanguage(CategoriesTopic categoriesTopic, int? topicId, int? languageId, int? categoryTopicId, bool valueToSet)
		{
			if (categoriesTopic != null)
			{
				if (categoriesTopic.TopicLanguages != null && categoriesTopic.TopicLanguages.Count > 0)
				{
					foreach (TopicLanguage curTopicLanguage in categoriesTopic.TopicLanguages)
					{
                        var currCatTopMatchesParameters = CheckMatchingTopicLanguage(categoriesTopic, curTopicLanguage, topicId, languageId, categoryTopicId);

						if (currCatTopMatchesParameters)
						{
							curTopicLanguage.Checked = valueToSet;
						}
					}
				}
			}
        }

        /// <summary>
        /// A languageId is required: a null one makes every language fail. topicId and
        /// categoryTopicId are optional filters, and null means any. Example: topicId null,
        /// languageId 3 and categoryTopicId 12 match language 3 only on nodes whose CategoryTopicID
        /// is 12.
        /// </summary>
        private static bool CheckMatchingTopicLanguage(CategoriesTopic parentCatTop, TopicLanguage topicLanguage,
            int? topicId, int? languageId, int? categoryTopicId)
		{
			bool equalsInfo = true;
			
			if (languageId != null)
			{
				if (languageId == topicLanguage.LanguageId)
				{
					equalsInfo = true;
				}
				else
				{
					equalsInfo = false;
				}
			}
			else
			{
				equalsInfo = false;
			}
			
			if (topicId != null)
			{
				equalsInfo &= (topicId == parentCatTop.TopicID);
			}
	
			if (categoryTopicId != null)
			{
				equalsInfo &= (categoryTopicId == parentCatTop.CategoryTopicID);
			}
	
			return equalsInfo;
		}

        /// <summary>
        /// Starts from a copy made by the copy constructor and replays each checked row of the
        /// other list onto it. Only true is ever set, so checks from either list end up set and
        /// none are removed. Rows with a LanguageId are language rows; rows with only a
        /// CategoryTopicId are topic rows.
        /// </summary>
        public CategoriesList CombineWithOtherList(CategoriesList otherList)
        {
            var returnValue = new CategoriesList(this);
            foreach (var topicLangCheckbox in otherList.HierarchyAsFlatList.Where(h => h.Checked))
            {
                //This is a topicLanguage!
                if (topicLangCheckbox.LanguageId != null)
                {
                    returnValue.SetTopicLanguageRecursive(topicLangCheckbox.TopicId, topicLangCheckbox.LanguageId, topicLangCheckbox.CategoryTopicId, true);
                }
                    //DB returns ID of CategoryTopic. This is a Topic.
                else if (topicLangCheckbox.CategoryTopicId != null)
                {
                    returnValue.SetTopicRecursive(topicLangCheckbox.CategoryTopicId, true);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Returns, for each category-topic id checked here, what the other list lacks. A key
        /// absent from the other list, or from a null list, gets its languages plus a trailing
        /// null. A key present in both yields the languages missing from the other side, or all of
        /// this side's languages when the other has none. It yields nothing when this side has no
        /// languages or every language matches. Examples: this {12:[3,5]} against {12:[3]} gives
        /// {12:[5]}; this {7:null} against {} gives {7:[null]}.
        /// </summary>
        public Dictionary<int, List<int?>> CompareAndGetValuesOnlyCheckedInThisList(CategoriesList otherList)
        {
            var returnDictionary = new Dictionary<int, List<int?>>();

            Dictionary<int, List<int>> otherDictionary = null;

            if (otherList != null)
            {
                otherDictionary = otherList.CheckedCategoryTopicsLanguagesInList;
            }

            foreach (var tempCheckedCatTop in CheckedCategoryTopicsLanguagesInList)
            {
                var tempThisList = tempCheckedCatTop.Value;

                if (otherDictionary != null && otherDictionary.ContainsKey(tempCheckedCatTop.Key))
                {
                    if (tempThisList != null && tempThisList.Count > 0)
                    {
                        var tempOtherList = otherDictionary[tempCheckedCatTop.Key];

                        if (tempOtherList != null && tempOtherList.Count > 0)
                        {
                            var tempCheckedList = new List<int?>();

                            foreach (var tempThisIntVal in tempThisList)
                            {
                                if (!tempOtherList.Contains(tempThisIntVal))
                                {
                                    tempCheckedList.Add(tempThisIntVal);
                                }
                            }

                            if (tempCheckedList.Count > 0)
                            {
                                returnDictionary.Add(tempCheckedCatTop.Key, tempCheckedList);
                            }
                        }
                        else
                        {
                            // The other side checked this topic without languages, so each
                            // language checked here counts as new.
                            returnDictionary.Add(tempCheckedCatTop.Key, tempThisList.ConvertAll<int?>(x => x));
                        }
                    }

                }
                else
                {
                    List<int?> resultList;
                    if (tempCheckedCatTop.Value != null)
                    {
                        resultList = tempCheckedCatTop.Value.ConvertAll<int?>(x => x);
                    }
                    else
                    {
                        resultList = new List<int?>();
                    }

                    // The trailing null marks that the key itself does not appear in the other
                    // list.
                    resultList.Add(null);
                    returnDictionary.Add(tempCheckedCatTop.Key, resultList);
                }
            }

            return returnDictionary;
        }

        /// <summary>
        /// Groups CheckedCategoryTopics by category-topic id. A key whose first pair has no
        /// language maps to null, language pairs build or replace the list, and later null pairs
        /// are ignored. Because topic pairs come before language pairs, (12,null),(12,3),(12,5)
        /// gives 12:[3,5], while (7,null) alone gives 7:null.
        /// </summary>
        public Dictionary<int, List<int>> CheckedCategoryTopicsLanguagesInList
        {
            get
            {
                var flatKeyValue = new Dictionary<int, List<int>>();

                foreach (var curFlattendTopicLanguage in CheckedCategoryTopics)
                {
                    if (!(flatKeyValue.ContainsKey(curFlattendTopicLanguage.Key)))
                    {
                        if (curFlattendTopicLanguage.Value != null)
                        {
                            flatKeyValue.Add(curFlattendTopicLanguage.Key,
                                             new List<int>()
                            {
                                curFlattendTopicLanguage.Value.Value
                            });
                        }
                        else
                        {
                            flatKeyValue.Add(curFlattendTopicLanguage.Key,
                                             null);
                        }
                    }
                    else
                    {
                        if (curFlattendTopicLanguage.Value != null)
                        {
                            List<int> temptopicValues = flatKeyValue[curFlattendTopicLanguage.Key];
                            // An existing null or empty entry is replaced with a fresh list
                            // holding just this language.
                            if (temptopicValues != null && temptopicValues.Count > 0)
                            {
                                temptopicValues.Add(curFlattendTopicLanguage.Value.Value);
                                flatKeyValue[curFlattendTopicLanguage.Key] = temptopicValues;
                            }
                            else
                            {
                                flatKeyValue[curFlattendTopicLanguage.Key] = new List<int>()
                            {
                                curFlattendTopicLanguage.Value.Value
                            };
                            }
                        }
                    }
                }

                return flatKeyValue;
            }
        }

        /// <summary>
        /// Lists checked topics first as (CategoryTopicID, null), then checked languages as
        /// (CategoryTopicID, LanguageId). The grouping above depends on this order.
        /// </summary>
        public List<KeyValuePair<int, int?>> CheckedCategoryTopics
        {
            get
            {
                var flattenedTopics = new List<KeyValuePair<int, int?>>();

                foreach (int catTopId in GetCheckedCategoryTopics())
                {
                    flattenedTopics.Add(new KeyValuePair<int, int?>(catTopId, null));
                }
                flattenedTopics.AddRange(GetCheckedLanguages());

                return flattenedTopics;
            }
        }

        private List<int> GetCheckedCategoryTopics()
        {
            var returnValue = new List<int>();
            //Return CategoryTopicId
            foreach (var currTopic in categories)
            {
                var tempReturnList = GetCheckedCategoryTopicsRecursive(currTopic);
                if (tempReturnList != null && tempReturnList.Count > 0)
                {
                    returnValue.AddRange(tempReturnList);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Walks in post-order, so a node's descendants come before its own id. It needs
        /// ChildCategoriesTopics to be set, which the loading walk does for every node.
        /// </summary>
        private List<int> GetCheckedCategoryTopicsRecursive(CategoriesTopic topic)
        {
            var returnValue = new List<int>();
            foreach (var tempChildCatTop in topic.ChildCategoriesTopics)
            {
                var tempReturnList = GetCheckedCategoryTopicsRecursive(tempChildCatTop);
                if (tempReturnList != null && tempReturnList.Count > 0)
                {
                    returnValue.AddRange(tempReturnList);
                }
            }

            if (topic.TopicChecked)
            {
                returnValue.Add(topic.CategoryTopicID);
            }
            return returnValue;
        }

        private List<KeyValuePair<int, int?>> GetCheckedLanguages()
        {
            var returnValue = new List<KeyValuePair<int, int?>>();
            //Check if any topics or subtopics are checked
            foreach (var currTopic in categories)
            {
                var tempReturnList = GetCheckedLanguagesRecursive(currTopic);
                if (tempReturnList != null && tempReturnList.Count > 0)
                {
                    returnValue.AddRange(tempReturnList);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Uses the same post-order walk as for topics, but yields one pair per checked language,
        /// keyed by the owning node's CategoryTopicID.
        /// </summary>
        private List<KeyValuePair<int, int?>> GetCheckedLanguagesRecursive(CategoriesTopic topic)
        {
            var returnValue = new List<KeyValuePair<int, int?>>();
            foreach (var tempChildCatTop in topic.ChildCategoriesTopics)
            {
                var tempReturnList = GetCheckedLanguagesRecursive(tempChildCatTop);
                if (tempReturnList != null && tempReturnList.Count > 0)
                {
                    returnValue.AddRange(tempReturnList);
                }
            }

            if (topic.TopicLanguages != null && topic.TopicLanguages.Count > 0)
            {
                foreach (var tempLanguage in topic.TopicLanguages)
                {
                    if (tempLanguage.Checked)
                    {
                        returnValue.Add(new KeyValuePair<int, int?>(topic.CategoryTopicID, tempLanguage.LanguageId));
                    }
                }
            }
            return returnValue;
        }
    }

}
