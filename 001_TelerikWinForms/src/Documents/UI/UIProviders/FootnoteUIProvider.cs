/*
 * Places the editor for one footnote, using NoteUIProviderBase for the editor and supplying the
 * footnote's note, removal state and layout info.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model;
namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class FootnoteUIProvider : NoteUIProviderBase
	{
		public override bool IsRemoved
		{
			get
			{
				// A footnote start that has no root document is reported as removed; otherwise its
				// first layout box decides.
				if (this.FootnoteStart.GetRootDocument() != null)
				{
					return this.FootnoteStart.FirstLayoutBox.IsRemoved;
				}
				return true;
			}
		}

		public FootnoteRangeStart FootnoteStart { get; private set; }

		protected override Note Note
		{
			get
			{
				return this.FootnoteStart.Note;
			}
		}

		public FootnoteUIProvider(FootnoteRangeStart footnoteStart)
		{
			this.FootnoteStart = footnoteStart;
		}

		internal override NoteLayoutInfo GetNoteLayoutInfo()
		{
			// Footnote layout always comes from the section box of the current update context.
			NoteLayoutInfo layout = this.CurrentUpdateContext.CurrentSectionBox.GetFootnoteLayoutInfo(this.FootnoteStart);
			return layout;
		}
	}
}
