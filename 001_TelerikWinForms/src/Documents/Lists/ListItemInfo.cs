/*
 * Records a paragraph's place in a document list: which list it belongs to, its nesting level, and
 * measured values for its list symbol.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Lists
{
	public class ListItemInfo
	{
		double symbolFontSize;
		int listLevel;

		public Paragraph Paragraph
		{
			get;
			private set;
		}

		public DocumentList List
		{
			get;
			private set;
		}

		public SizeF SymbolSize
		{
			get;
			internal set;
		}

		public float FirstLineOffset
		{
			get;
			internal set;
		}

		public double SymbolFontSize
		{
			get
			{
				return symbolFontSize;
			}
			set
			{
				if (value != symbolFontSize)
				{
					symbolFontSize = value;
				}
			}
		}

		public int ListLevel
		{
			get
			{
				return listLevel;
			}
			set
			{
				// Only a real change of level invalidates the paragraph's layout boxes.
				if (listLevel != value)
				{
					this.listLevel = value;
					this.Paragraph.InvalidateAssociatedBoxesLayout();
				}
			}
		}

		public ListItemInfo(DocumentList listInfo, Paragraph paragraph, int listLevel)
		{
			this.List = listInfo;
			this.Paragraph = paragraph;
			// Paragraph must be assigned first because a nonzero level makes the setter invalidate
			// its layout. Level 0 equals the field's default and invalidates nothing.
			this.ListLevel = listLevel;
		}
	}
}
