namespace Renmenex.Utility.Pdf
{
	/// <summary>
	/// One tagged HTML element: its ID, the text-page counter when it was found, the document page
	/// it sits on before blank pages are deleted, and its rectangle in points.
	/// </summary>
	struct Tag
	{
		public string Name;			
		public string RectString;	
		public int PageNumber;		
		public int DocPageNumber;
	}
}
