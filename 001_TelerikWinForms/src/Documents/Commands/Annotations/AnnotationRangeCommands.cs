/*
 * Commands that add and remove annotation ranges (generic ranges, hyperlinks, bookmarks and
 * comments), each paired with a context class holding what the command needs. Each context is
 * filled once by its constructor, through private setters, and is read by the command's override,
 * which hands the values to one RadDocument call. The range, bookmark and comment commands derive
 * from SnapshotUndoableCommandBase and supply only ChangeDocument. The hyperlink command derives
 * from InsertCommandBase and supplies a can-execute check and the insertion. Deleting a bookmark
 * or a comment goes through the same document call as deleting any annotation range, given the
 * range's start marker.
 */
namespace Telerik.WinForms.Documents.Commands.Annotations
{
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Holds the two positions bounding the range and the marker pair to place there; nothing can
    /// change them after construction.
    /// </summary>
    internal class InsertAnnotationRangeCommandContext : SnapshotCommandContext
    {
        public InsertAnnotationRangeCommandContext(RadDocument document, DocumentPosition startPosition, DocumentPosition endPosition, AnnotationRangeStart rangeStart, AnnotationRangeEnd rangeEnd)
            : base(document)
        {
            this.StartPosition = startPosition;
            this.EndPosition = endPosition;
            this.RangeStart = rangeStart;
            this.RangeEnd = rangeEnd;
        }

        public DocumentPosition StartPosition { get; private set; }
        public DocumentPosition EndPosition { get; private set; }
        public AnnotationRangeStart RangeStart { get; private set; }
        public AnnotationRangeEnd RangeEnd { get; private set; }
    }

    /// <summary>Puts a pair of range markers (permission, read-only, custom ...) around a part of the document.</summary>
    internal class InsertAnnotationRangeCommand : SnapshotUndoableCommandBase<InsertAnnotationRangeCommandContext>
    {
        /// <summary>
        /// The context's positions and markers go to the document unchanged, start values before
        /// end values.
        /// </summary>
        protected override void ChangeDocument(InsertAnnotationRangeCommandContext context)
        {
            context.Document.InsertAnnotationRange(context.StartPosition, context.EndPosition, context.RangeStart, context.RangeEnd);
        }
    }

    /// <summary>
    /// Only the start marker is kept, because the delete call is given the start alone.
    /// </summary>
    internal class DeleteAnnotationRangeCommandContext : SnapshotCommandContext
    {
        public DeleteAnnotationRangeCommandContext(RadDocument document, AnnotationRangeStart rangeStart)
            : base(document)
        {
            this.RangeStart = rangeStart;
        }

        public AnnotationRangeStart RangeStart { get; private set; }
    }

    /// <summary>Takes away the markers of a range; its content stays.</summary>
    internal class DeleteAnnotationRangeCommand : SnapshotUndoableCommandBase<DeleteAnnotationRangeCommandContext>
    {
        protected override void ChangeDocument(DeleteAnnotationRangeCommandContext context)
        {
            context.Document.DeleteAnnotationRangePublicSubstitute(context.RangeStart);
        }
    }

    /// <summary>
    /// Carries the link data and the fragment whose inlines become the hyperlink's content.
    /// </summary>
    internal class InsertHyperlinkCommandContext : InsertCommandBaseContext
    {
        public InsertHyperlinkCommandContext(RadDocument document, HyperlinkInfo hyperlinkInfo, DocumentFragment fragment)
            : base(document)
        {
            this.HyperlinkInfo = hyperlinkInfo;
            this.Fragment = fragment;
        }

        public HyperlinkInfo HyperlinkInfo { get; private set; }
        public DocumentFragment Fragment { get; private set; }
    }

    /// <summary>Inserts the fragment's inlines at the caret as a hyperlink (markers around them, hyperlink style).</summary>
    internal class InsertHyperlinkCommand : InsertCommandBase<InsertHyperlinkCommandContext>
    {
        protected override bool CanExecuteOverride(InsertHyperlinkCommandContext context)
        {
            // Needs link data, a fragment, and at least one inline anywhere in the fragment; a
            // fragment holding no inline cannot execute.
            return context.HyperlinkInfo != null && context.Fragment != null && context.Fragment.EnumerateChildrenOfType<Inline>().Any();
        }

