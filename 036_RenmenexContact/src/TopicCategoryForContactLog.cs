/*
 * Holds one logged link between a contact and a category topic; the topic and the language may be
 * null.
 */
namespace Renmenex.Contact
{

	public class TopicCategoryForContactLog : ITopicCategoryForContactLogData
	{
		public int CubLogNlContactCategoriesId { get; set; }
		public int CubLogNlContactId { get; set; }
		public int? categoryTopicId { get; set; }
		public int? language { get; set; }

		public TopicCategoryForContactLog()
		{

		}
	}

}
