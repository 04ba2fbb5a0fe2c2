/*
 * Places the editor for one endnote, using NoteUIProviderBase for the editor itself and supplying
 * the endnote's note, removal state and layout info.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model;
namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class EndnoteUIProvider : NoteUIProviderBase
	{
		public override bool IsRemoved
		{
			get
			{
				// An endnote start that has no root document is reported as removed; otherwise its
				// first layout box decides.
				if (this.EndnoteStart.GetRootDocument() != null)
				{
					return this.EndnoteStart.FirstLayoutBox.IsRemoved;
				}
				return true;
			}
		}

		public EndnoteRangeStart EndnoteStart { get; private set; }

		protected override Note Note
		{
			get
			{
				return this.EndnoteStart.Note;
			}
		}

		public EndnoteUIProvider(EndnoteRangeStart endnoteStart)
		{
			this.EndnoteStart = endnoteStart;
		}

		internal override NoteLayoutInfo GetNoteLayoutInfo()
		{
			NoteLayoutInfo result = null;
			RadDocument document = this.CurrentUpdateContext.Presenter.Owner.Document;
			// Outside paged mode the endnote layout info is looked up on the last layout box of
			// the document's last section. In paged mode it comes from the section box being
			// updated in the current context.
			if (document.LayoutMode != DocumentLayoutMode.Paged)
			{
				result = ((SectionLayoutBox)document.Sections.Last.LastLayoutBox).GetEndnoteLayoutInfo(this.EndnoteStart);
			}
			else
			{
				result = this.CurrentUpdateContext.CurrentSectionBox.GetEndnoteLayoutInfo(this.EndnoteStart);
			}
			return result;
		}
	}
}
