/*
 * Carries page size, margins, header and footer templates and HTML rendering options that PdfUtil
 * applies to an ABCpdf Doc. The constructor defaults to portrait A4, the Gecko engine, links, font
 * embedding and scripts on, tags off, and a header/footer start index of 1.
 */
using WebSupergoo.ABCpdf8;

namespace Renmenex.Utility.Pdf
{
	public class PdfSettings
	{
		/// <summary>
		/// Headers and footers are drawn only when the page count exceeds this value, and then on
		/// every page from 1.
		/// </summary>
		public int HeaderFooterStartPageIndex { get; set; }
		public int MarginTop { get; set; }
		public int MarginLeft { get; set; }
		public int MarginRight { get; set; }
		public int MarginBottom { get; set; }
		public int FooterPaddingTop { get; set; }
		public int HeaderHeight { get; set; }
		public PdfOrientation Orientation { get; set; }
		public string PagerSize { get; set; }
		public UnitType UnitType { get; set; }
		public EngineType EngineType { get; set; }
		public string HeaderTemplate { get; set; }
		public string FooterTemplate { get; set; }
		public bool DoMarkup { get; set; }
		public bool AddLinks { get; set; }
		public bool TargetLinks { get; set; }
		public bool FontEmbed { get; set; }
		public bool UseScript { get; set; }
		public bool AddTags { get; set; }
		public PdfSettings()
		{
			Orientation = PdfOrientation.Portrait;
			PagerSize = "A4";
			UnitType = (UnitType)11;
			EngineType = EngineType.Gecko;
			DoMarkup = false;
			AddLinks = true;
			TargetLinks = true;
			FontEmbed = true;
			UseScript = true;
			AddTags = false;
			HeaderFooterStartPageIndex = 1;
		}

	}
}
