/*
 * Applies character, paragraph, table-style and image formatting to the editor's document, mostly
 * through the current selection. Each public method first asks the permission checker for editing
 * rights and returns silently if they are refused. It then opens an UndoGroupScope labelled with a
 * localized display text, so everything it runs undoes as one step. Inside that scope it builds a
 * command context bound to the Document and passes it to one DocumentCommands entry. Toggle
 * methods read the current span style and call the matching Change method. ChangeStyleName picks
 * span, paragraph or table styling from the style's type, its linked style and how much of the
 * paragraph is selected.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Commands.Styles;
    using Telerik.WinForms.Documents.Commands.Styles.Spans;
    using Telerik.WinForms.Documents.History;
    using Telerik.WinForms.Documents.Model.Fields;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Selection;

    public partial class RadDocumentEditor : IDocumentEditor, Telerik.WinForms.Documents.UI.ITextInputCommandsHandler
    {
        /// <summary>
        /// Finds the range a caption-reference bookmark should cover, relative to a caption's
        /// sequence field. Both positions start just after the field, and end is then moved past
        /// any bookmark markers there. OnlyLabelAndNumber moves only start back to the paragraph's
        /// beginning, giving the label and number up to the field. OnlyCaption moves only end
        /// forward to the paragraph's last position, giving the text after the number.
        /// EntireContent, PageNumber, RelativePosition and any value not listed fall through to the
        /// statements after the switch, which cover the whole paragraph.
        /// </summary>
        private void GetPositionsForCaptionReferenceBookmark(FieldRangeStart seqenceFieldStart, ReferenceContentType contentType, out DocumentPosition start, out DocumentPosition end)
        {
            start = new DocumentPosition(this.Document.DocumentLayoutBox, true);
            // The position goes to the end of the field's End element and then steps one position
            // further, so the range begins after the field rather than on it.
            start.MoveToEndOfDocumentElement(seqenceFieldStart.End);
            start.MoveToNext();
            // end begins where start is and is moved on its own; start is not touched by the
            // skipping below.
            end = new DocumentPosition(start, true);
            // Skipping existing bookmark markers here keeps the range from ending on a marker that
            // directly follows the field.
            this.SkipBookmarkAnnotations(end);
            switch (contentType)
            {
                case ReferenceContentType.EntireContent:
                    break;
                case ReferenceContentType.OnlyLabelAndNumber:
                    start.MoveToFirstPositionInParagraph();
                    return;
                case ReferenceContentType.OnlyCaption:
                    end.MoveToLastPositionInParagraph();
                    return;
                case ReferenceContentType.PageNumber:
                    break;
                case ReferenceContentType.RelativePosition:
                    break;
            }
            // Only the cases that break out of the switch reach here, and they take the whole
            // paragraph.
            start.MoveToFirstPositionInParagraph();
            end.MoveToLastPositionInParagraph();
        }

        /// <summary>
        /// Moves pos forward while the inline under it is a bookmark start or end marker. It stops
        /// at the first other inline, or as soon as the inline's parent is no longer the paragraph
        /// the position started in.
        /// </summary>
        private void SkipBookmarkAnnotations(DocumentPosition pos)
        {
            // The paragraph is captured before the loop, so the loop ends once the position steps
            // into another paragraph.
            Paragraph paragraph = pos.GetCurrentParagraphBox().AssociatedParagraph;
            Inline currentSpan = pos.GetCurrentInline();
            while (currentSpan.Parent == paragraph && (currentSpan is BookmarkRangeStart || currentSpan is BookmarkRangeEnd))
            {
                pos.MoveToNext();
                currentSpan = pos.GetCurrentInline();
            }
        }

        /// <summary>
        /// Builds an unattached reference field for the chosen content type. PageNumber yields a
        /// PageReferenceField. Every other type yields a ReferenceField, whose
        /// ShouldDisplayRelativePosition is true only for RelativePosition. Both kinds get the
        /// hyperlink flag from the caller and show their display name rather than a result.
        /// </summary>
        private ReferenceFieldBase CreateReferenceField(ReferenceContentType contentType, bool createAsHyperlink)
        {
            ReferenceFieldBase result;
            if (contentType == ReferenceContentType.PageNumber)
            {
                result = new PageReferenceField();
            }
            else
            {
                ReferenceField referenceField = new ReferenceField();
                referenceField.ShouldDisplayRelativePosition = contentType == ReferenceContentType.RelativePosition;
                result = referenceField;
            }
            result.ShouldCreateHyperlink = createAsHyperlink;
            result.DisplayMode = FieldDisplayMode.DisplayName;
            return result;
        }

        /// <summary>
        /// Same as the two-argument overload with linked-style substitution enabled.
        /// </summary>
        public void ChangeStyleName(string styleName)
        {
            this.ChangeStyleName(styleName, true);
        }

        /// <summary>
        /// Applies the named style to the selection, or resets styling when styleName is null. It
        /// works out unchangedStyleType, the kind of style to apply, which stays Default when the
        /// name is null, unknown, or of a type not handled below. It then clears span formatting
        /// for character and default cases. Last, it sets the style name on spans, paragraphs or
        /// tables, all inside one undo group.
        /// </summary>
        public void ChangeStyleName(string styleName, bool useLinkedStyle)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_StyleNameCommand_Name")))
            {
                StyleDefinition styleDefinition = null;
                if (styleName != null)
                {
                    styleDefinition = this.Document.StyleRepository.GetValueOrNull(styleName, true);
                }

                StyleType unchangedStyleType = StyleType.Default;

                List<Model.Paragraph> selectedParagraphs = Document.Selection.GetSelectedParagraphs().ToList();
                // && binds tighter than ||, so this is true for a bare caret, for a single range
                // crossing several paragraphs, or for one paragraph selected in full. Selecting a
                // single word inside one paragraph gives false.
                bool wholeParagraphSelected = Document.Selection.IsEmpty ||
                    (selectedParagraphs.Count > 1 && Document.Selection.Ranges.Count == 1 ||
                     selectedParagraphs.Count == 1 && this.Document.Selection.IsWholeParagraphSelected(selectedParagraphs[0]));

                if (styleDefinition != null)
                {
                    // A table style takes effect only when at least one table is selected, and
                    // then it wins no matter how much text is selected.
                    if (styleDefinition.Type == StyleType.Table && CommandHelper.GetSelectedTables(Document).Any())
                    {
                        unchangedStyleType = StyleType.Table;
                    }
                    else if (wholeParagraphSelected)
                    {
                        // With whole paragraphs selected, a character style that has a linked
                        // paragraph style is swapped for that paragraph style when useLinkedStyle
                        // is true. styleName is replaced with the linked style's name.
                        if (styleDefinition.Type == StyleType.Character)
                        {
                            if (useLinkedStyle && styleDefinition.HasLinkedStyleOfType(StyleType.Paragraph))
                            {
                                unchangedStyleType = StyleType.Paragraph;
                                styleName = styleDefinition.LinkedStyle.Name;
                            }
                            else
                            {
                                unchangedStyleType = StyleType.Character;
                            }
                        }
                        else if (styleDefinition.Type == StyleType.Paragraph)
                        {
                            unchangedStyleType = StyleType.Paragraph;
                        }
                    }
                    else
                    {
                        // With part of a paragraph selected, the swap runs the other way. A
                        // paragraph style that has a linked character style is applied as that
                        // character style, so only the selected text changes.
                        if (styleDefinition.Type == StyleType.Paragraph)
                        {
                            if (useLinkedStyle && styleDefinition.HasLinkedStyleOfType(StyleType.Character))
                            {
                                unchangedStyleType = StyleType.Character;
                                styleName = styleDefinition.LinkedStyle.Name;
                            }
                            else
                            {
                                unchangedStyleType = StyleType.Paragraph;
                            }
                        }
                        else if (styleDefinition.Type == StyleType.Character)
                        {
                            unchangedStyleType = StyleType.Character;
                        }
                    }
                }

                // For Character and Default, span formatting is cleared before anything else. If
                // the span style command cannot run, the method returns inside the undo scope and
                // applies no style name. Paragraph and Table skip this step.
                switch (unchangedStyleType)
                {
                    case StyleType.Paragraph:
                    case StyleType.Table:
                        break;
                    default:
                        if (CommandHelper.CanExecuteChangeSpanStyleCommand(this.Document))
                        {
                            ChangeSpanStyleCommandBaseContext clearSpanFormattingContext = new ChangeSpanStyleCommandBaseContext(this.Document);
                            DocumentCommands.ClearSpanFormatting.Execute(clearSpanFormattingContext);
                        }
                        else
                        {
                            return;
                        }
                        break;
                }

                // A name that was not found in the repository stops here, after any clearing
                // above. A found style whose type maps to Default also reaches the helper, but the
                // helper does nothing for Default.
                if (styleName != null)
                {
                    if (styleDefinition != null)
                    {
                        this.ExecuteChangeStyleNameCommand(unchangedStyleType, styleName);
                    }
                }
                else
                {
                    // A null name resets the paragraph style only when whole paragraphs are
                    // selected. The character style is always reset.
                    if (wholeParagraphSelected)
                    {
                        this.ExecuteChangeStyleNameCommand(StyleType.Paragraph, null);
                    }
                    this.ExecuteChangeStyleNameCommand(StyleType.Character, null);
                }
            }
        }

        /// <summary>
        /// Sets the style name for one style type; a null styleName resets it. The Character path
        /// returns without changes if the span style command cannot run. Otherwise it clears span
        /// formatting and then sets the span style name. The Paragraph path clears paragraph
        /// formatting and then sets the paragraph style name. The Table path sets the table style
        /// name without clearing anything. Default and any other type do nothing.
        /// </summary>
        private void ExecuteChangeStyleNameCommand(StyleType type, string styleName)
        {
            if (type == StyleType.Character)
            {
                if (!CommandHelper.CanExecuteChangeSpanStyleCommand(this.Document))
                {
                    return;
                }
                ChangeSpanStyleCommandBaseContext clearSpanFormattingContext = new ChangeSpanStyleCommandBaseContext(this.Document);
                DocumentCommands.ClearSpanFormatting.Execute(clearSpanFormattingContext);

                ChangeSpanStylePropertyCommandContext<string> changeSpanStyleNameContext = new ChangeSpanStylePropertyCommandContext<string>(this.Document, styleName);
                DocumentCommands.ChangeSpanStyleName.Execute(changeSpanStyleNameContext);
            }
            else if (type == StyleType.Paragraph)
            {
                // The clearing context is built with both value arguments null.
                Telerik.WinForms.Documents.Commands.Styles.Paragraphs.ChangeParagraphStylePropertyCommandContext<ParagraphProperties> clearSpanFormattingContext = new Telerik.WinForms.Documents.Commands.Styles.Paragraphs.ChangeParagraphStylePropertyCommandContext<ParagraphProperties>(this.Document, null, null);
                DocumentCommands.ClearParagraphFormatting.Execute(clearSpanFormattingContext);

                Telerik.WinForms.Documents.Commands.Styles.Paragraphs.ChangeParagraphStyleNameCommandContext changeParagraphStyleNameCommandContext = new Telerik.WinForms.Documents.Commands.Styles.Paragraphs.ChangeParagraphStyleNameCommandContext(this.Document, styleName);
                DocumentCommands.ChangeParagraphStyleName.Execute(changeParagraphStyleNameCommandContext);
            }
            else if (type == StyleType.Table)
            {
                Telerik.WinForms.Documents.Commands.Styles.Tables.ChangeTableStylePropertyCommandContext<string> changeTableStyleCommandContext = new Telerik.WinForms.Documents.Commands.Styles.Tables.ChangeTableStylePropertyCommandContext<string>(this.Document, styleName);
                DocumentCommands.ChangeTableStyleName.Execute(changeTableStyleCommandContext);
            }
        }

        /// <summary>
        /// Sets the tag of the given element, which need not be in the selection, as one undoable
        /// step.
        /// </summary>
        public void ChangeDocumentElementTag(DocumentElement element, string tag)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTag_Name")))
            {
                ChangeDocumentElementTagCommandContext context = new ChangeDocumentElementTagCommandContext(this.Document, element, tag);
                DocumentCommands.ChangeDocumentElementTag.Execute(context);
            }
        }

        /// <summary>
        /// Sets the font weight of the selected spans, under the undo label of the bold command.
        /// </summary>
        public void ChangeFontWeight(WinControls.RichTextEditor.UI.FontWeight fontWeight)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_BoldCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.FontWeight> context = new ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.FontWeight>(this.Document, fontWeight);
                DocumentCommands.ChangeSpanFontWeight.Execute(context);
            }
        }

        /// <summary>
        /// Sets the font style of the selected spans, under the undo label of the italic command.
        /// </summary>
        public void ChangeFontStyle(WinControls.RichTextEditor.UI.FontStyle fontStyle)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ItalicCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.FontStyle> context = new ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.FontStyle>(this.Document, fontStyle);
                DocumentCommands.ChangeSpanFontStyle.Execute(context);
            }
        }

        /// <summary>
        /// Sets or removes strikethrough on the selected spans.
        /// </summary>
        public void ChangeStrikethrough(bool isStriketrough)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_StrikethroughCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<bool> context = new ChangeSpanStylePropertyCommandContext<bool>(this.Document, isStriketrough);
                DocumentCommands.ChangeSpanStrikethrough.Execute(context);
            }
        }

        /// <summary>
        /// Reads the current span style's weight and applies its opposite via ChangeFontWeight,
        /// which checks permissions again and opens its own undo group.
        /// </summary>
        public void ToggleBold()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            // Bold is chosen only when the current weight equals Normal; any other weight, bold
            // included, becomes Normal.
            bool commandValue = this.Document.GetCurrentSpanStyle().FontWeight == WinControls.RichTextEditor.UI.FontWeights.Normal;
            WinControls.RichTextEditor.UI.FontWeight value = commandValue ? WinControls.RichTextEditor.UI.FontWeights.Bold : WinControls.RichTextEditor.UI.FontWeights.Normal;
            this.ChangeFontWeight(value);
        }

        public void ToggleItalic()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            // Italic is chosen only when the current style equals Normal; any other style becomes
            // Normal.
            bool commandValue = this.Document.GetCurrentSpanStyle().FontStyle == WinControls.RichTextEditor.UI.FontStyles.Normal;
            WinControls.RichTextEditor.UI.FontStyle value = commandValue ? WinControls.RichTextEditor.UI.FontStyles.Italic : WinControls.RichTextEditor.UI.FontStyles.Normal;
            this.ChangeFontStyle(value);
        }

        public void ToggleStrikethrough()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            // Strikethrough is set to the inverse of the current span style's flag.
            this.ChangeStrikethrough(!this.Document.GetCurrentSpanStyle().Strikethrough);
        }

        /// <summary>
        /// Applies a baseline alignment to the selected spans through the span baseline command.
        /// </summary>
        public void ChangeBaselineAlignment(BaselineAlignment baselineAlignment)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_BaselineAlignmentCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<BaselineAlignment> context = new ChangeSpanStylePropertyCommandContext<BaselineAlignment>(this.Document, baselineAlignment);
                DocumentCommands.ChangeSpanBaselineAlignment.Execute(context);
            }
        }

        /// <summary>
        /// Sets the font family of the selected spans.
        /// </summary>
        public void ChangeFontFamily(WinControls.RichTextEditor.UI.FontFamily fontFamily)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_FontFamilyCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.FontFamily> context = new ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.FontFamily>(this.Document, fontFamily);
                DocumentCommands.ChangeSpanFontFamily.Execute(context);
            }
        }

        /// <summary>
        /// Sets an absolute font size on the selected spans. No range check happens here; the value
        /// goes to the command as given.
        /// </summary>
        public void ChangeFontSize(double fontSize)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_FontSizeCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<double> context = new ChangeSpanStylePropertyCommandContext<double>(this.Document, fontSize);
                DocumentCommands.ChangeSpanFontSize.Execute(context);
            }
        }

        /// <summary>
        /// Passes false in the context to the incremental font-size command; IncrementFontSize
        /// passes true to the same command.
        /// </summary>
        public void DecrementFontSize()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DecrementFontSizeCommand_Name")))
            {
                IncrementalChangeSpanFontSizeCommandContext context = new IncrementalChangeSpanFontSizeCommandContext(this.Document, false);
                DocumentCommands.IncrementalChangeSpanFontSize.Execute(context);
            }
        }

        public void IncrementFontSize()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_IncrementFontSizeCommand_Name")))
            {
                IncrementalChangeSpanFontSizeCommandContext context = new IncrementalChangeSpanFontSizeCommandContext(this.Document, true);
                DocumentCommands.IncrementalChangeSpanFontSize.Execute(context);
            }
        }

        /// <summary>
        /// Applies the given StyleDefinition object to the selected spans through ApplySpanStyle.
        /// Unlike ChangeStyleName, it does not look up a name and does not clear span formatting
        /// first.
        /// </summary>
        public void ChangeSpanStyle(StyleDefinition styleInfo)
        {
            if (!permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeSpanStyleCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<StyleDefinition> context = new ChangeSpanStylePropertyCommandContext<StyleDefinition>(this.Document, styleInfo);
                DocumentCommands.ApplySpanStyle.Execute(context);
            }
        }

        /// <summary>
        /// Sets the text foreground color of the selected spans.
        /// </summary>
        public void ChangeForeColor(WinControls.RichTextEditor.UI.Color color)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TextForeColorCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.Color> context = new ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.Color>(this.Document, color);
                DocumentCommands.ChangeSpanForeColor.Execute(context);
            }
        }

        /// <summary>
        /// Sets the highlight color of the selected spans, under the undo label of the text back
        /// color command.
        /// </summary>
        public void ChangeHighlightColor(WinControls.RichTextEditor.UI.Color color)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_TextBackColorCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.Color> context = new ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.Color>(this.Document, color);
                DocumentCommands.ChangeSpanHighlightColor.Execute(context);
            }
        }

        /// <summary>
        /// Sets the underline color only; the underline style itself is set by
        /// ChangeUnderlineDecoration.
        /// </summary>
        public void ChangeUnderlineColor(WinControls.RichTextEditor.UI.Color color)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_UnderlineColorCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.Color> context = new ChangeSpanStylePropertyCommandContext<WinControls.RichTextEditor.UI.Color>(this.Document, color);
                DocumentCommands.ChangeSpanUnderlineColor.Execute(context);
            }
        }

        /// <summary>
        /// Sets the underline decoration provider of the selected spans; the provider object is
        /// passed to the command as given.
        /// </summary>
        public void ChangeUnderlineDecoration(Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders.IUnderlineUIDecorationProvider value)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_UnderlineCommand_Name")))
            {
                ChangeSpanStylePropertyCommandContext<Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders.IUnderlineUIDecorationProvider> context = new ChangeSpanStylePropertyCommandContext<Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders.IUnderlineUIDecorationProvider>(this.Document, value);
                DocumentCommands.ChangeSpanUnderlineDecoration.Execute(context);
            }
        }

        /// <summary>
        /// Resets character styling of the selection in two steps within one undo group. It first
        /// clears span formatting, then sets the span style name to null, and that second step
        /// clears span formatting once more. Paragraph formatting and paragraph styles are left as
        /// they are.
        /// </summary>
        public void ClearFormatting()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ClearFormattingCommand_Name")))
            {
                ChangeSpanStyleCommandBaseContext clearSpanFormattingContext = new ChangeSpanStyleCommandBaseContext(this.Document);
                DocumentCommands.ClearSpanFormatting.Execute(clearSpanFormattingContext);
                this.ExecuteChangeStyleNameCommand(StyleType.Character, null);
            }
        }

        /// <summary>
        /// Resizes the given image rather than the selection. The permission check is made for that
        /// image instead of the general editing check.
        /// </summary>
        public void ChangeImageSize(ImageInline image, WinControls.RichTextEditor.UI.Size size)
        {
            if (!permissionChecker.HasEditingPermissionsForImage(image, false))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ImageResizeCommand_Name")))
            {
                Telerik.WinForms.Documents.Commands.Styles.ChangeImagePropertyCommandContext<WinControls.RichTextEditor.UI.Size> context = new Telerik.WinForms.Documents.Commands.Styles.ChangeImagePropertyCommandContext<WinControls.RichTextEditor.UI.Size>(this.Document, image, size);
                DocumentCommands.ChangeImageSize.Execute(context);
            }
        }

        /// <summary>
        /// Sets the rotation angle of the given image, checking permissions for that image. The
        /// angle goes to the command unchanged.
        /// </summary>
        public void ChangeImageRotateAngle(ImageInline image, double angle)
        {
            if (!permissionChecker.HasEditingPermissionsForImage(image, false))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ImageRotateCommand_Name")))
            {
                Telerik.WinForms.Documents.Commands.Styles.ChangeImagePropertyCommandContext<double> context = new Telerik.WinForms.Documents.Commands.Styles.ChangeImagePropertyCommandContext<double>(this.Document, image, angle);
                DocumentCommands.ChangeImageRotateAngle.Execute(context);
            }
        }
    }
}
