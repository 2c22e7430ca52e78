namespace Renmenex.Utility.Pdf
{
	/// <summary>
	/// One tagged HTML element: its ID, the text-page counter when it was found, and its rectangle
	/// in points.
	/// </summary>
	struct Tag
	{
		public string Name;			
		public string RectString;	
		public int PageNumber;		
	}
}
