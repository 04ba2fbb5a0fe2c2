/*
 * Rebuilds the cache by scanning only the owner's direct children and filing each one under every
 * cached type it matches.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Cache {
	internal class ParagraphChildrenCache : DocumentElementChildrenCacheBase {
		public ParagraphChildrenCache(DocumentElement owner)
			: base(owner) { }

		protected override void Rebuild() {
			foreach (var item in Owner.Children) {
				Type itemType = item.GetType();

				foreach (Type typeToCache in this.GetTypesToCache()) {
					// Matching is by assignability, so a child whose type derives from several
					// cached types goes into each of those lists.
					if (typeToCache.IsAssignableFrom(itemType)) {
						this.GetCacheOfType(typeToCache).Add(item);
					}
				}
			}
		}
	}
}