        protected override void ExecuteInsertCore(InsertHyperlinkCommandContext context)
        {
            // The inlines inserted come from a copy, not from the fragment held by the context,
            // and ToList gathers all of them before the document is changed.
            DocumentFragment copy = context.Fragment.CreateDeepCopy();
            context.Document.InsertHyperlinkPublicSubstitute(context.HyperlinkInfo, copy.EnumerateChildrenOfType<Inline>().ToList());
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Annotations.Bookmarks
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// The name plus the two positions the bookmark will span, fixed at construction.
    /// </summary>
    internal class InsertBookmarkCommandContext : SnapshotCommandContext
    {
        public InsertBookmarkCommandContext(RadDocument document, string bookmarkName, DocumentPosition startPosition, DocumentPosition endPosition)
            : base(document)
        {
            this.BookmarkName = bookmarkName;
            this.StartPosition = startPosition;
            this.EndPosition = endPosition;
        }

        public string BookmarkName { get; private set; }
        public DocumentPosition StartPosition { get; private set; }
        public DocumentPosition EndPosition { get; private set; }
    }

    internal class InsertBookmarkCommand : SnapshotUndoableCommandBase<InsertBookmarkCommandContext>
    {
        protected override void ChangeDocument(InsertBookmarkCommandContext context)
        {
            // The document call takes the positions first and the name last, the reverse of the
            // context constructor's order.
            context.Document.InsertBookmarkPublicSubstitute(context.StartPosition, context.EndPosition, context.BookmarkName);
        }
    }

    internal class DeleteBookmarkCommandContext : SnapshotCommandContext
    {
        public DeleteBookmarkCommandContext(RadDocument document, BookmarkRangeStart bookmarkRangeStart)
            : base(document)
        {
            this.BookmarkRangeStart = bookmarkRangeStart;
        }

        public BookmarkRangeStart BookmarkRangeStart { get; private set; }
    }

    internal class DeleteBookmarkCommand : SnapshotUndoableCommandBase<DeleteBookmarkCommandContext>
    {
        protected override void ChangeDocument(DeleteBookmarkCommandContext context)
        {
            // A bookmark is removed by the same document call as any other annotation range, given
            // its start marker.
            context.Document.DeleteAnnotationRangePublicSubstitute(context.BookmarkRangeStart);
        }
    }
}

namespace Telerik.WinForms.Documents.Commands.Annotations.Comments
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// The positions bounding the commented text, plus the comment object to attach there.
    /// </summary>
    internal class InsertCommentCommandContext : SnapshotCommandContext
    {
        public InsertCommentCommandContext(RadDocument document, DocumentPosition startPosition, DocumentPosition endPosition, Comment comment)
            : base(document)
        {
            this.StartPosition = startPosition;
            this.EndPosition = endPosition;
            this.Comment = comment;
        }

        public DocumentPosition StartPosition { get; private set; }
        public DocumentPosition EndPosition { get; private set; }
        public Comment Comment { get; private set; }
    }

    internal class InsertCommentCommand : SnapshotUndoableCommandBase<InsertCommentCommandContext>
    {
        protected override void ChangeDocument(InsertCommentCommandContext context)
        {
            context.Document.InsertCommentPublicSubstitute(context.StartPosition, context.EndPosition, context.Comment);
        }
    }

    internal class DeleteCommentCommandContext : SnapshotCommandContext
    {
        public DeleteCommentCommandContext(RadDocument document, CommentRangeStart commentRangeStart)
            : base(document)
        {
            this.CommentRangeStart = commentRangeStart;
        }

        public CommentRangeStart CommentRangeStart { get; private set; }
    }

    /// <summary>Removes a comment: its range markers (and with the end marker, the comment body).</summary>
    internal class DeleteCommentCommand : SnapshotUndoableCommandBase<DeleteCommentCommandContext>
    {
        protected override void ChangeDocument(DeleteCommentCommandContext context)
        {
            context.Document.DeleteAnnotationRangePublicSubstitute(context.CommentRangeStart);
        }
    }
}
