using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Annotations;
using Telerik.WinForms.Documents.Commands.Annotations.Bookmarks;
using Telerik.WinForms.Documents.Commands.Annotations.Comments;
using Telerik.WinForms.Documents.Commands.Lists;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the class that provides methods that change the state of the <see cref="Document"/>. Supports Undo/Redo.
    /// </summary>
    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        private const int InsertTextDisplayStringMaxLength = 50;
        private readonly RadDocument document;
        private readonly PermissionChecker permissionChecker;

        /// <summary>
        /// Gets the document.
        /// </summary>
        /// <value>
        /// The document.
        /// </value>
        public RadDocument Document
        {
            get { return document; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the editing operations must respect the protection of the document.
        /// <remarks>If the document protection mode is not NoProtecton, then all editing operations from the <see cref="RadDocumentEditor"/> will fail and no modifications will apply.</remarks>
        /// </summary>
        /// <remarks>Document protection is a document UI feature and its represented by the <see cref="DocumentProtectionMode"/> enumeration.</remarks>
        public bool RespectDocumentProtection
        {
            get { return permissionChecker.RespectDocumentProtection; }
            set { permissionChecker.RespectDocumentProtection = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the editing operations must respect the read-only ranges of the document. 
        /// If the selection or the current inline intersects with a read-only range and this property is set to true, the editing operations will not apply.
        /// </summary>
        public bool RespectReadOnlyRanges
        {
            get { return permissionChecker.RespectReadOnlyRanges; }
            set { permissionChecker.RespectReadOnlyRanges = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the editing operations must respect the non-delete ranges of the document.
        /// If the selection or the current inline intersects with a non-delete range and this property is set to true, the editing operations will not apply.
        /// </summary>
        public bool RespectNonDeletableRanges
        {
            get { return permissionChecker.RespectNonDeletableRanges; }
            set { permissionChecker.RespectNonDeletableRanges = value; }
        }

        /// <summary>
        /// Specifies whether text insertion by Return key is enabled.
        /// </summary>
        public bool AcceptsReturn { get; set; }

        private FieldDisplayMode FieldsDisplayMode
        {
            get { return this.Document.FieldsDisplayMode; }
        }

        private DocumentHistory History
        {
            get { return this.Document.History; }
        }
        private DocumentSelection Selection
        {
            get { return this.Document.Selection; }
        }
        private DocumentPosition CaretPosition
        {
            get { return this.Document.CaretPosition; }
        }
        private bool IsTrackChangesEnabled
        {
            get { return this.Document.IsTrackChangesEnabled; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RadDocumentEditor"/> class.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <exception cref="ArgumentException">The document argument must not be null.</exception>
        public RadDocumentEditor(RadDocument document)
        {
            Guard.ThrowExceptionIfNull(document, "document");
            this.document = document;
            this.permissionChecker = new PermissionChecker(this.document);
            // Return-key text insertion starts enabled.
            this.AcceptsReturn = true;
        }

        /// <summary>
        /// Performs the Undo operation.
        /// </summary>
        public void Undo()
        {
            if (this.Document.History.CanUndo)
            {
                this.Document.History.Undo();
            }
        }

        /// <summary>
        /// Performs the Redo operation.
        /// </summary>
        public void Redo()
        {
            if (this.Document.History.CanRedo)
            {
                this.Document.History.Redo();
            }
        }

        /// <summary>
        /// Marks the beginning of a logical operation + state change. Records the editor's current state.
        /// in order to support undo/redo of complex operations (e.g. spell check).
        /// </summary>
        public void BeginUndoGroup()
        {
            this.Document.History.BeginUndoGroup();
        }

        /// <summary>
        /// Cancels the undo recording. To be used after <see cref="BeginUndoGroup"/> method.
        /// </summary>
        /// <exception cref="InvalidOperationException">Cannot perform this action if not in undo group.</exception>
        public void CancelUndoGroup()
        {
            // Ending or cancelling without an open group is refused. The parameterless
            // EndUndoGroup passes an empty text to History directly and skips this check.
            if (!this.Document.History.IsInUndoGroup)
            {
                throw new InvalidOperationException("Cannot perform this action if not in undo group.");
            }
            this.Document.History.CancelUndoGroup();
        }

        /// <summary>
        /// Marks the end of a logical operation + state change. To be used after <see cref="BeginUndoGroup"/> method call.
        /// </summary>
        public void EndUndoGroup()
        {
            this.Document.History.EndUndoGroup(string.Empty);
        }

        /// <summary>
        /// Marks the end of a logical operation + state change. To be used after <see cref="BeginUndoGroup"/> method call.
        /// </summary>
        /// <param name="groupDisplayText">The display text for the undo operation.</param>
        /// <exception cref="InvalidOperationException">Cannot perform this action if not in undo group.</exception>
        public void EndUndoGroup(string groupDisplayText)
        {
            if (!this.Document.History.IsInUndoGroup)
            {
                throw new InvalidOperationException("Cannot perform this action if not in undo group.");
            }
            this.Document.History.EndUndoGroup(groupDisplayText);
        }

        private string GetDisplayText(string resourceStringKey)
        {
            return LocalizationManager.GetString(resourceStringKey);
        }

        /// <summary>
        /// The method inserts the specified bookmark in the selection or at the caret position if the selection is empty.
        /// </summary>
        public void InsertBookmark(string bookmarkName)
        {
            DocumentPosition start = null;
            DocumentPosition end = null;

            this.GetAnnotationStartEndPosition(out start, out end);

            this.InsertBookmarkInternal(bookmarkName, start, end);
        }

        private bool InsertBookmarkInternal(string bookmarkName, DocumentPosition start, DocumentPosition end)
        {
            // The permission check comes before the undo group is opened, so a refused insert
            // leaves no history entry.
            if (!this.permissionChecker.HasEditingPermissions(false, start, end))
            {
                return false;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertBookmarkCommand_Name")))
            {
                // Only one bookmark per name is kept. An existing bookmark with the same name is
                // removed first, inside the same undo group, so one undo restores the old bookmark
                // and drops the new one.
                BookmarkRangeStart existingBookmarkWithSameName = this.Document.GetBookmarkByName(bookmarkName);
                if (existingBookmarkWithSameName != null)
                {
                    DeleteBookmarkCommandContext deleteBookmarkContext = new DeleteBookmarkCommandContext(this.Document, existingBookmarkWithSameName);
                    DocumentCommands.DeleteBookmark.Execute(deleteBookmarkContext);
                }

                InsertBookmarkCommandContext contex = new InsertBookmarkCommandContext(document, bookmarkName, start, end);
                DocumentCommands.InsertBookmark.Execute(contex);
            }

            return true;
        }

        /// <summary>
        /// Deletes the bookmark with the specified name.
        /// </summary>
        public void DeleteBookmark(string bookmarkName)
        {
            BookmarkRangeStart start = this.Document.GetBookmarkByName(bookmarkName);
            if (start != null)
            {
                DeleteBookmark(start);
            }
        }

        /// <summary>
        /// Deletes the bookmark of the specified bookmark range start.
        /// </summary>
        /// <param name="bookmarkRangeStart">The bookmark range start which bookmark will be deleted.</param>
        public void DeleteBookmark(BookmarkRangeStart bookmarkRangeStart)
        {
            Guard.ThrowExceptionIfNull(bookmarkRangeStart, "bookmarkRangeStart");

            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(bookmarkRangeStart, false))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteBookmarkCommand_Name")))
            {
                DeleteBookmarkCommandContext deleteCtx = new DeleteBookmarkCommandContext(this.Document, bookmarkRangeStart);
                DocumentCommands.DeleteBookmark.Execute(deleteCtx);
            }
        }

        /// <summary>
        /// Inserts a single comment.
        /// </summary>
        /// <param name="comment">The comment.</param>
        public void InsertComment(Comment comment)
        {
            // Measure and arrange run first because the comment start and end positions are worked
            // out from the layout.
            this.Document.EnsureDocumentMeasuredAndArranged();
            DocumentPosition start, end;
            document.GetCommentStartEndPosition(out start, out end);

            if (!this.permissionChecker.HasEditingPermissions(false, start, end))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertCommentCommand_Name")))
            {
                InsertCommentCommandContext ctx = new InsertCommentCommandContext(this.Document, start, end, comment);
                DocumentCommands.InsertComment.Execute(ctx);
            }
        }

        /// <summary>
        /// Deletes the current comment specified by the caret position.
        /// </summary>
        public void DeleteComment()
        {
            Inline currentInline = CommandHelper.GetInlineFromCaretPositionOrSelection(this.Document);

            if (currentInline == null)
            {
                return;
            }

            // The first comment range containing the inline is the one removed. The second
            // argument is passed as true here, unlike the read-only lookup that passes false.
            CommentRangeStart commentRangeStart = this.Document.GetContainingAnnotationRanges<CommentRangeStart>(currentInline, true).FirstOrDefault();

            if (commentRangeStart == null)
            {
                return;
            }

            this.DeleteComment(commentRangeStart);
        }

        /// <summary>
        /// Deletes the specified CommentRange.
        /// </summary>
        /// <param name="commentRangeStart">The comment range start.</param>
        public void DeleteComment(CommentRangeStart commentRangeStart)
        {
            // Unlike DeleteBookmark and DeleteReadOnlyRange, this overload does not guard against
            // null and passes commentRangeStart straight to the permission checker.
            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(commentRangeStart, false))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteCommentCommand_Name")))
            {
                DeleteCommentCommandContext deleteCtx = new DeleteCommentCommandContext(this.Document, commentRangeStart);
                DocumentCommands.DeleteComment.Execute(deleteCtx);
            }
        }

        /// <summary>
        /// Deletes all comments from the document, starting from the last one. Deletion stops at the first comment that document protection prevents from being deleted.
        /// </summary>
        public void DeleteAllComments()
        {
            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteAllCommentsCommand_Name")))
            {
                // Deletion runs from the last comment to the first. The loop stops at the first
                // comment that may not be deleted, so the comments before it stay, while those
                // already deleted after it remain deleted within this undo group.
                IEnumerable<CommentRangeStart> commentRangeStarts = this.Document.EnumerateChildrenOfType<CommentRangeStart>().Reverse();

                foreach (CommentRangeStart commentRangeStart in commentRangeStarts)
                {
                    if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(commentRangeStart, false))
                    {
                        break;
                    }

                    DeleteCommentCommandContext deleteCtx = new DeleteCommentCommandContext(this.Document, commentRangeStart);
                    DocumentCommands.DeleteComment.Execute(deleteCtx);
                }
            }
        }

        /// <summary>
        /// Inserts a range of users that have permission to edit the current selection or the current position if the selection is empty.
        /// </summary>
        public void InsertPermissionRange(IEnumerable<PermissionRangeInfo> permissionInfos)
        {
            this.InsertPermissionRangeInternal(permissionInfos);
        }

        private bool InsertPermissionRangeInternal(IEnumerable<PermissionRangeInfo> permissionInfos)
        {
            DocumentPosition start = null;
            DocumentPosition end = null;

            this.GetAnnotationStartEndPosition(out start, out end);

            if (!this.permissionChecker.HasEditingPermissions(false, start, end))
            {
                return false;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertPermissionRangeCommand_Name")))
            {
                // All pairs are inserted inside the one undo group, so one undo removes the whole
                // set of permission ranges. If permissionInfos is empty, nothing is inserted, but
                // the caret and selection are still reset and saved.
                foreach (PermissionRangeInfo info in permissionInfos)
                {
                    PermissionRangeStart startAnnotationRange = new PermissionRangeStart()
                    {
                        Info = info
                    };

                    PermissionRangeEnd endAnnotationRange = new PermissionRangeEnd();
                    InsertAnnotationRangeCommandContext context = new InsertAnnotationRangeCommandContext(this.Document, start, end, startAnnotationRange, endAnnotationRange);
                    DocumentCommands.InsertAnnotationRange.Execute(context);

                    // Restore positions to mark the next pair of annotations.
                    var temp = (PermissionRangeEnd)end.GetPreviousInline();
                    // Re-anchor the pair of positions around the range just inserted: start moves
                    // past the new PermissionRangeStart and end moves in front of the new
                    // PermissionRangeEnd. Every further PermissionRangeInfo then nests inside the
                    // previous one, so all infos cover the same content.
                    start.MoveToInline(temp.Start);
                    start.MoveToNext();
                    end.MoveToInline(temp);

                }

                // After the loop, the caret and the selection span the content inside the
                // innermost range. This state is saved so that undo and redo restore the same
                // selection.
                Document.CaretPosition.MoveToPosition(start);
                Document.Selection.Clear();
                document.Selection.AddSelectionStart(start);
                Document.Selection.AddSelectionEnd(end);

                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
            }

            return true;
        }

        /// <summary>
        /// Deletes the specified permission range start.
        /// </summary>
        /// <param name="permissionRangeStart">The permission range start.</param>
        public void DeletePermissionRange(PermissionRangeStart permissionRangeStart)
        {
            this.DeletePermissionRangeInternal(permissionRangeStart);
        }

        private bool DeletePermissionRangeInternal(PermissionRangeStart permissionRangeStart)
        {
            if (!permissionChecker.HasEditingPermissionsForAnnotationRange(permissionRangeStart, false))
            {
                return false;
            }

            using (UndoGroupScope scope = new UndoGroupScope(Document, GetDisplayText("Documents_Commands_DeletePermissionRangeCommand_Name")))
            {
                DeleteAnnotationRangeCommandContext context = new DeleteAnnotationRangeCommandContext(Document, permissionRangeStart);
                DocumentCommands.DeleteAnnotationRange.Execute(context);
            }

            return true;
        }

        /// <summary>
        /// Updates all permission ranges in just one transaction. All found for the specified users in the current collection will be removed and new permission ranges that allow editing permissions will be added.
        /// </summary>
        /// <param name="permissionsToAdd">The permissions to add.</param>
        /// <param name="permissionsToRemove">The permissions to remove.</param>
        public void UpdatePermissionRanges(IEnumerable<PermissionRangeInfo> permissionsToAdd, IEnumerable<PermissionRangeInfo> permissionsToRemove)
        {
            using (UndoGroupScope scope = new UndoGroupScope(this.document, GetDisplayText("Documents_Commands_InsertPermissionRangeCommand_Name")))
            {
                // The inner insert opens its own UndoGroupScope inside this one, so adding and
                // removing ranges end up as one history entry. If the insert is refused, the outer
                // scope is cancelled and nothing is recorded.
                if (!this.InsertPermissionRangeInternal(permissionsToAdd))
                {
                    scope.Cancel();
                    return;
                }

                // The ranges to delete are collected only after the new ranges are inserted. Any
                // new range whose Info is also in permissionsToRemove therefore counts as a match
                // too.
                HashSet<PermissionRangeStart> permissionRangesToDelete = this.GetPermissionRangesToDelete(permissionsToRemove);

                foreach (PermissionRangeStart annotation in permissionRangesToDelete)
                {
                    // The first refused deletion cancels the whole scope. Ranges already deleted
                    // in this call, and the ranges inserted above, are not kept as an undo step.
                    if (!this.DeletePermissionRangeInternal(annotation))
                    {
                        scope.Cancel();
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Collects every PermissionRangeStart that contains a selected inline and whose Info is in
        /// permissionsToRemove. An Info matches by the equality PermissionRangeInfo defines.
        /// </summary>
        private HashSet<PermissionRangeStart> GetPermissionRangesToDelete(IEnumerable<PermissionRangeInfo> permissionsToRemove)
        {
            HashSet<Inline> trackedInlines = new HashSet<Inline>();
            HashSet<PermissionRangeInfo> info = new HashSet<PermissionRangeInfo>(permissionsToRemove);
            HashSet<PermissionRangeStart> permissionRangesToDelete = new HashSet<PermissionRangeStart>();
            foreach (InlineLayoutBox selectedBox in this.Selection.GetSelectedBoxes())
            {
                // Several layout boxes can belong to one inline, so each inline is looked up only
                // once. The HashSet result also drops a range reached from more than one inline.
                if (trackedInlines.Add(selectedBox.AssociatedInline))
                {
                    foreach (PermissionRangeStart range in document.GetContainingAnnotationRanges<PermissionRangeStart>(selectedBox.AssociatedInline, true))
                    {
                        if (info.Contains(range.Info))
                        {
                            permissionRangesToDelete.Add(range);
                        }
                    }
                }
            }

            return permissionRangesToDelete;
        }

        /// <summary>
        /// Inserts read-only range in the current selection. Does nothing if the selection is empty.
        /// </summary>
        public void InsertReadOnlyRange()
        {
            if (this.Document.Selection.IsEmpty)
            {
                return;
            }

            this.InsertAnnotationRange(new ReadOnlyRangeStart(), new ReadOnlyRangeEnd());
        }

        /// <summary>
        /// Deletes the read-only range in the current selection or at the caret position if the selection is empty.
        /// </summary>
        public void DeleteReadOnlyRange()
        {
            // Nothing happens when the selection has more than one range, so only one read-only
            // range is removed at a time.
            if (this.Document.Selection.Ranges.Count > 1)
            {
                return;
            }

            ReadOnlyRangeStart start = this.GetReadOnlyRangeToDelete();
            if (start == null)
            {
                return;
            }

            DeleteReadOnlyRange(start);
        }

        /// <summary>
        /// Deletes the specified read-only range.
        /// </summary>
        /// <param name="readOnlyRangeStart">The read-only range start.</param>
        public void DeleteReadOnlyRange(ReadOnlyRangeStart readOnlyRangeStart)
        {
            Guard.ThrowExceptionIfNull(readOnlyRangeStart, "readOnlyRangeStart");

            if (!permissionChecker.HasEditingPermissionsForAnnotationRange(readOnlyRangeStart, false))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteReadOnlyRangeCommand_Name")))
            {
                DeleteAnnotationRangeCommandContext context = new DeleteAnnotationRangeCommandContext(this.Document, readOnlyRangeStart);
                DocumentCommands.DeleteAnnotationRange.Execute(context);
            }
        }

        /// <summary>
        /// With an empty selection, the read-only range is taken at the caret's inline box.
        /// Otherwise, the first read-only range found between the start and end boxes of any
        /// selection range is taken, in the order of the ranges.
        /// </summary>
        private ReadOnlyRangeStart GetReadOnlyRangeToDelete()
        {
            if (this.Document.Selection.IsEmpty)
            {
                InlineLayoutBox currentInlineBox = this.Document.CaretPosition.GetCurrentInlineBox();
                // The caret can have no inline box, and then there is nothing to delete.
                if (currentInlineBox == null)
                {
                    return null;
                }
                return this.Document.GetContainingAnnotationRanges<ReadOnlyRangeStart>(currentInlineBox.AssociatedInline, false).FirstOrDefault();
            }

            foreach (SelectionRange range in this.Document.Selection.Ranges)
            {
                HierarchicalIndex startBox = HierarchicalIndex.GetHierarchicalIndexByBox(range.StartPosition.GetCurrentInlineBox(), 0);
                HierarchicalIndex endBox = HierarchicalIndex.GetHierarchicalIndexByBox(range.EndPosition.GetCurrentInlineBox(), 0);
                ReadOnlyRangeStart start = document.GetContainingAnnotationRanges<ReadOnlyRangeStart>(startBox, endBox).FirstOrDefault();
                if (start != null)
                {
                    return start;
                }
            }

            return null;
        }



        /// <summary>
        /// Inserts a footnote at the current caret position.
        /// </summary>
        public void InsertFootnote()
        {
            this.InsertNoteInternal(Note.CreateDefaultFootnote(), new FootnoteRangeStart(), new FootnoteRangeEnd(), false);
        }

        /// <summary>
        /// Inserts a footnote at the current caret position.
        /// </summary>
        public void InsertFootnote(Note footnote)
        {
            Guard.ThrowExceptionIfNull(footnote, "footnote");

            this.InsertNoteInternal(footnote, new FootnoteRangeStart(), new FootnoteRangeEnd(), false);
        }

        /// <summary>
        /// Inserts a endnote at the current caret position.
        /// </summary>
        public void InsertEndnote()
        {
            this.InsertNoteInternal(Note.CreateDefaultEndnote(), new EndnoteRangeStart(), new EndnoteRangeEnd(), this.SouldInvalidateLastSectionOnInsertEndnote());
        }

        /// <summary>
        /// Inserts a endnote at the current caret position.
        /// </summary>
        public void InsertEndnote(Note endnote)
        {
            Guard.ThrowExceptionIfNull(endnote, "endnote");

            this.InsertNoteInternal(endnote, new EndnoteRangeStart(), new EndnoteRangeEnd(), this.SouldInvalidateLastSectionOnInsertEndnote());
        }

        /// <summary>
        /// Returns true only when endnotes go at the document end and the caret is not in the last
        /// section. In that case, the last section's layout must be rebuilt so the endnote can be
        /// placed in it.
        /// </summary>
        private bool SouldInvalidateLastSectionOnInsertEndnote()
        {
            // The workarround below is necessary in order to invalidate the layout of the last section, so the endnote can be positioned in it.
            return this.Document.EndnotesPosition == EndnotesPosition.DocumentEnd && this.CaretPosition.GetCurrentSectionBox().AssociatedSection != this.Document.Sections.Last;
        }

        private static void InvlalidateLastSection(RadDocument doc)
        {
            doc.Sections.Last.InvalidateAssociatedBoxesLayout();
            doc.UpdateLayout();
        }

        private void InsertNoteInternal(Note note, NoteRangeStartBase noteStart, NoteRangeEndBase noteEnd, bool shouldInvalidateLastSection)
        {
            Guard.ThrowExceptionIfNull(note, "note");

            // A fresh, empty DocumentSelection is passed, so only the caret position is checked
            // and not the user's current selection.
            if (!this.permissionChecker.HasEditingPermissions(false, new DocumentSelection(this.Document), this.Document.CaretPosition))
            {
                return;
            }

            string resourceKey = noteStart is FootnoteRangeStart ? "Documents_Commands_InsertFootnoteCommand_Name" : "Documents_Commands_InsertEndnoteCommand_Name";
            string displayName = GetDisplayText(resourceKey);

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, displayName))
            {
                // The note goes in at the caret, not over the selection. The selection is saved
                // for undo and then cleared so that inserting the fragment does not replace the
                // selected content.
                if (!this.Document.Selection.IsEmpty)
                {
                    DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                    this.Document.Selection.Clear();
                }

                if (shouldInvalidateLastSection)
                {
                    // Delegates are registered on both sides of the insert: the first runs on undo
                    // and the second on redo, after the content changes. The last section is then
                    // relaid out in either direction.
                    DocumentCommands.DelegateCommand.Execute(new DelegateCommandContext(this.Document, null, new Action<RadDocument>(RadDocumentEditor.InvlalidateLastSection)));
                }

                DocumentFragment fragment = CreateFootnoteFragment(note, noteStart, noteEnd);
                this.InsertFragmentInternal(fragment);

                if (shouldInvalidateLastSection)
                {
                    DocumentCommands.DelegateCommand.Execute(new DelegateCommandContext(this.Document, new Action<RadDocument>(RadDocumentEditor.InvlalidateLastSection), null));
                }
            }
        }

        /// <summary>
        /// The fragment is start marker, number span, end marker. The end is paired with the start
        /// and carries the note before either goes into the document.
        /// </summary>
        private DocumentFragment CreateFootnoteFragment(Note footnote, NoteRangeStartBase noteStart, NoteRangeEndBase noteEnd)
        {
            noteEnd.Note = footnote;

            noteEnd.PairWithStart(noteStart);

            DocumentFragment fragment = new DocumentFragment();
            fragment.Add(noteStart);
            Span span = noteStart.CreateSpan();

            // The number span takes the note body's font family only when that body's first span
            // sets it locally. Otherwise, the span keeps its default font family.
            FontFamily fontFamily = GetFontFamilyFromNote(footnote);
            if (fontFamily != null)
            {
                span.FontFamily = fontFamily;
            }

            fragment.Add(span);
            fragment.Add(noteEnd);
            return fragment;
        }

        private FontFamily GetFontFamilyFromNote(Note note)
        {
            if (note.Body == null)
            {
                return null;
            }

            Span span = note.Body.EnumerateChildrenOfType<Span>().FirstOrDefault();
            if (span != null && span.GetPropertyValueSource(Span.FontFamilyProperty) == RadValueSource.Local)
            {
                return span.FontFamily;
            }

            return null;
        }

        /// <summary>
        /// Inserts the specified hyperlink in the current selection or at the caret position if the selection is 
        /// empty and uses the DocumentHyperlinkStyle for the hyperlink text.
        /// If the selection contains multiple ranges the operation will not succeed.
        /// </summary>
        /// <param name="hyperlinkInfo"></param>
        /// <param name="hyperlinkStyle"></param>
        [System.Obsolete("The parameter hyperlinkStyle is not used. The document hyperlink style will be used instead")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, StyleDefinition hyperlinkStyle)
        {
            this.InsertHyperlink(hyperlinkInfo);
        }

        /// <summary>
        /// Uses the DocumentHyperlinkStyle for the text.
        /// </summary>
        [System.Obsolete("The parameter hyperlinkStyle is not used. The document hyperlink style will be used instead")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText, StyleDefinition hyperlinkStyle)
        {
            this.InsertHyperlink(hyperlinkInfo, hyperlinkText);
        }

        /// <summary>
        /// Inserts the specified hyperlink in the current selection or at the caret position if the selection is empty
        /// and uses the DocumentHyperlinkStyle for the hyperlink text.
        /// If the selection contains multiple ranges the operation will not succeed.
        /// </summary>
        /// <param name="hyperlinkInfo"></param>
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo)
        {
            // A hyperlink over a selection with several ranges is not inserted. The selected
            // content is copied so it can become the link text after the selection is deleted.
            if (this.Document.Selection.Ranges.Count == 1)
            {
                DocumentFragment copy = this.Document.Selection.CopySelectedDocumentElements(false);
                this.InsertHyperlinkInternal(hyperlinkInfo, copy);
            }
        }

        /// <summary>
        /// Inserts a hyperlink with the specified text in the current selection or at the caret position if the selection is empty
        /// and uses the DocumentHyperlinkStyle for the hyperlink text.
        /// </summary>
        /// <param name="hyperlinkInfo"></param>
        /// <param name="hyperlinkText"></param>
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText)
        {
            DocumentFragment fragment = new DocumentFragment();
            fragment.Add(new Span(hyperlinkText));

            this.InsertHyperlinkInternal(hyperlinkInfo, fragment);
        }

        /// <summary>
        /// Inserts an hyperlink with the specified inlines as content.
        /// </summary>
        /// <param name="hyperlinkInfo">The hyperlink info.</param>
        /// <param name="inlines">Content of the link.</param>
        public void InsertHyperlink(HyperlinkInfo hyperlinkInfo, IEnumerable<Inline> inlines)
        {
            DocumentFragment fragment = new DocumentFragment();
            foreach (Inline inline in inlines)
            {
                // Hyperlink start and end markers are dropped from the content, so a new link
                // cannot contain pieces of another link.
                if (!(inline is IHyperlinkRangeMarker))
                {
                    fragment.Add(inline);
                }
            }

            this.InsertHyperlinkInternal(hyperlinkInfo, fragment);
        }

        private bool InsertHyperlinkInternal(HyperlinkInfo hyperlinkInfo, DocumentFragment fragment)
        {
            // Null selection and position are passed here, so the permission checker applies its
            // own default to what it checks.
            if (!permissionChecker.HasEditingPermissions(false, (DocumentSelection)null, (DocumentPosition)null))
            {
                return false;
            }

            // CanExecute is asked before any undo group is opened, so a refused link leaves the
            // selection and history as they were.
            fragment = PrepareHyperlinkFragment(fragment);
            InsertHyperlinkCommandContext ctx = new InsertHyperlinkCommandContext(this.Document, hyperlinkInfo, fragment);
            if (!DocumentCommands.InsertHyperlink.CanExecute(ctx))
            {
                return false;
            }

            using (UndoGroupScope scope = new UndoGroupScope(Document, GetDisplayText("Documents_Commands_InsertHyperlinkCommand_Name")))
            {
                //remove selection; return early if something went wrong.
                if (this.Document.Selection.IsEmpty == false && this.DeleteSelection(false) == false)
                {
                    scope.Cancel();
                    return false;
                }

                return DocumentCommands.InsertHyperlink.Execute(ctx);
            }
        }

        /// <summary>
        /// Removes the hyperlink and the <see cref="DocumentHyperlinkStyle"/> for the text.
        /// </summary>
        public void DeleteHyperlink()
        {
            // The hyperlink is removed only when the selection is empty; the link is found from
            // the caret position.
            if (!document.Selection.IsEmpty)
            {
                return;
            }


            bool deleteWholeLink = false;
            // deleteWholeLink is set by the lookup and decides whether the whole link or only part
            // of it is removed.
            HyperlinkRangeStart hyperlinkRangeToDelete = GetCurrentHyperlinkRangeStartToDelete(document, out deleteWholeLink);
            if (hyperlinkRangeToDelete == null)
            {
                return;
            }

            DeleteHyperlinkInternal(hyperlinkRangeToDelete, deleteWholeLink);
        }
    }
}
