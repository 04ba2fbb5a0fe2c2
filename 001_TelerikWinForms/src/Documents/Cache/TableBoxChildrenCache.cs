/*
 * Collects the note start marker layout boxes found inside a table layout box, for
 * GetNoteLayoutBoxes to return. Rebuild walks rows, then cells, then each cell's direct content,
 * taking note boxes from paragraph boxes and from nested tables through their own
 * GetChildNoteBoxes.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Cache {
	internal class TableBoxChildrenCache : LayoutBoxChildrenCacheBase {
		/// <summary>
		/// The only cached type, so the list Rebuild fills is the one GetLayoutBoxOfType reads.
		/// </summary>
		protected static readonly HashSet<Type> TypesToCache = new HashSet<Type>{
			typeof(NoteStartMarkerLayoutBox),
		};

		public TableBoxChildrenCache(TableLayoutBox owner) : base(owner) { }

		public IEnumerable<NoteStartMarkerLayoutBox> GetNoteLayoutBoxes() {
			return this.GetLayoutBoxOfType<NoteStartMarkerLayoutBox>();
		}

		protected override HashSet<Type> GetTypesToCache() {
			return TypesToCache;
		}

		protected override void Rebuild() {
			List<LayoutBox> noteBoxes = this.GetCacheOfType(typeof(NoteStartMarkerLayoutBox));
			foreach (var row in Owner.ChildLayoutBoxes) {
				foreach (var cell in row.ChildLayoutBoxes) {
					foreach (var innerBox in cell.ChildLayoutBoxes) {
						ParagraphLayoutBox paragraphBox = innerBox as ParagraphLayoutBox;
						if (paragraphBox != null) {
							noteBoxes.AddRange(paragraphBox.GetChildNoteBoxes().CastCovariant<LayoutBox>());
						} else if (innerBox is TableLayoutBox) {
							TableLayoutBox innerTableBox = (TableLayoutBox)innerBox;
							noteBoxes.AddRange(innerTableBox.GetChildNoteBoxes().CastCovariant<LayoutBox>());
						}
					}
				}
			}
		}
	}
}
