using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Whether an edit may go ahead: in a protected document only inside the permission ranges of
    /// the current user; never inside read-only ranges; deletions never through ranges that cannot
    /// be deleted. Each rule can be turned off.
    /// </summary>
    internal class PermissionChecker
    {
        private readonly RadDocument document;

        public PermissionChecker(RadDocument document)
        {
            this.document = document;
            this.RespectDocumentProtection = true;
            this.RespectReadOnlyRanges = true;
            this.RespectNonDeletableRanges = true;
        }

        public bool RespectDocumentProtection { get; set; }
        public bool RespectReadOnlyRanges { get; set; }
        public bool RespectNonDeletableRanges { get; set; }

        private bool IsProtected
        {
            get
            {
                DocumentProtectionSettings settings = this.document.ProtectionSettings;
                return this.RespectDocumentProtection && settings != null && settings.EnableDocumentProtection && settings.Enforce;
            }
        }

        /// <summary>The edit of the document's selection, or of the caret when nothing is selected.</summary>
        public bool HasEditingPermissions(bool isDeleting = false)
        {
            return this.HasEditingPermissions(isDeleting, (DocumentSelection)null, (DocumentPosition)null);
        }

        /// <summary>The edit of a selection (the document's when null) or, when it is empty, at the position (the caret when null).</summary>
        public bool HasEditingPermissions(bool isDeleting, DocumentSelection selection, DocumentPosition position)
        {
            selection = selection ?? this.document.Selection;
            if (selection != null && !selection.IsEmpty)
            {
                return this.CanEdit(selection.GetSelectedBoxes().Select(b => b.AssociatedInline), isDeleting);
            }

            return this.CanEditAt(position ?? this.document.CaretPosition, isDeleting);
        }

        /// <summary>The edit of what lies between two positions (or at the start when they meet).</summary>
        public bool HasEditingPermissions(bool isDeleting, DocumentPosition start, DocumentPosition end, bool includeEnd = false)
        {
            if (start == null || end == null || start == end)
            {
                return this.CanEditAt(start ?? end ?? this.document.CaretPosition, isDeleting);
            }

            DocumentSelection range = new DocumentSelection(this.document);
            range.AddSelectionStart(start);
            range.AddSelectionEnd(end);
            return this.CanEdit(range.GetSelectedBoxes().Select(b => b.AssociatedInline), isDeleting);
        }

        public bool HasEditingPermissionForParagraph(Paragraph paragraph, bool isDeleting)
        {
            return this.CanEdit(paragraph.Inlines, isDeleting);
        }

        public bool HasEditingPermissionsForAnnotationRange(AnnotationRangeStart rangeStart, bool isDeleting = false)
        {
            List<Inline> markers = new List<Inline> { rangeStart };
            if (rangeStart.End != null)
            {
                markers.Add(rangeStart.End);
            }

            return this.CanEdit(markers, isDeleting);
        }

        public bool HasEditingPermissionsForImage(ImageInline image, bool isDeleting)
        {
            return this.CanEdit(new Inline[] { image }, isDeleting);
        }

        /// <summary>The table at the caret.</summary>
        public bool HasEditingPermissionsForTable(bool isDeleting)
        {
            TableLayoutBox tableBox = this.document.CaretPosition.GetCurrentTableBox();
            return tableBox == null || this.HasEditingPermissionsForTable(tableBox.AssociatedTable, isDeleting);
        }

        public bool HasEditingPermissionsForTable(Table table, bool isDeleting = false)
        {
            return this.CanEdit(table.EnumerateChildrenOfType<Inline>(), isDeleting);
        }

        public bool HasEditingPermissionsForTables(IEnumerable<Table> tables, bool isDeleting = false)
        {
            return tables.All(t => this.HasEditingPermissionsForTable(t, isDeleting));
        }

        public bool HasEditingPermissionsForTableRow(TableRow row, bool isDeleting)
        {
            return this.CanEdit(row.EnumerateChildrenOfType<Inline>(), isDeleting);
        }

        public bool HasEditingPermissionsForTableCells(IEnumerable<TableCell> cells, bool isDeleting = false)
        {
            return cells.All(c => this.CanEdit(c.EnumerateChildrenOfType<Inline>(), isDeleting));
        }

        /// <summary>The grid column of the cell, in every row.</summary>
        public bool HasEditingPermissionsForTableColumn(TableCell cell, bool isDeleting)
        {
            Table table = cell.Row.Table;
            table.RecalculateGridIndexes();
            int column = cell.GridColumnIndex;
            return this.HasEditingPermissionsForTableCells(
                table.Rows.SelectMany(r => r.Cells).Where(c => c.GridColumnIndex <= column && c.GridColumnIndex + c.ColumnSpan > column), isDeleting);
        }

        /// <summary>Whether a command may run at the document's selection or caret, as the command's behaviour in a protected document says.</summary>
        public static bool CanExecuteRespectingRanges(RadDocument document, CanExecuteBehaviorInProtectedDocument behavior, bool respectReadOnlyRanges, bool respectProtection, bool isDeleting)
        {
            PermissionChecker checker = new PermissionChecker(document);
            checker.RespectReadOnlyRanges = respectReadOnlyRanges;
            checker.RespectDocumentProtection = respectProtection && behavior == CanExecuteBehaviorInProtectedDocument.InPermissionRange;
            if (behavior == CanExecuteBehaviorInProtectedDocument.Never && respectProtection && new PermissionChecker(document).IsProtected)
            {
                return false;
            }

            if (behavior == CanExecuteBehaviorInProtectedDocument.Always)
            {
                checker.RespectDocumentProtection = false;
            }

            return checker.HasEditingPermissions(isDeleting);
        }

        public static bool CanExecuteTableCommand(RadDocument document, Table table)
        {
            return new PermissionChecker(document).HasEditingPermissionsForTable(table, false);
        }

        private bool CanEditAt(DocumentPosition position, bool isDeleting)
        {
            InlineLayoutBox box = position != null ? position.GetCurrentInlineBox() : null;
            return box == null || this.CanEdit(new Inline[] { box.AssociatedInline }, isDeleting);
        }

        private bool CanEdit(IEnumerable<Inline> inlines, bool isDeleting)
        {
            bool isProtected = this.IsProtected;
            foreach (Inline inline in inlines)
            {
                if (inline == null)
                {
                    continue;
                }

                RadDocument root = inline.GetRootDocument() ?? this.document;
                if (isProtected && !root.IsInEditablePermissionRange(inline))
                {
                    return false;
                }

                // Only read-only ranges restrict editing: fields, hyperlinks, bookmarks and comments
                // are ordinary content. Inside a read-only range nothing may change, and with
                // deleting its markers may not go either.
                if (this.RespectReadOnlyRanges && root.GetContainingAnnotationRanges<ReadOnlyRangeStart>(inline, s => s.Position.CompareTo(inline) < 0).Any())
                {
                    return false;
                }

                if (isDeleting && this.RespectNonDeletableRanges && root.GetContainingAnnotationRanges<ReadOnlyRangeStart>(inline, null, true).Any())
                {
                    return false;
                }
            }

            return true;
        }
    }
}
