namespace Telerik.WinForms.Documents.Commands.Fields
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    internal class ChangeFieldDisplayModeCommandContext : InsertCommandBaseContext
    {
        private FieldRangeStart fieldStart;

        public ChangeFieldDisplayModeCommandContext(RadDocument document, FieldRangeStart fieldStart, FieldDisplayMode newFieldDisplayMode)
            : base(document)
        {
            this.fieldStart = fieldStart;
            this.NewFieldDisplayMode = newFieldDisplayMode;
        }

        public FieldDisplayMode NewFieldDisplayMode { get; private set; }
        public FieldDisplayMode OldFieldDisplayMode { get; set; }

        /// <summary>Where the field start is; found again through it after the content around has changed.</summary>
        public HierarchicalIndex FieldStartIndex { get; private set; }

        protected override void InitializeContextBeforeFirstExecute()
        {
            this.FieldStartIndex = HierarchicalIndex.GetHierarchicalIndexByBox(this.fieldStart.FirstLayoutBox);
            this.fieldStart = null;
        }
    }

    internal class UpdateFieldCommandContext : ChangeFieldDisplayModeCommandContext
    {
        public UpdateFieldCommandContext(RadDocument document, FieldRangeStart fieldStart, FieldDisplayMode newFieldDisplayMode)
            : base(document, fieldStart, newFieldDisplayMode)
        {
        }

        /// <summary>The content the field showed before the update (undo puts it back).</summary>
        public DocumentFragment OldContent { get; set; }
    }

    /// <summary>
    /// Shows a field's code, result or name: the content between its markers is replaced by the
    /// fragment of the new mode. Undo puts back the content of the old mode.
    /// </summary>
    internal class ChangeFieldDisplayModeCommand : ChangeFieldDisplayModeCommandBase<ChangeFieldDisplayModeCommandContext>
    {
        protected override void PrepareFieldBeforeChange(FieldRangeStart fieldStart, ChangeFieldDisplayModeCommandContext context)
        {
            context.OldFieldDisplayMode = fieldStart.Field.DisplayMode;
            FieldContent.Remove(context.Document, fieldStart);
            fieldStart.Field.DisplayMode = context.NewFieldDisplayMode;
        }

        protected override void UndoFieldChange(FieldRangeStart fieldStart, ChangeFieldDisplayModeCommandContext context)
        {
            FieldContent.Replace(context.Document, fieldStart, context.OldFieldDisplayMode);
        }
    }

    /// <summary>
    /// Updates a field: its fragments are built again from the document (page numbers, references,
    /// document variables ...) and the content of the mode asked for replaces the old content.
    /// </summary>
    internal class UpdateFieldCommand : ChangeFieldDisplayModeCommandBase<UpdateFieldCommandContext>
    {
        protected override void PrepareFieldBeforeChange(FieldRangeStart fieldStart, UpdateFieldCommandContext context)
        {
            context.OldFieldDisplayMode = fieldStart.Field.DisplayMode;
            context.OldContent = fieldStart.Field.GetFragmentByDisplayMode(context.OldFieldDisplayMode);
            FieldContent.Remove(context.Document, fieldStart);
            fieldStart.Field.Document = context.Document;
            fieldStart.Field.Update();
            fieldStart.Field.DisplayMode = context.NewFieldDisplayMode;
        }

        protected override void UndoFieldChange(FieldRangeStart fieldStart, UpdateFieldCommandContext context)
        {
            fieldStart.Field.SetFragmentByDisplayMode(context.OldFieldDisplayMode, context.OldContent);
            FieldContent.Replace(context.Document, fieldStart, context.OldFieldDisplayMode);
        }
    }

    internal static class FieldContent
    {
        /// <summary>Deletes what stands between a field's start and end markers.</summary>
        public static void Remove(RadDocument document, FieldRangeStart fieldStart)
        {
            DocumentPosition start = new DocumentPosition(document);
            start.MoveToStartOfNextDocumentElement(fieldStart);
            DocumentPosition end = new DocumentPosition(document);
            end.MoveToStartOfDocumentElement(fieldStart.End);
            if (start < end)
            {
                document.DeleteRangePublicSubstitute(start, end);
            }
        }

        /// <summary>Puts the field's fragment of the mode between its markers instead of what is there.</summary>
        public static void Replace(RadDocument document, FieldRangeStart fieldStart, FieldDisplayMode mode)
        {
            Remove(document, fieldStart);
            fieldStart.Field.DisplayMode = mode;
            DocumentFragment fragment = fieldStart.Field.GetFragmentByDisplayMode(mode);
            if (fragment != null)
            {
                document.CaretPosition.MoveToStartOfNextDocumentElement(fieldStart);
                document.InsertFragmentPublicSubstitute(fragment.CreateDeepCopy());
            }

            document.UpdateGlobalProperties();
        }
    }
}
