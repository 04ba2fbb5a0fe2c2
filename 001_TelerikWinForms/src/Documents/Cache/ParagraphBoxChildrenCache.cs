/*
 * Caches a paragraph layout box's floating block and note start marker children, so callers can
 * enumerate either kind without walking every child box.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Cache
{
    internal class ParagraphBoxChildrenCache : LayoutBoxChildrenCacheBase
    {
        #region Static members

        protected static readonly HashSet<Type> TypesToCache = new HashSet<Type> 
        { 
            typeof(FloatingBlockLayoutBox),
            typeof(NoteStartMarkerLayoutBox),
        };

        #endregion

        public ParagraphBoxChildrenCache(LayoutBox owner) :
            base(owner)
        {
        }

        public IEnumerable<FloatingBlockLayoutBox> GetFloatingBlockLayoutBoxes()
        {
            return this.GetLayoutBoxOfType<FloatingBlockLayoutBox>();
        }

        public IEnumerable<NoteStartMarkerLayoutBox> GetNoteLayoutBoxes()
        {
            return this.GetLayoutBoxOfType<NoteStartMarkerLayoutBox>();
        }

        protected override HashSet<Type> GetTypesToCache()
        {
            return TypesToCache;
        }

        /// <summary>
        /// Walks only the owner's direct child boxes and appends each one to every cached type it
        /// is assignable to, so a box matching several types lands in each of their lists. It
        /// appends without clearing, relying on the lists being empty from construction or from
        /// Invalidate.
        /// </summary>
        protected override void Rebuild()
        {
            foreach (var child in this.Owner.ChildLayoutBoxes)
            {
                Type childType = child.GetType();

                foreach (Type type in this.GetTypesToCache())
                {
                    if (type.IsAssignableFrom(childType))
                    {
                        this.GetCacheOfType(type).Add(child);
                    }
                }
            }
        }
    }
}
