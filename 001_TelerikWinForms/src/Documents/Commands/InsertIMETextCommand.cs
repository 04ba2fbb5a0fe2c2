using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Commands
{
    #region InsertIMETextCommand

    /// <summary>
    /// Describes how the text in the IME composition should be transfered as a result from the TextComposition
    /// </summary>
    internal class InsertIMETextCommand : InsertCommandBase<InsertIMETextCommandContext>
    {
        /// <summary>
        /// Marks the context so the next ExecuteInsertCore replays the whole text as one plain
        /// insert instead of driving the composition state machine again.
        /// </summary>
        protected override void PrepareRedoExecute(InsertIMETextCommandContext context)
        {
            base.PrepareRedoExecute(context);
            context.IsInRedo = true;
        }

        /// <summary>
        /// Derived classes should use the ExecuteInsert method to perform the document modifications.
        /// </summary>
        /// <param name="context">the context intended for the command execution</param>
        protected override void ExecuteInsertCore(InsertIMETextCommandContext context)
        {
            // On redo the composition is already finished, so the text goes in with its final
            // style and no IME underline; the flag is cleared so any later execution takes the
            // composition path again.
            if (context.IsInRedo)
            {
                context.IsInRedo = false;

                context.Document.BeginStructureChange();
                context.Document.InsertPublicSubstitute(context.Text, context.Style);
                context.Document.EndStructureChange(true);
            }
            else
            {
                // Span style updates stay suspended while the temporary IME span is inserted or
                // edited, and are resumed in the finally block even if the insert throws.
                context.Document.SuspendCurrentSpanStyleUpdate();
                context.Document.BeginStructureChange();
                try
                {
                    string text = context.Text;

                    if (!string.IsNullOrEmpty(text))
                    {

                        // StartPosition is stored as a box index between calls, so it is
                        // re-resolved before use because earlier composition updates may have
                        // rebuilt the layout.
                        context.StartPosition.RestorePositionFromBoxIndex();

                        bool mergeSpans = false;
                        // A new composition span is created on preview input, or on an update when
                        // no IME-underlined span exists yet; a later update only rewrites that
                        // span's text.
                        if (context.CurrentInputEvent == InputEvents.OnPreviewTextInput
                            || context.CurrentInputEvent == InputEvents.OnTextInputUpdate && !context.HasInsertedSpan())
                        {
                            Span span = new Span();
                            span.CopyPropertiesFromStyle(context.Style);

                            // The IME underline is what GetInsertedSpan uses to recognise the
                            // composition span on later calls, so it must be set before insertion.
                            span.UnderlineDecoration = UnderlineTypes.ImeLine;
                            span.Text = text;
                            context.Document.InsertInlinePublicSubstitute(span);
                            // The inserted span is taken from the layout box before the caret,
                            // because the span passed in may be merged or copied during insertion.
                            SpanLayoutBox spanLayoutBox = context.Document.CaretPosition.GetPreviousSpanBox();
                            Span insertedSpan = spanLayoutBox.AssociatedSpan;

                            context.StartPosition.MoveToEndOfDocumentElement(insertedSpan);

                            context.IMEStartPosition = new DocumentPosition(context.Document);
                            context.IMEStartPosition.MoveToStartOfDocumentElement(insertedSpan);
                            mergeSpans = true;

                            context.IMEEndPosition = new DocumentPosition(context.Document);
                            // The composition end is the start of the following sibling, so the
                            // range covers the whole composed text.
                            context.IMEEndPosition.MoveToStartOfDocumentElement(insertedSpan.NextSibling);
                        }
                        else if (context.CurrentInputEvent == InputEvents.OnTextInputUpdate)
                        {
                            Span span = context.GetInsertedSpan();
                            span.Text = text;

                            context.StartPosition.MoveToEndOfDocumentElement(span);
                            context.IMEEndPosition = new DocumentPosition(context.Document);
                            context.IMEEndPosition.MoveToStartOfDocumentElement(span.NextSibling);
                        }
                        else
                        {
                            // Final commit: the composed span loses its IME underline, takes the
                            // real style and may merge with neighbours, so positions are anchored
                            // first to survive the merge.
                            Span insertedSpan = context.GetInsertedSpan();
                            DocumentPosition startPosition = new DocumentPosition(context.StartPosition);
                            startPosition.MoveToStartOfDocumentElement(insertedSpan);
                            startPosition.AnchorToNextFormattingSymbol();

                            DocumentPosition endPosition = new DocumentPosition(context.StartPosition);
                            endPosition.MoveToStartOfDocumentElement(insertedSpan.NextSibling);
                            endPosition.AnchorToNextFormattingSymbol();

                            context.StartPosition.AnchorToNextFormattingSymbol();

                            //remove the IME line
                            insertedSpan.ClearValue(Span.UnderlineDecorationProperty);
                            insertedSpan.CopyPropertiesFromStyle(context.Style);

                            // Merging can remove insertedSpan from the tree; only the anchored
                            // positions are used after this call.
                            context.Document.MergeSpansWithSameStyle((SpanLayoutBox)insertedSpan.FirstLayoutBox, false);

                            context.StartPosition.RemoveAnchorFromNextFormattingSymbol();
                            startPosition.RemoveAnchorFromNextFormattingSymbol();

                            context.IMEStartPosition = startPosition;

                            endPosition.RemoveAnchorFromNextFormattingSymbol();
                            context.IMEEndPosition = endPosition;

                            context.Document.CaretPosition.MoveToPosition(endPosition);

                            mergeSpans = true;
                        }

                        // Global properties are refreshed before positions are re-anchored, so the
                        // stored box indexes match the updated layout.
                        context.Document.UpdateGlobalProperties();

                        // IMEStartPosition is set only on the create and commit paths; a plain
                        // update keeps the anchor stored earlier.
                        if (mergeSpans)
                        {
                            context.IMEStartPosition.AnchorToCurrentBoxIndex();
                        }

                        context.IMEEndPosition.AnchorToCurrentBoxIndex();

                        context.StartPosition.AnchorToCurrentBoxIndex();
                    }
                }
                finally
                {
                    // Passing false here, unlike the other inserts, keeps this intermediate
                    // structure change from being treated as final while composition is ongoing.
                    context.Document.EndStructureChange(false);
                    context.Document.ResumeCurrentSpanStyleUpdate();
                }

                // After the final commit the caret is put after the composed text; intermediate
                // updates leave it alone.
                if (!string.IsNullOrEmpty(context.Text) && context.CurrentInputEvent == InputEvents.OnTextInput)
                {
                    context.Document.CaretPosition.MoveToPosition(context.IMEEndPosition);
                }
            }
        }

        /// <summary>
        /// The base undo removes the StartPosition to EndPosition range, so both are first widened
        /// to the recorded composition bounds, re-anchored to box indexes for later redo.
        /// </summary>
        protected override void UndoOverride(InsertIMETextCommandContext context)
        {
            context.IMEStartPosition.RestorePositionFromBoxIndex();
            context.StartPosition.RestorePositionFromBoxIndex();
            context.StartPosition.MoveToPosition(context.IMEStartPosition);
            context.StartPosition.AnchorToCurrentBoxIndex();

            context.IMEEndPosition.RestorePositionFromBoxIndex();
            context.EndPosition.RestorePositionFromBoxIndex();
            context.EndPosition.MoveToPosition(context.IMEEndPosition);
            context.EndPosition.AnchorToCurrentBoxIndex();

            base.UndoOverride(context);
        }
    }

    #endregion

    #region InsertTextCommandContext

    /// <summary>
    /// Encapsulates the necessary and initial info for an IInsertTextCommand.
    /// </summary>
    internal class InsertTextCommandContext : InsertCommandBaseContext
    {
        /// <summary>
        /// Gets a string representing the text to insert.
        /// </summary>
        public string Text
        {
            get;
            protected set;
        }

        /// <summary>
        /// Gets the style to apply the inserted text.
        /// </summary>
        public StyleDefinition Style
        {
            get;
            private set;
        }

        /// <summary>
        /// Initializes a new instance of the InsertTextCommandContext type.
        /// </summary>
        /// <param name="document">the document that the command works on</param>
        /// <param name="text">the text to insert – cannot be null or empty</param>
        /// <param name="style">the StyleDefinition object representing the style to apply to the text</param>
        public InsertTextCommandContext(RadDocument document, string text, StyleDefinition style)
            : base(document)
        {
            // Empty text is rejected here, so the IsNullOrEmpty checks in the IME command only
            // matter after UpdateText has replaced the value.
            Guard.ThrowExceptionIfNullOrEmpty(text, "text");
            Guard.ThrowExceptionIfNull(style, "style");

            this.Text = text;
            this.Style = style;
        }
    }

    /// <summary>
    /// Encapsulates the necessary and initial info for IInsertTextCommand/>.
    /// </summary>
    internal class InsertIMETextCommandContext : InsertTextCommandContext
    {
        public InputEvents CurrentInputEvent
        {
            get;
            set;
        }

        /// <summary>
        /// The start position of the text composition
        /// </summary>
        public DocumentPosition IMEStartPosition
        {
            get;
            set;
        }

        /// <summary>
        /// The end position of the text composition
        /// </summary>
        public DocumentPosition IMEEndPosition
        {
            get;
            set;
        }

        /// <summary>
        /// Set by PrepareRedoExecute and cleared on the first execution that reads it.
        /// </summary>
        public bool IsInRedo
        {
            get;
            set;
        }

        /// <summary>
        /// Initializes a new instance of the InsertIMETextCommandContext type.
        /// </summary>
        /// <param name="document">the document that the command works on</param>
        public InsertIMETextCommandContext(RadDocument document, string text, StyleDefinition style)
            : base(document, text, style)
        {
        }

        /// <summary>
        /// Tries to update the text for the command execution.
        /// </summary>
        /// <param name="text">the new text to use</param>
        /// <returns>true, if the new text was different from the existing - so there was an actual update; false otherwise</returns>
        public bool UpdateText(string text)
        {
            // Returning false lets callers skip re-executing when the composition text has not
            // changed.
            if (this.Text == text)
            {
                return false;
            }

            this.Text = text;

            return true;
        }

        /// <summary>
        /// Returns the span at the composition start only while it still carries the IME underline;
        /// after commit, or before any insert, this returns null.
        /// </summary>
        internal Span GetInsertedSpan()
        {
            if (this.IMEStartPosition != null)
            {
                // The position is restored from its box index to read the span, then anchored
                // again so later calls can still resolve it after layout changes.
                this.IMEStartPosition.RestorePositionFromBoxIndex();
                Span insertedSpan = this.IMEStartPosition.GetCurrentSpanBox().AssociatedSpan;
                this.IMEStartPosition.AnchorToCurrentBoxIndex();
                if (insertedSpan.UnderlineDecoration == UnderlineTypes.ImeLine)
                {
                    return insertedSpan;
                }
            }

            return null;
        }

        internal bool HasInsertedSpan()
        {
            return GetInsertedSpan() != null;
        }
    }

    #endregion

    #region InsertTextCommand

    internal class InsertSectionBreakCommand : InsertCommandBase<InsertSectionBreakCommandContext>
    {
        protected override bool CanExecuteOverride(InsertSectionBreakCommandContext context)
        {
            // A section break is refused where the caret location cannot hold one, before any base
            // checks run.
            if (!CommandHelper.CanExecuteInsertSectionBreak(context.Document.CaretPosition))
            {
                return false;
            }

            return base.CanExecuteOverride(context);
        }

        protected override void ExecuteInsertCore(InsertSectionBreakCommandContext context)
        {
            context.Document.BeginStructureChange();
            context.Document.InsertSectionPublicSubstitute(context.Document.CaretPosition, context.Style, context.SectionBreakType);
            context.Document.EndStructureChange(true);
        }
    }

    internal class InsertSectionBreakCommandContext : InsertCommandBaseContext
    {
        public SectionBreakType SectionBreakType
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the style to apply the inserted text.
        /// </summary>
        public StyleDefinition Style
        {
            get;
            private set;
        }

        
        public InsertSectionBreakCommandContext(RadDocument document, SectionBreakType sectionBreakType, StyleDefinition style)
            : base(document)
        {
            Guard.ThrowExceptionIfNull(style, "style");

            this.SectionBreakType = sectionBreakType;
            this.Style = style;
        }
    }

    /// <summary>
    /// Inserts text with a given style into the document.
    /// </summary>
    internal class InsertTextCommand : InsertCommandBase<InsertTextCommandContext>
    {
        /// <summary>
        /// Derived classes should use the ExecuteInsert method to perform the document modifications.
        /// </summary>
        /// <param name="context">the context intended for the command execution</param>
        protected override void ExecuteInsertCore(InsertTextCommandContext context)
        {
            context.Document.SuspendCurrentSpanStyleUpdate();
            try
            {
                context.Document.BeginStructureChange();
                context.Document.InsertPublicSubstitute(context.Text, context.Style);
                context.Document.EndStructureChange(true);
            }
            finally
            {
                context.Document.ResumeCurrentSpanStyleUpdate();
            }
        }
    }

    #endregion
}
