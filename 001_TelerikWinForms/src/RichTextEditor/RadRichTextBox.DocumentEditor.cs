/*
 * Forwards the control's editing API to the internal document editor: bookmarks, permission,
 * annotation and read-only ranges, fields, mail merge, captions, cross-references, headers and
 * footers, and character, paragraph, list, tab stop and section formatting. Character formatting
 * methods also write the new value into the current span style, so the control's record of caret
 * formatting matches what was just applied. Toggle methods first refresh that span style for the
 * property concerned, then choose the opposite value from it. Explicit IDocumentEditor members
 * route through the public methods so both paths share the same side effects. Export, read-only
 * deletion, field display mode and list numbering add guards, flag restoration or follow-up
 * notifications around the forwarded call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.RichTextEditor
{
    public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, Telerik.WinControls.UI.IPrintable
    {
        /// <summary>
        /// Inserts a bookmark with its name specified by <paramref name="bookmarkName"/> in the current position if no content is selected or surrounds with a new bookmark the selected content.
        /// </summary>
        /// <param name="bookmarkName">The name of the new bookmark.</param>
        public void InsertBookmark(String bookmarkName)
        {
            this.documentEditor.InsertBookmark(bookmarkName);
        }

        /// <summary>
        /// Inserts or surroinds a permission range with a series of <see cref="PermissionRangeInfo"/>. Each specified permission creates both <see cref="PermissionRangeStart"/> and
        /// a <see cref="PermissionRangeEnd"/> inside the document model.
        /// </summary>
        /// <param name="permissionInfos">The permission information.</param>
        public void InsertPermissionRange(IEnumerable<PermissionRangeInfo> permissionInfos)
        {
            this.documentEditor.InsertPermissionRange(permissionInfos);
        }

        /// <summary>
        /// Deletes a permission range that starts with the <see cref="PermissionRangeStart"/> element. This operation removes the corresponding <see cref="PermissionRangeEnd"/>
        /// element from the document as well.
        /// </summary>
        /// <param name="permissionRangeStart">The start element of the range.</param>
        public void DeletePermissionRange(PermissionRangeStart permissionRangeStart)
        {
            this.documentEditor.DeletePermissionRange(permissionRangeStart);
        }

        /// <summary>
        /// Explicit interface member, reachable only through an IDocumentEditor reference; the sets
        /// of permissions to add and to remove are handed to the editor together in a single call.
        /// </summary>
        void IDocumentEditor.UpdatePermissionRanges(IEnumerable<PermissionRangeInfo> permissionsToAdd, IEnumerable<PermissionRangeInfo> permissionsToRemove)
        {
            this.documentEditor.UpdatePermissionRanges(permissionsToAdd, permissionsToRemove);
        }

        /// <summary>
        /// Inserts or surrounds an annotation range denoted by the specified <see cref="AnnotationRangeStart"/> and
        /// <see cref="AnnotationRangeEnd"/>.
        /// </summary>
        /// <param name="rangeStart">The start element of the new range.</param>
        /// <param name="rangeEnd">The end element of the new range.</param>
        public void InsertAnnotationRange(AnnotationRangeStart rangeStart, AnnotationRangeEnd rangeEnd)
        {
            this.documentEditor.InsertAnnotationRange(rangeStart, rangeEnd);
        }

        /// <summary>
        /// Deletes an annotation range that starts with the <see cref="AnnotationRangeStart"/> element. This operation
        /// removes the corresponding <see cref="AnnotationRangeEnd"/> element from the document as well.
        /// </summary>
        /// <param name="rangeStart">The start element of the range.</param>
        public void DeleteAnnotationRange(AnnotationRangeStart rangeStart)
        {
            this.documentEditor.DeleteAnnotationRange(rangeStart);
        }

        /// <summary>
        /// Splits an existing annotation range that starts with <see cref="AnnotationRangeStart"/> in two at the
        /// specified position. The result consists of two consecutive ranges with start elements: the original
        /// <paramref name="rangeStart"/> and a new start element created internally at the specified
        /// <paramref name="position"/>.
        /// </summary>
        /// <param name="rangeStart">The start element of the range.</param>
        /// <param name="position">The position in the document to split the range at.</param>
        public void SplitAnnotationRange(AnnotationRangeStart rangeStart, DocumentPosition position)
        {
            this.documentEditor.SplitAnnotationRange(rangeStart, position);
        }

        /// <summary>
        /// Splits an existing annotation range that starts with <see cref="AnnotationRangeStart"/> in two at the
        /// current position. The result are two consecutive ranges with start elements: the original
        /// <paramref name="rangeStart"/> and a new start element created internally at the current position.
        /// </summary>
        /// <param name="rangeStart">The start element of the range.</param>
        public void SplitAnnotationRange(AnnotationRangeStart rangeStart)
        {
            this.documentEditor.SplitAnnotationRange(rangeStart);
        }

        /// <summary>
        /// Changes the layout mode for the current editor
        /// </summary>
        /// <param name="layoutMode">The new layout mode <see cref="DocumentLayoutMode"/></param>
        public void ChangeLayoutMode(DocumentLayoutMode layoutMode)
        {
            // Sets the LayoutMode property of the control instead of calling the document editor,
            // so the layout mode is a setting of the control rather than an edit to the document.
            this.LayoutMode = layoutMode;
        }

        public void ChangeDocumentElementTag(DocumentElement element, string tag)
        {
            this.documentEditor.ChangeDocumentElementTag(element, tag);
        }

        /// <summary>
        /// Uses the throwing variant of the helper, so an unknown or non-text format surfaces as an
        /// exception; when the helper returns normally, content has been set by the export.
        /// </summary>
        public string GetContent(string format)
        {
            string content;
            GetContent(format, true, out content);
            return content;
        }

        /// <summary>
        /// Resolves a provider from the format string, then requires it to be text based; each
        /// failure either throws or returns false, depending on throwException, and content stays
        /// null in both failure cases.
        /// </summary>
        private bool GetContent(string format, bool throwException, out string content)
        {
            // An out parameter must be assigned before any return, and null is the value callers
            // see whenever no export took place.
            content = null;

            string errorMessage;
            // The format string is treated as a file extension for the lookup; when no provider
            // matches, errorMessage carries the exporter's explanation and becomes the
            // InvalidOperationException message.
            IDocumentFormatProvider formatProvider = DocumentExporter.GetFormatProviderByExtension(format, out errorMessage);
            if (formatProvider == null)
            {
                if (throwException)
                {
                    throw new InvalidOperationException(errorMessage);
                }
                return false;
            }

            // The as cast yields null instead of throwing when the provider exists but does not
            // implement ITextBasedDocumentFormatProvider, so a registered non-text format falls
            // into the NotSupportedException branch.
            ITextBasedDocumentFormatProvider textBasedProvider = formatProvider as ITextBasedDocumentFormatProvider;
            if (textBasedProvider == null)
            {
                if (throwException)
                {
                    throw new NotSupportedException("The format is not supported.");
                }
                return false;
            }

            // The export always covers the whole Document, not only the current selection.
            content = textBasedProvider.Export(this.Document);
            return true;
        }

        public void InsertReadOnlyRange()
        {
            this.documentEditor.InsertReadOnlyRange();
        }

        /// <summary>
        /// Deleting a read-only range requires the editor to stop respecting read-only ranges for
        /// the duration of the call.
        /// </summary>
        public void DeleteReadOnlyRange()
        {
            // The previous setting is saved rather than assuming it was true, so a caller who had
            // already switched it off keeps it off afterwards.
            bool oldRespectReadOnlyRanges = this.documentEditor.RespectReadOnlyRanges;
            try
            {
                this.documentEditor.RespectReadOnlyRanges = false;
                this.documentEditor.DeleteReadOnlyRange();
            }
            finally
            {
                // Restored in finally, so an exception thrown during deletion cannot leave the
                // editor with read-only ranges permanently ignored.
                this.documentEditor.RespectReadOnlyRanges = oldRespectReadOnlyRanges;
            }
        }

        /// <summary>
        /// Same save, disable and restore sequence as the parameterless overload, but aimed at the
        /// range that begins at the given start element.
        /// </summary>
        public void DeleteReadOnlyRange(ReadOnlyRangeStart readOnlyRangeStart)
        {
            bool oldRespectReadOnlyRanges = this.documentEditor.RespectReadOnlyRanges;
            try
            {
                this.documentEditor.RespectReadOnlyRanges = false;
                this.documentEditor.DeleteReadOnlyRange(readOnlyRangeStart);
            }
            finally
            {
                this.documentEditor.RespectReadOnlyRanges = oldRespectReadOnlyRanges;
            }
        }
        
        public bool InsertField(Field field)
        {
            // Passes the current span style so the inserted field takes the caret's character
            // formatting; the bool result comes straight from the editor.
            return this.documentEditor.InsertFieldInternal(field, this.CurrentSpanStyle);
        }

        public bool InsertField(Field field, FieldDisplayMode displayMode)
        {
            // Mutates the caller's field object before insertion, so its DisplayMode stays changed
            // even when the insertion returns false.
            field.DisplayMode = displayMode;
            return this.documentEditor.InsertFieldInternal(field, this.CurrentSpanStyle);
        }

        public void UpdateField(FieldRangeStart fieldStart)
        {
            this.documentEditor.UpdateField(fieldStart);
        }

        public void UpdateAllFields()
        {
            this.documentEditor.UpdateAllFields();
        }

        /// <summary>
        /// Order matters: the control's stored display mode is set first, then the editor updates
        /// every field in that mode, and the header and footer editors are synchronized last so
        /// they pick up the finished result.
        /// </summary>
        public void UpdateAllFields(FieldDisplayMode displayMode)
        {
            this.SetFieldsDisplayModeSilently(displayMode);
            this.documentEditor.UpdateAllFields(displayMode);
            this.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        public void ChangeBibliographicStyle(BibliographicReferenceStyleBase newBibliographicStyle)
        {
            this.documentEditor.ChangeBibliographicStyle(newBibliographicStyle);
        }

        public void ToggleFieldCodes(FieldRangeStart fieldStart)
        {
            this.documentEditor.ToggleFieldCodes(fieldStart);
        }

        public void ChangeFieldDisplayMode(FieldRangeStart fieldStart, FieldDisplayMode displayMode)
        {
            this.documentEditor.ChangeFieldDisplayMode(fieldStart, displayMode);
        }

        /// <summary>
        /// Same three-step order as UpdateAllFields with a display mode: store the mode, change
        /// every field through the editor, then synchronize header and footer editors.
        /// </summary>
        public void ChangeAllFieldsDisplayMode(FieldDisplayMode displayMode)
        {
            this.SetFieldsDisplayModeSilently(displayMode);
            this.documentEditor.ChangeAllFieldsDisplayMode(displayMode);
            this.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        public bool PreviewFirstMailMergeDataRecord()
        {
            // The preview methods return the editor's bool result unchanged.
            return this.documentEditor.PreviewFirstMailMergeDataRecord();
        }

        public bool PreviewLastMailMergeDataRecord()
        {
            return this.documentEditor.PreviewLastMailMergeDataRecord();
        }

        public bool PreviewPreviousMailMergeDataRecord()
        {
            return this.documentEditor.PreviewPreviousMailMergeDataRecord();
        }

        public bool PreviewNextMailMergeDataRecord()
        {
            return this.documentEditor.PreviewNextMailMergeDataRecord();
        }

        public bool PreviewMailMergeDataRecordAtIndex(int index)
        {
            return this.documentEditor.PreviewMailMergeDataRecordAtIndex(index);
        }

        public RadDocument MailMergeCurrentRecord()
        {
            // Works on the Document directly instead of the document editor and returns the
            // document the model produces for the current record.
            return this.Document.MailMergeCurrentRecord();
        }

        /// <summary>
        /// Builds a merged RadDocument from the template; by default each record begins on a new
        /// page.
        /// </summary>
        public RadDocument MailMerge(bool startEachRecordOnNewPage = true)
        {
            RadDocument mergedTemplates = this.Document.MailMerge(startEachRecordOnNewPage);
            // Traced only after the merge returns, so a merge that throws is never recorded by the
            // analytics helper.
            RichTextBoxAnalyticsHelper.TraceMailMerge(this);
            return mergedTemplates;
        }

        public void ToggleMergeFieldsHighlight()
        {
            // Flips the property, so two calls in a row leave highlighting as it was.
            this.ShowMergeFieldsHighlight = !this.ShowMergeFieldsHighlight;
        }

        /// <summary>
        /// Writes the backing field directly instead of going through a property, so the mode is
        /// stored without passing through a property setter.
        /// </summary>
        private void SetFieldsDisplayModeSilently(FieldDisplayMode displayMode)
        {
            this.fieldsDisplayMode = displayMode;
        }

        public void InsertCaption(CaptionDefinition definition, string caption, bool includeLabel, bool insertBelow)
        {
            this.documentEditor.InsertCaption(definition, caption, includeLabel, insertBelow);
        }

        public void UpdateAllCaptions(CaptionDefinition captionDefinition)
        {
            this.documentEditor.UpdateAllCaptions(captionDefinition);
        }

        public void InsertCrossReferenceToBookmark(string bookmarkName, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            this.documentEditor.InsertCrossReferenceToBookmark(bookmarkName, contentType, insertAsHyperlink);
        }

        public void InsertCrossReferenceToHeading(Paragraph headingParagraph, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            this.documentEditor.InsertCrossReferenceToHeading(headingParagraph, contentType, insertAsHyperlink);
        }

        public void InsertCrossReferenceToCaption(Paragraph captionParagraph, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            this.documentEditor.InsertCrossReferenceToCaption(captionParagraph, contentType, insertAsHyperlink);
        }

        /// <summary>
        /// The force flag on the header/footer UI context is set before IsInHeaderFooterEditMode is
        /// switched on, so it is already in place when the mode changes.
        /// </summary>
        public void FocusHeader()
        {
            ((IDocumentEditorPresenterContainer)this).HeaderFooterUIContext.ForceHeaderFocus = true;
            this.IsInHeaderFooterEditMode = true;
        }

        /// <summary>
        /// Mirrors FocusHeader, with the footer flag set before edit mode is entered.
        /// </summary>
        public void FocusFooter()
        {
            ((IDocumentEditorPresenterContainer)this).HeaderFooterUIContext.ForceFooterFocus = true;
            this.IsInHeaderFooterEditMode = true;
        }

        public void UpdateHeader(Section section, HeaderFooterType headerType, Header header)
        {
            this.documentEditor.ChangeSectionHeader(section, headerType, header);
        }

        public void UpdateFooter(Section section, HeaderFooterType footerType, Footer footer)
        {
            this.documentEditor.ChangeSectionFooter(section, footerType, footer);
        }

        public void ChangeSectionHeaderLinkToPrevious(Section section, HeaderFooterType headerType, bool value)
        {
            // Clears the UI context's last change source before the link change, so the change
            // that follows is not attributed to a previous source.
            this.headerFooterUIContext.LastChangeSource = null;
            this.documentEditor.ChangeSectionHeaderLinkToPrevious(section, headerType, value);
        }

        public void ChangeSectionFooterLinkToPrevious(Section section, HeaderFooterType footerType, bool value)
        {
            this.headerFooterUIContext.LastChangeSource = null;
            this.documentEditor.ChangeSectionFooterLinkToPrevious(section, footerType, value);
        }

        /// <summary>
        /// Explicit interface member routed through UpdateHeader, so interface callers and public
        /// callers reach the same editor method.
        /// </summary>
        void IDocumentEditor.ChangeSectionHeader(Section section, HeaderFooterType headerType, Header header)
        {
            this.UpdateHeader(section, headerType, header);
        }

        void IDocumentEditor.ChangeSectionFooter(Section section, HeaderFooterType footerType, Footer footer)
        {
            this.UpdateFooter(section, footerType, footer);
        }

        public void ClearFormatting()
        {
            this.documentEditor.ClearFormatting();
        }

        /// <summary>
        /// Before choosing the new weight, the current span style is refreshed for
        /// FontWeightProperty, so the decision uses up-to-date formatting.
        /// </summary>
        public void ToggleBold()
        {
            this.UpdateCurrentSpanStyleBeforeToggleCommand(Span.FontWeightProperty);
            // Only Normal switches to Bold; any other weight switches to Normal, so a span that is
            // not Normal is un-bolded instead of being made bolder.
            FontWeight fontWeight = this.CurrentSpanStyle.FontWeight == FontWeights.Normal ? FontWeights.Bold : FontWeights.Normal;
            this.documentEditor.ChangeFontWeight(fontWeight);
            // Recording the weight in the span style makes text typed at the caret use it, even
            // when nothing is selected.
            this.CurrentSpanStyle.FontWeight = fontWeight;
        }

        /// <summary>
        /// Unlike ToggleBold, no refresh happens first; the weight is applied and stored in the
        /// currentSpanStyle field as given.
        /// </summary>
        public void ChangeFontWeight(Telerik.WinControls.RichTextEditor.UI.FontWeight fontWeight)
        {
            this.documentEditor.ChangeFontWeight(fontWeight);
            this.currentSpanStyle.FontWeight = fontWeight;
        }

        public void ToggleItalic()
        {
            this.UpdateCurrentSpanStyleBeforeToggleCommand(Span.FontStyleProperty);
            // Normal becomes Italic; any other style becomes Normal.
            FontStyle fontStyle = this.CurrentSpanStyle.FontStyle == FontStyles.Normal ? FontStyles.Italic : FontStyles.Normal;
            this.documentEditor.ChangeFontStyle(fontStyle);
            this.CurrentSpanStyle.FontStyle = fontStyle;
        }

        public void ChangeFontStyle(Telerik.WinControls.RichTextEditor.UI.FontStyle fontStyle)
        {
            this.documentEditor.ChangeFontStyle(fontStyle);
            this.currentSpanStyle.FontStyle = fontStyle;
        }

        public void ChangeFontFamily(FontFamily fontFamily)
        {
            this.documentEditor.ChangeFontFamily(fontFamily);
            this.currentSpanStyle.FontFamily = fontFamily;
        }

        /// <summary>
        /// Goes through the command so its CanExecute check gates the change; when the command
        /// cannot execute, nothing happens and no error is raised.
        /// </summary>
        public void ChangeStyleNameToActiveEditor(string newStyleName)
        {
            if (this.Commands.ChangeStyleNameCommand.CanExecute(newStyleName))
            {
                this.Commands.ChangeStyleNameCommand.Execute(newStyleName);
            }
        }

        public void ChangeStyleName(string styleName)
        {
            this.ChangeStyleName(styleName, true);
        }

        /// <summary>
        /// The editor applies the style in all cases, but the span style records the name only for
        /// styles of type Character, so paragraph styles never end up as the caret's character
        /// style.
        /// </summary>
        public void ChangeStyleName(string styleName, bool useLinkedStyle)
        {
            this.documentEditor.ChangeStyleName(styleName, useLinkedStyle);

            // A null or empty name skips the repository lookup and leaves the span style's
            // StyleName unchanged.
            if (!string.IsNullOrEmpty(styleName))
            {
                // GetValueOrNull returns null for a name missing from the repository, and the
                // check that follows turns that into no span style update.
                StyleDefinition style = this.documentEditor.Document.StyleRepository.GetValueOrNull(styleName, true);
                if (style != null && style.Type == StyleType.Character)
                {
                    this.currentSpanStyle.StyleName = styleName;
                }
            }
        }

        public void ChangeFontSize(double newFontSize)
        {
            this.documentEditor.ChangeFontSize(newFontSize);
            this.currentSpanStyle.FontSize = newFontSize;
        }

        public void IncrementFontSize()
        {
            // The new size is computed from the span style before the editor runs, for example a
            // span style size s becomes s plus INCREMENT_FONT_SIZE_STEP; the result is computed
            // here rather than read back from the editor.
            double newFontSize = this.CurrentSpanStyle.FontSize + DocumentDefaultSettings.INCREMENT_FONT_SIZE_STEP;
            this.documentEditor.IncrementFontSize();
            this.CurrentSpanStyle.FontSize = newFontSize;
        }

        public void DecrementFontSize()
        {
            // Symmetric to IncrementFontSize: the span style size becomes its current value minus
            // INCREMENT_FONT_SIZE_STEP, computed before the editor call.
            double newFontSize = this.CurrentSpanStyle.FontSize - DocumentDefaultSettings.INCREMENT_FONT_SIZE_STEP;
            this.documentEditor.DecrementFontSize();
            this.CurrentSpanStyle.FontSize = newFontSize;
        }

        public void ChangeTextForeColor(Color newColor)
        {
            this.documentEditor.ChangeForeColor(newColor);
            this.currentSpanStyle.ForeColor = newColor;
        }

        public void ChangeUnderlineColor(Color newColor)
        {
            this.documentEditor.ChangeUnderlineColor(newColor);
            this.currentSpanStyle.UnderlineColor = newColor;
        }

        public void ChangeTextHighlightColor(Color newColor)
        {
            this.documentEditor.ChangeHighlightColor(newColor);
            this.currentSpanStyle.HighlightColor = newColor;
        }

        public void ChangeBaselineAlignment(BaselineAlignment newBaselineAlignment)
        {
            this.documentEditor.ChangeBaselineAlignment(newBaselineAlignment);
            this.currentSpanStyle.BaselineAlignment = newBaselineAlignment;
        }

        public void ToggleSubscript()
        {
            // Refreshing BaselineAlignmentProperty first means the toggle reads the alignment
            // actually in effect at the caret.
            this.UpdateCurrentSpanStyleBeforeToggleCommand(Span.BaselineAlignmentProperty);

            // Subscript turns back to Baseline; any other alignment, including Superscript,
            // becomes Subscript, so toggling from superscript switches directly to subscript.
            BaselineAlignment newAlignment = BaselineAlignment.Subscript;
            if (CurrentSpanStyle.BaselineAlignment == BaselineAlignment.Subscript)
                newAlignment = BaselineAlignment.Baseline;

            // Routed through ChangeBaselineAlignment so the editor change and the span style
            // update stay together.
            this.ChangeBaselineAlignment(newAlignment);
        }

        public void ToggleSuperscript()
        {
            this.UpdateCurrentSpanStyleBeforeToggleCommand(Span.BaselineAlignmentProperty);

            // Superscript turns back to Baseline; any other alignment, including Subscript,
            // becomes Superscript.
            BaselineAlignment newAlignment = BaselineAlignment.Superscript;
            if (CurrentSpanStyle.BaselineAlignment == BaselineAlignment.Superscript)
                newAlignment = BaselineAlignment.Baseline;

            this.ChangeBaselineAlignment(newAlignment);
        }

        public void ToggleUnderline()
        {
            this.UpdateCurrentSpanStyleBeforeToggleCommand(Span.UnderlineDecorationProperty);

            IUnderlineUIDecorationProvider newDecoration;

            // None becomes a plain Line; any other decoration, whatever its kind, is removed by
            // switching to None.
            if (this.CurrentSpanStyle.UnderlineDecoration == UnderlineTypes.None)
                newDecoration = UnderlineTypes.Line;
            else
                newDecoration = UnderlineTypes.None;

            this.ChangeUnderlineDecoration(newDecoration);
        }

        public void ChangeUnderlineDecoration(IUnderlineUIDecorationProvider decoration)
        {
            this.documentEditor.ChangeUnderlineDecoration(decoration);
            this.CurrentSpanStyle.UnderlineDecoration = decoration;
        }

        public void ToggleStrikethrough()
        {
            this.UpdateCurrentSpanStyleBeforeToggleCommand(Span.StrikethroughProperty);

            // The flag is inverted from the refreshed span style, then applied to the editor and
            // stored back.
            Boolean newStrikethrough = !this.CurrentSpanStyle.Strikethrough;
            this.documentEditor.ChangeStrikethrough(newStrikethrough);
            this.CurrentSpanStyle.Strikethrough = newStrikethrough;
        }

        public void ChangeStrikethrough(Boolean isStrikethrough)
        {
            this.documentEditor.ChangeStrikethrough(isStrikethrough);
            this.currentSpanStyle.Strikethrough = isStrikethrough;
        }

        /// <summary>
        /// Only the editor is updated here; the current span style is left as it is.
        /// </summary>
        public void ChangeSpanStyle(StyleDefinition styleInfo)
        {
            this.documentEditor.ChangeSpanStyle(styleInfo);
        }

        /// <summary>
        /// Explicit interface members map the editor's color names onto the control's public
        /// methods, so the span style is updated on this path as well.
        /// </summary>
        void IDocumentEditor.ChangeForeColor(Color newColor)
        {
            this.ChangeTextForeColor(newColor);
        }

        void IDocumentEditor.ChangeHighlightColor(Color newColor)
        {
            this.ChangeTextHighlightColor(newColor);
        }

        /// <summary>
        /// Sets the size of an image
        /// </summary>
        /// <param name="image">The image to size - <see cref="ImageInline"/></param>
        /// <param name="size">The new size of the image: <see cref="Size"/></param>
        public void ChangeImageSize(ImageInline image, Size size)
        {
            // Size and rotation changes act on the given image element instead of the selection.
            this.documentEditor.ChangeImageSize(image, size);
        }
        public void ChangeImageRotateAngle(ImageInline image, double angle)
        {
            this.documentEditor.ChangeImageRotateAngle(image, angle);
        }

        public void ClearAllFormatting()
        {
            this.documentEditor.ClearAllFormatting();
        }

        /// <summary>
        /// Applying the alignment a paragraph already has toggles it instead: an already Left
        /// paragraph given Left becomes Justify, and a Center paragraph given Center becomes Left.
        /// </summary>
        public void ChangeTextAlignment(RadTextAlignment alignment)
        {
            DocumentPosition position = new DocumentPosition(this.Document.CaretPosition);
            position.MoveToPrevious();
            // Only the paragraph holding the caret is checked, and the cast throws
            // InvalidCastException if the caret's paragraph box is associated with anything other
            // than a Paragraph.
            Paragraph currentParagraph = (Paragraph)this.Document.CaretPosition.GetCurrentParagraphBox().AssociatedDocumentElement;
            if (currentParagraph.TextAlignment == alignment)
            {
                if (alignment == RadTextAlignment.Left)
                {
                    alignment = RadTextAlignment.Justify;
                }
                else
                {
                    alignment = RadTextAlignment.Left;
                }
            }
            this.documentEditor.ChangeParagraphTextAlignment(alignment);
            // Raised after the editor change so listeners see the new paragraph alignment.
            this.OnCurrentParagraphStyleChanged();
        }

        public void ChangeParagraphFlowDirection(FlowDirection flowDirection)
        {
            this.documentEditor.ChangeParagraphFlowDirection(flowDirection);
            // The paragraph style change notification follows the flow direction change, as it
            // does for text alignment.
            this.OnCurrentParagraphStyleChanged();
        }

        public void ChangeParagraphBackground(Color color)
        {
            this.documentEditor.ChangeParagraphBackground(color);
        }

        public void ChangeParagraphListLevel(int listLevel)
        {
            this.documentEditor.ChangeParagraphListLevel(listLevel);
        }

        public void IncrementParagraphListLevel()
        {
            // Both increment and decrement use the same editor method with a step of +1 or -1.
            this.documentEditor.IncrementParagraphListLevel(1);
        }

        public void DecrementParagraphListLevel()
        {
            this.documentEditor.IncrementParagraphListLevel(-1);
        }

        public void IncrementParagraphLeftIndent()
        {
            this.documentEditor.IncreaseLeftIndent();
        }

        public void DecrementParagraphLeftIndent()
        {
            this.documentEditor.DecreaseLeftIndent();
        }

        public void ChangeParagraphLeftIndent(double leftIndent)
        {
            this.documentEditor.ChangeParagraphLeftIndent(leftIndent);
        }

        public void ChangeParagraphRightIndent(double rightIndent)
        {
            this.documentEditor.ChangeParagraphRightIndent(rightIndent);
        }

        public void ChangeParagraphFirstLineIndent(double firstLineIndent)
        {
            this.documentEditor.ChangeParagraphFirstLineIndent(firstLineIndent);
        }

        public void ChangeParagraphSpacingBefore(double spacingBefore)
        {
            this.documentEditor.ChangeParagraphSpacingBefore(spacingBefore);
        }

        public void ChangeParagraphAutomaticSpacingBefore(bool value)
        {
            this.documentEditor.ChangeParagraphAutomaticSpacingBefore(value);
        }

        public void ChangeParagraphSpacingAfter(double spacingAfter)
        {
            this.documentEditor.ChangeParagraphSpacingAfter(spacingAfter);
        }
        
        public void ChangeParagraphAutomaticSpacingAfter(bool value)
        {
            this.documentEditor.ChangeParagraphAutomaticSpacingAfter(value);
        }

        /// <summary>
        /// Changes the line spacing of the selected paragraph range.
        /// </summary>
        /// <param name="lineSpacing">The new paragraph line spacing.</param>
        /// <param name="lineSpacingType">The new paragraph <see cref="LineSpacingType"/> to use</param>
        public void ChangeParagraphLineSpacing(double lineSpacing, LineSpacingType lineSpacingType)
        {
            this.documentEditor.ChangeParagraphLineSpacing(lineSpacing, lineSpacingType);
        }

        public void ChangeParagraphLineSpacing(double lineSpacing)
        {
            this.documentEditor.ChangeParagraphLineSpacing(lineSpacing);
        }

        /// <summary>
        /// Changes the spacing type of the selected paragraph range
        /// </summary>
        /// <param name="lineSpacingType">The new paragraph <see cref="LineSpacingType"/> to use</param>
        public void ChangeParagraphLineSpacingType(LineSpacingType lineSpacingType) 
        { 
            this.documentEditor.ChangeParagraphLineSpacingType(lineSpacingType); 
        }

        public void ChangeParagraphStyle(StyleDefinition styleInfo)
        {
            this.documentEditor.ChangeParagraphStyle(styleInfo);
        }

        public void ChangeListStyle(ListStyle style)
        {
            // Starts from every paragraph the selection touches, or the caret's paragraph when
            // nothing is selected.
            IEnumerable<Paragraph> selectedParagraphs = CommandHelper.GetSelectedParagraphs(this.Document);
            // With a real selection, paragraphs inside tables are excluded, so a list style
            // applied across a table leaves its cells alone; with only a caret, a paragraph inside
            // a table is still included.
            if (!this.Document.Selection.IsEmpty)
            {
                // Where is lazy, so the filter runs when the editor enumerates the paragraphs, not
                // at this point.
                selectedParagraphs = selectedParagraphs.Where(p => !p.IsInTable);
            }

            this.documentEditor.ChangeParagraphListStyle(style, selectedParagraphs);
        }

        public bool RestartListNumbering()
        {
            // Restarting numbering is gated by ShouldExecuteUntrackableCommand with the localized
            // command name; if that check fails, false is returned and the editor is never called.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_RestartNumberingCommand_Name")))
            {
                return false;
            }

            return this.documentEditor.RestartListNumbering();
        }

        public bool ContinueListNumbering()
        {
            // Same gate as RestartListNumbering, using the continue numbering command name.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_ContinueNumberingCommand_Name")))
            {
                return false;
            }

            return this.documentEditor.ContinueListNumbering();
        }

        public void ChangeParagraphIsLineBreakingRuleEnabled(bool value)
        {
            this.documentEditor.ChangeParagraphIsLineBreakingRuleEnabled(value);
        }

        void IDocumentEditor.ChangeParagraphTextAlignment(RadTextAlignment alignment)
        {
            this.ChangeTextAlignment(alignment);
        }

        /// <summary>
        /// Explicit interface member guarded like the restart and continue commands, so this path
        /// can also return false without changing numbering.
        /// </summary>
        bool IDocumentEditor.SetListNumbering(int numbersToSkip)
        {
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_SetNumberingValueCommand_Name")))
            {
                return false;
            }

            return this.documentEditor.SetListNumbering(numbersToSkip);
        }

        void IDocumentEditor.ChangeParagraphListStyle(ListStyle style)
        {
            // Routed through ChangeListStyle so interface callers get the same table filtering on
            // selections.
            this.ChangeListStyle(style);
        }

        public void ChangeDocumentDefaultTabWidth(double tabWidth)
        {
            this.documentEditor.ChangeDocumentDefaultTabWidth(tabWidth);
        }

        public void AddTabStop(TabStop tabStop)
        {
            // Null arguments are rejected here, before anything reaches the editor.
            Guard.ThrowExceptionIfNull(tabStop, "tabStop");

            this.documentEditor.AddTabStop(tabStop);
        }

        public void RemoveTabStop(TabStop tabStop)
        {
            Guard.ThrowExceptionIfNull(tabStop, "tabStop");

            this.documentEditor.RemoveTabStop(tabStop);
        }

        public void ReplaceTabStop(TabStop oldTabStop, TabStop newTabStop)
        {
            Guard.ThrowExceptionIfNull(oldTabStop, "oldTabStop");
            Guard.ThrowExceptionIfNull(newTabStop, "newTabStop");

            this.documentEditor.ReplaceTabStop(oldTabStop, newTabStop);
        }

        public void AddTabStopRange(IEnumerable<TabStop> tabStops)
        {
            // Only the collection itself is checked for null; its individual elements are passed
            // on unchecked.
            Guard.ThrowExceptionIfNull(tabStops, "tabStops");

            this.documentEditor.AddTabStopRange(tabStops);
        }

        public void RemoveTabStopRange(IEnumerable<TabStop> tabStops)
        {
            Guard.ThrowExceptionIfNull(tabStops, "tabStops");

            this.documentEditor.RemoveTabStopRange(tabStops);
        }

        public void ClearTabStops()
        {
            this.documentEditor.ClearTabStops();
        }

        /// <summary>
        /// Every step runs inside one UndoGroupScope, so removals, additions and the default width
        /// change are undone together as a single step under the paragraph style command name.
        /// </summary>
        private void ReplaceTabStopsAndDefaultTabWidth(IEnumerable<TabStop> tabStopsToAdd, IEnumerable<TabStop> tabStopsToRemove, bool removeAll, double tabWidth)
        {
            using (UndoGroupScope scope = new UndoGroupScope(this.documentEditor.Document, LocalizationManager.GetString("Documents_Commands_ParagraphChangeStyleCommand_Name")))
            {
                // removeAll takes precedence: when it is true, tabStopsToRemove is ignored and
                // every tab stop is cleared.
                if (removeAll)
                {
                    this.documentEditor.ClearTabStops();
                }
                else if (tabStopsToRemove.Any())
                {
                    this.documentEditor.RemoveTabStopRange(tabStopsToRemove);
                }

                // Additions come after removals, so a stop that appears in both lists is removed
                // first and then added back.
                if (tabStopsToAdd.Any())
                {
                    this.documentEditor.AddTabStopRange(tabStopsToAdd);
                }

                // The default width is changed only when it differs, so an unchanged value adds no
                // default tab width change to the undo group.
                if (this.Document.DefaultTabWidth != tabWidth)
                {
                    this.documentEditor.ChangeDocumentDefaultTabWidth(tabWidth);
                }
            }
        }

        /// <summary>
        /// Returns the tab stops shared by every selected paragraph: if one paragraph has stops at
        /// 1 and 2 and another has stops at 2 and 3, only the stop at 2 remains.
        /// </summary>
        private TabStopCollection GetCommonTabStopsOfSelectedParagraphs()
        {
            IEnumerable<Paragraph> paragraphs = CommandHelper.GetSelectedParagraphs(this.Document);

            // Null marks that no paragraph has been seen yet, so the first paragraph's stops
            // become the starting set instead of being intersected with nothing.
            IEnumerable<TabStop> resultTabStops = null;
            foreach (var paragraph in paragraphs)
            {
                // Intersect compares TabStop values with the default equality comparer and is
                // lazy, so the chained intersections run only when AddRangeCopy enumerates them.
                resultTabStops = resultTabStops != null ? resultTabStops.Intersect(paragraph.GetActualTabStops()) : paragraph.GetActualTabStops();
            }

            var resultTabStopCollection = new TabStopCollection();
            // With no selected paragraphs the result stays null, and an empty collection is
            // returned instead.
            if (resultTabStops != null)
            {
                // The shared stops are added as copies instead of the paragraphs' own TabStop
                // instances.
                resultTabStopCollection.AddRangeCopy(resultTabStops);
            }

            return resultTabStopCollection;
        }

        public void ChangeSectionPageSize(Size size)
        {
            // Section settings are applied to every section returned by GetCurrentSections, not
            // only the section of the caret.
            this.documentEditor.ChangeSectionPageSize(size, this.GetCurrentSections());
        }

        public void ChangeSectionPageMargin(Padding sectionMargin)
        {
            this.documentEditor.ChangeSectionPageMargin(sectionMargin, this.GetCurrentSections());
        }

        public void ChangeSectionActualPageMargin(Padding sectionMargin)
        {
            this.documentEditor.ChangeSectionActualPageMargin(sectionMargin, this.GetCurrentSections());
        }

        public void ChangeSectionPageOrientation(PageOrientation sectionPageOrientation)
        {
            this.documentEditor.ChangeSectionPageOrientation(sectionPageOrientation, this.GetCurrentSections());
        }
    }
}
