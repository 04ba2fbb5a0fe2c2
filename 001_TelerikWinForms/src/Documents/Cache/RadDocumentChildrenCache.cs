/*
 * Gathers annotation markers from every paragraph of the document into per-type lists and builds
 * an interval tree over the annotation ranges, keyed by hierarchical positions, so ranges covering
 * an inline or a span can be queried. Rebuild walks the element tree, copies each paragraph's own
 * cache after validating it, then rebuilds the tree from the AnnotationMarkerBase list. Queries
 * call EnsureValid before reading. Whether any marker of a given type exists is remembered per
 * type until Clear.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Cache.IntervalTree;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Cache {
	internal class RadDocumentChildrenCache : DocumentElementChildrenCacheBase {
		/// <summary>
		/// Holds only ranges whose start has a non-null End; RebuildTree replaces it as a whole.
		/// </summary>
		private IntervalTree<AnnotationRangeInterval<AnnotationRangeStart>, HierarchicalIndexStruct> intervalTree;
		/// <summary>
		/// Created lazily on first use; maps a marker type to whether any marker of that type was
		/// found.
		/// </summary>
		private Dictionary<Type, bool> containsAnnotationMarkersOfTypeCache;

		public RadDocumentChildrenCache(DocumentElement owner)
			: base(owner) {
			this.intervalTree = new IntervalTree<AnnotationRangeInterval<AnnotationRangeStart>, HierarchicalIndexStruct>();
		}

		public IEnumerable<T> GetContainingAnnotationRanges<T>(Inline inline, bool inclusive = false) where T : AnnotationRangeStart
		{
			var result = new LinkedList<T>();

			// Early exit: when no marker of type T exists, the tree is not queried and an empty
			// list is returned.
			if (!this.ContainsAnnotationMarkersOfType<T>()) {
				return result;
			}

			this.EnsureValid();

			// The inline is located by the hierarchical index of its first layout box, so it needs
			// a layout box.
			var index = HierarchicalIndex.GetHierarchicalIndexByBox(inline.FirstLayoutBox);
			var x = new HierarchicalIndexStruct() { Index = index };
			StabMode mode = inclusive ? StabMode.ContainsStartAndEnd : StabMode.Contains;
			IEnumerable<AnnotationRangeInterval<AnnotationRangeStart>> intervals = this.intervalTree.Get(x, mode);
			foreach (AnnotationRangeInterval<AnnotationRangeStart> interval in intervals) {
				// The tree returns intervals of every annotation type; this cast keeps only those
				// of type T.
				T rangeStart = interval.AnnotationStart as T;
				if (rangeStart != null) {
					result.AddLast(rangeStart);
				}
			}

			return result;
		}

		public IEnumerable<T> GetContainingAnnotationRanges<T>(Inline start, Inline end) where T : AnnotationRangeStart
		{
			if (!this.ContainsAnnotationMarkersOfType<T>()) {
				return new LinkedList<T>();
			}

			var startIndex = HierarchicalIndex.GetHierarchicalIndexByBox(start.FirstLayoutBox);
			var endIndex = HierarchicalIndex.GetHierarchicalIndexByBox(end.FirstLayoutBox);
			return this.GetContainingAnnotationRanges<T>(startIndex, endIndex);
		}

		/// <summary>
		/// Unlike the Inline overloads, this one has no ContainsAnnotationMarkersOfType shortcut
		/// and always queries the tree for the start..end pair.
		/// </summary>
		public IEnumerable<T> GetContainingAnnotationRanges<T>(HierarchicalIndex start, HierarchicalIndex end) where T : AnnotationRangeStart
		{
			this.EnsureValid();

			var x = new HierarchicalIndexStruct() { Index = start };
			var y = new HierarchicalIndexStruct() { Index = end };
			List<T> result = new List<T>();
			IEnumerable<AnnotationRangeInterval<AnnotationRangeStart>> intervals = this.intervalTree.Get(x, y);

			foreach (AnnotationRangeInterval<AnnotationRangeStart> interval in intervals)
			{
				var rangeStart = interval.AnnotationStart as T;
				if (rangeStart != null)
				{
					result.Add(rangeStart);
				}
			}

			return result;
		}

		protected override void Rebuild() {
			this.Rebuild(this.Owner);
			this.RebuildTree();
		}

		internal void RebuildTree() {
			var intervals = new List<AnnotationRangeInterval<AnnotationRangeStart>>();
			// Only range starts with an End become intervals; other markers in the list are
			// skipped.
			foreach (var annotationMarker in this.GetCacheOfType(typeof(AnnotationMarkerBase))) {
				AnnotationRangeStart rangeStart = annotationMarker as AnnotationRangeStart;
				if (rangeStart != null && rangeStart.End != null) {
					var interval = new AnnotationRangeInterval<AnnotationRangeStart>(rangeStart);
					intervals.Add(interval);
				}
			}

			this.intervalTree = new IntervalTree<AnnotationRangeInterval<AnnotationRangeStart>, HierarchicalIndexStruct>(intervals);
		}

		/// <summary>
		/// Recursion stops at paragraphs: their children are not visited, and their own cache lists
		/// are appended instead.
		/// </summary>
		private void Rebuild(DocumentElement documentElement) {
			Paragraph paragraph = documentElement as Paragraph;
			if (paragraph != null) {
				foreach (Type typeToCache in this.GetTypesToCache()) {
					// Each paragraph cache is validated before its lists are copied.
					paragraph.Cache.EnsureValid();
					this.GetCacheOfType(typeToCache).AddRange(paragraph.Cache.GetCacheOfType(typeToCache));
				}

				return;
			}

			foreach (var child in documentElement.Children) {
				this.Rebuild(child);
			}
		}

		/// <summary>
		/// Validates the cache, then scans the AnnotationMarkerBase list at most once per type T
		/// and stores the answer; a second call for the same T returns the stored bool without
		/// scanning.
		/// </summary>
		public bool ContainsAnnotationMarkersOfType<T>()
			where T : AnnotationMarkerBase {
			this.EnsureValid();

			if (this.containsAnnotationMarkersOfTypeCache == null) {
				this.containsAnnotationMarkersOfTypeCache = new Dictionary<Type, bool>();
			}

			bool result;
			if (this.containsAnnotationMarkersOfTypeCache.TryGetValue(typeof(T), out result)) {
				return result;
			}

			List<DocumentElement> commentMarkers = this.GetCacheOfType(typeof(AnnotationMarkerBase));
			foreach (var commentMarker in commentMarkers) {
				T marker = commentMarker as T;
				if (marker != null) {
					this.containsAnnotationMarkersOfTypeCache[typeof(T)] = true;
					return true;
				}
			}

			this.containsAnnotationMarkersOfTypeCache[typeof(T)] = false;
			return false;
		}

		/// <summary>
		/// The per-type answers are emptied together with the lists, so a type is not reported as
		/// present from an earlier build.
		/// </summary>
		protected override void Clear() {
			base.Clear();

			if (this.containsAnnotationMarkersOfTypeCache != null) {
				this.containsAnnotationMarkersOfTypeCache.Clear();
			}
		}
	}
}
