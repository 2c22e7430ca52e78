/*
 * Renders HTML to PDF bytes or to a file with ABCpdf. Both entry points run the same sequence.
 * SetSettings sizes the page and margins and copies the render options. AddImage flows the HTML
 * over chained pages, optionally writes page numbers at index tags, and deletes text-less pages.
 * Footer and header templates are then stamped on the remaining pages, and Landscape sets a
 * page-tree rotation. The footer must run before the header, because SetFooter returns the content
 * top that SetHeader uses as the header's base.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WebSupergoo.ABCpdf8;

namespace Renmenex.Utility.Pdf
{
	public enum PdfOrientation
	{
		Portrait,
		Landscape
	}
	public class PdfUtil
	{
		public static byte[] PdfForHtml(string html, PdfSettings settings)
		{
			using (Doc doc = new Doc())
			{
				SetSettings(doc, settings);
				AddImage(doc, html, settings);
				SetHeaderAndFooter(doc, settings);
				AdjustRotation(doc, settings);
				byte[] pdfBytes = doc.GetData();
				doc.Clear();
				return pdfBytes;
			}
		}

		public static void Save(string html, PdfSettings settings, string fullFilePath)
		{
			using (Doc doc = new Doc())
			{
				SetSettings(doc, settings);
				AddImage(doc, html, settings);
				SetHeaderAndFooter(doc, settings);
				AdjustRotation(doc, settings);
				doc.Save(fullFilePath);
				doc.Clear();
			}
		}

		/// <summary>
		/// Adds one page per overflow via AddImageToChain until Chainable reports nothing left. The
		/// counter advances only for pages that contain text.
		/// </summary>
		private static void AddImage(Doc doc, string html, PdfSettings settings)
		{
			int page = doc.AddImageHtml(html);
			var list = new List<Tag>();
			int paragraphPagerGlobalPageNumber = 1;
			while (true)
			{
				string text = doc.GetText("Text");
				if (!String.IsNullOrEmpty(text))
				{
					// Records every tag ID on the current page with its rectangle in points, the
					// text-page counter and the document page.
					if (doc.HtmlOptions.AddTags)
					{
						doc.Units = UnitType.Point;
						string[] tags = doc.HtmlOptions.GetTagIDs(page);
						var tagRects = doc.HtmlOptions.GetTagRects(page);
						list.AddRange(tags.Select((t, i) => new Tag
						{
							Name = t,
							PageNumber = paragraphPagerGlobalPageNumber,
							DocPageNumber = doc.PageNumber,
							RectString = tagRects[i].ToString()
						}));
					}
					paragraphPagerGlobalPageNumber++;
				}
				if (!doc.Chainable(page))
					break;
				doc.Page = doc.AddPage();
				page = doc.AddImageToChain(page);
			}
			// For each "index_X" tag, writes the lowest counter among "part_X" tags into the index
			// tag's rectangle, aligned right and centred vertically. An index tag without a
			// matching part tag makes Min throw.
			if (doc.HtmlOptions.AddTags)
			{
				const string index = "index_";
				doc.HPos = 1;
				doc.VPos = .5;
				foreach (Tag tag in list.Where(t => t.Name.StartsWith(index)))
				{
					string paragraphName = "part_" + tag.Name.Substring(index.Length);
					int pageNumber = list.Where(t => t.Name == paragraphName).Select(t => t.PageNumber).Min();
					doc.Units = UnitType.Point;
					doc.PageNumber = tag.DocPageNumber;
					doc.Rect.String = tag.RectString;
					doc.Font = doc.AddFont("Arial");
					doc.FontSize = 10;
					doc.TextStyle.Bold = false;
					doc.Color.SetColor(new XColor { String = "51 51 51" });
					doc.AddText(pageNumber.ToString());
				}
			}
			RemoveBlankPages(doc, settings);

		}

		/// <summary>
		/// Walks from the last page down so a deletion never shifts pages still to be checked. Any
		/// page whose extracted text is empty or whitespace is deleted, including pages holding
		/// only images.
		/// </summary>
		private static void RemoveBlankPages(Doc pdf, PdfSettings settings)
		{
			if (settings == null)
				return;
			for (int pageIndex = pdf.PageCount; pageIndex >= 1; pageIndex--)
			{
				pdf.PageNumber = pageIndex;
				string text = pdf.GetText("Text");
				if (String.IsNullOrEmpty(text) || text.Trim() == string.Empty)
					pdf.Delete(pdf.Page);
			}
		}

		/// <summary>
		/// Sets /Rotate 90 on the root Pages object, which the pages beneath it inherit.
		/// </summary>
		private static void AdjustRotation(Doc doc, PdfSettings settings)
		{
			if (settings.Orientation == PdfOrientation.Landscape)
			{
				int pr = doc.GetInfoInt(doc.Root, "Pages");
				doc.SetInfo(pr, "/Rotate", "90");
			}
		}

		/// <summary>
		/// Rotates drawing 90 degrees about the media box's bottom-left, shifts it back by the
		/// width, and swaps the rect's width and height so content lays out sideways on the
		/// unchanged media box.
		/// </summary>
		private static void RotateToLandscapeOrientation(Doc doc, PdfSettings settings)
		{
			if (settings.Orientation == PdfOrientation.Landscape)
			{
				double width = doc.MediaBox.Width;
				double height = doc.MediaBox.Height;
				double hPivot = doc.MediaBox.Left;
				double vPivot = doc.MediaBox.Bottom;
				doc.Transform.Rotate(90, hPivot, vPivot);
				doc.Transform.Translate(width, 0);
				doc.Rect.Width = height;
				doc.Rect.Height = width;
			}
		}

		private static void SetSettings(Doc doc, PdfSettings settings)
		{
			// Margins are then trimmed from this rect: top and right are subtracted, while bottom
			// and left are set absolutely, all in the units set just before.
			doc.MediaBox.String = settings.PagerSize;
			doc.Rect.String = settings.PagerSize;
			RotateToLandscapeOrientation(doc, settings);
			doc.Units = settings.UnitType;
			doc.Rect.Top -= settings.MarginTop;
			doc.Rect.Bottom = settings.MarginBottom;
			doc.Rect.Left = settings.MarginLeft;
			doc.Rect.Right -= settings.MarginRight;
			doc.HtmlOptions.TargetLinks = settings.TargetLinks;
			doc.HtmlOptions.FontEmbed = settings.FontEmbed;
			doc.HtmlOptions.UseScript = settings.UseScript;
			doc.HtmlOptions.Engine = settings.EngineType;
			doc.HtmlOptions.AddTags = settings.AddTags;
			doc.HtmlOptions.ImageQuality = 95;
		}

		private static void SetHeaderAndFooter(Doc doc, PdfSettings settings)
		{
			double oldTop = SetFooter(doc, settings);
			SetHeader(doc, settings, oldTop);
		}

		private static void SetHeader(Doc doc, PdfSettings settings, double oldTop)
		{
			if (!String.IsNullOrEmpty(settings.HeaderTemplate))
			{
				doc.Units = settings.UnitType;
				doc.HtmlOptions.Engine = settings.EngineType;
				// SetRect takes left, bottom, width, height, so the header starts at the content
				// top and extends HeaderHeight upward.
				doc.Rect.SetRect(doc.Rect.Left, oldTop, doc.Rect.Width, settings.HeaderHeight);
				int pageCount = doc.PageCount;
				if (pageCount > settings.HeaderFooterStartPageIndex)
				{
					for (int pagerIdx = 1; pagerIdx <= pageCount; pagerIdx++)
					{
						doc.PageNumber = pagerIdx;
						doc.AddImageHtml(settings.HeaderTemplate);
					}
				}
			}
		}

		private static double SetFooter(Doc doc, PdfSettings settings)
		{
			double oldTop = doc.Rect.Top;
			doc.Units = settings.UnitType;
			doc.HtmlOptions.Engine = settings.EngineType;
			// AddImage switched to points and moved the rectangle, so the page and margins are
			// rebuilt and the content top is read again.
			if (settings.AddTags)
			{
				doc.MediaBox.String = settings.PagerSize;
				doc.Rect.String = settings.PagerSize;

				doc.Rect.Top -= settings.MarginTop;
				doc.Rect.Bottom = settings.MarginBottom;
				doc.Rect.Left = settings.MarginLeft;
				doc.Rect.Right -= settings.MarginRight;
				oldTop = doc.Rect.Top;
			}
			if (!String.IsNullOrEmpty(settings.FooterTemplate))
			{
				doc.Units = settings.UnitType;
				doc.HtmlOptions.Engine = settings.EngineType;
				// The footer fills the strip from the page bottom up to MarginBottom.
				doc.Rect.SetRect(doc.Rect.Left, 0, doc.Rect.Width, settings.MarginBottom);
				int pageCount = doc.PageCount;
				const int firstPage = 1;
				if (pageCount > settings.HeaderFooterStartPageIndex)
				{
					for (int pagerIdx = firstPage; pagerIdx <= pageCount; pagerIdx++)
					{
						string footertemplate = settings.FooterTemplate;
						// Placeholders are filled per page, so page 2 of 5 gets "2" and "5".
						footertemplate = footertemplate.Replace("{{CurrentPage}}", pagerIdx.ToString()).Replace("{{TotalPages}}", doc.PageCount.ToString());
						doc.PageNumber = pagerIdx;
						doc.AddImageHtml(footertemplate);
					}
				}
			}
			return oldTop;
		}
	}
}
