/*
 * Adds the field and caption editing operations of RadDocumentEditor: updating fields, changing
 * their display mode, switching the bibliography style, inserting fields and captions, and
 * inserting cross-references to bookmarks, headings and captions. The bulk operations collect
 * FieldRangeStart markers in document order, drop the nested ones with ClearNestedFields, reverse
 * the list and then update each field through UpdateFieldInternal or ChangeFieldDisplayMode.
 * Before a field is updated or switched, ExecuteCommandsBeforeChangeFieldDisplayMode stores its
 * current content as a fragment on the Field and then deletes that content. Every public operation
 * runs inside an UndoGroupScope, so one user action becomes one undo step.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Commands.Fields;
    using Telerik.WinForms.Documents.Commands.Styles;
    using Telerik.WinForms.Documents.History;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model.BibliographicReferences;
    using Telerik.WinForms.Documents.Model.Fields;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.TextSearch;
    using Telerik.WinForms.Documents.Utils;

    public partial class RadDocumentEditor : IDocumentEditor, Telerik.WinForms.Documents.UI.ITextInputCommandsHandler
    {
        /// <summary>
        /// Updates the outermost fields in fieldStarts, grouped into chunks by FieldsUpdateManager
        /// for the current layout mode, inside one undo group, and then puts the caret back where
        /// it was. When preserveFieldsDispalyMode is true, each field keeps its own display mode;
        /// otherwise every field takes the editor's FieldsDisplayMode.
        /// </summary>
        void UpdateAllFieldsInternal(List<FieldRangeStart> fieldStarts, bool preserveFieldsDispalyMode)
        {
            // An empty list returns before any layout pass or undo group is created.
            if (fieldStarts.Count == 0)
            {
                return;
            }

            // Layout must be current because ClearNestedFields compares positions taken from each
            // marker's FirstLayoutBox.
            this.Document.EnsureDocumentMeasuredAndArranged();

            fieldStarts = this.ClearNestedFields(fieldStarts);
            // Reversed, the list runs from the document end backwards, so a field's new content
            // changes only text after the fields still waiting to be updated.
            fieldStarts.Reverse();
            // The caret is copied before any update so it can be restored by the MoveToPosition
            // call after all chunks are done.
            using (DocumentPosition caretPosition = new DocumentPosition(this.Document.CaretPosition, true))
            {
                using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_UpdateAllFieldsCommand_Name")))
                {
                    foreach (FieldsUpdateGroupChunk groupChunk in FieldsUpdateManager.GetUpdateGroupChunks(fieldStarts, this.Document.LayoutMode))
                    {
                        // Pagination information is cached for every field of the chunk before any
                        // field in it changes, so the cached values come from the layout as it was
                        // before the chunk.
                        foreach (FieldRangeStart fieldRangeStart in groupChunk.Groups.SelectMany<FieldsUpdateGroup, FieldRangeStart>((Func<FieldsUpdateGroup, IEnumerable<FieldRangeStart>>)(c => (IEnumerable<FieldRangeStart>)c.FieldStarts)))
                        {
                            fieldRangeStart.CachePaginationInformation();
                        }
                        // Only chunks that need no pagination are batched between BeginUpdate and
                        // EndUpdate. A chunk that needs pagination updates each field without that
                        // suspension.
                        if (!groupChunk.NeedsPagination)
                        {
                            this.Document.BeginUpdate();
                        }
                        foreach (FieldRangeStart fieldRangeStart in groupChunk.Groups.SelectMany<FieldsUpdateGroup, FieldRangeStart>((Func<FieldsUpdateGroup, IEnumerable<FieldRangeStart>>)(c => (IEnumerable<FieldRangeStart>)c.FieldStarts)))
                        {
                            FieldDisplayMode fieldDisplayMode = preserveFieldsDispalyMode ? fieldRangeStart.Field.DisplayMode : this.FieldsDisplayMode;
                            this.UpdateFieldInternal(fieldRangeStart, fieldDisplayMode);
                        }
                        // Skipping EndUpdate and the layout command here matches the BeginUpdate
                        // call that was skipped for the same chunk.
                        if (groupChunk.NeedsPagination)
                            continue;
                        this.Document.EndUpdate();
                        // After the batched chunk ends, the layout is updated explicitly so the
                        // next chunk starts from a measured document.
                        DocumentCommands.UpdateDocumentLayout.Execute((DocumentCommandContextBase)new UpdateDocumentLayoutCommandContext(this.Document, true, true));
                    }
                    this.Document.CaretPosition.MoveToPosition(caretPosition);
                    // The restored caret and selection are saved as part of the same undo group.
                    DocumentCommands.SavePositionAndSelection.Execute((DocumentCommandContextBase)new SavePositionAndSelectionCommandContext(this.Document));
                }
            }
        }

        /// <summary>
        /// Sets the document-wide field display mode and then switches every outermost field to it,
        /// all in one undo group. Nested fields are not passed in on their own; they are removed by
        /// ClearNestedFields.
        /// </summary>
        public void ChangeAllFieldsDisplayMode(FieldDisplayMode displayMode)
        {
            List<FieldRangeStart> list = this.Document.EnumerateChildrenOfType<FieldRangeStart>().ToList<FieldRangeStart>();
            list = this.ClearNestedFields(list);
            list.Reverse();
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeAllFieldsDisplayModeCommand_Name")))
            {
                // The document property command runs only when the mode actually changes, so a
                // repeated call adds no property change to the undo group.
                if (this.FieldsDisplayMode != displayMode)
                {
                    ChangeDocumentPropertyCommandContext<FieldDisplayMode> propertyCommandContext = new ChangeDocumentPropertyCommandContext<FieldDisplayMode>(this.Document, displayMode);
                    DocumentCommands.ChangeDocumentFieldsDisplayMode.Execute((DocumentCommandContextBase)propertyCommandContext);
                }
                foreach (FieldRangeStart fieldStart in list)
                {
                    // FieldsDisplayMode is read after the command above has run, not taken from
                    // the displayMode argument.
                    this.ChangeFieldDisplayMode(fieldStart, this.FieldsDisplayMode);
                }
            }
        }

        /// <summary>
        /// Switches the document's bibliographic style and then updates each outermost citation
        /// field in Result mode so its text follows the new style.
        /// </summary>
        public void ChangeBibliographicStyle(BibliographicReferenceStyleBase newBibliographicStyle)
        {
            List<FieldRangeStart> list = this.Document.EnumerateChildrenOfType<FieldRangeStart>().Where<FieldRangeStart>((Func<FieldRangeStart, bool>)(c => c.Field.FieldType == FieldType.BibliographyCitation)).ToList<FieldRangeStart>();
            // The flag records whether any citation fields exist. Without them, the display mode
            // is left alone and only the style property changes.
            bool flag = list.Count > 0;
            if (flag)
            {
                list = this.ClearNestedFields(list);
                list.Reverse();
            }
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeBibliographicStyleCommand_Name")))
            {
                // Citations are shown as results, so the document mode becomes Result only if
                // citations exist and the mode is not already Result.
                if (flag && this.FieldsDisplayMode != FieldDisplayMode.Result)
                {
                    ChangeDocumentPropertyCommandContext<FieldDisplayMode> propertyCommandContext = new ChangeDocumentPropertyCommandContext<FieldDisplayMode>(this.Document, FieldDisplayMode.Result);
                    DocumentCommands.ChangeDocumentFieldsDisplayMode.Execute((DocumentCommandContextBase)propertyCommandContext);
                }
                // A style whose Key is already registered is not added again; the instance already
                // stored under that key stays in BibliographicStyles, while the command still gets
                // newBibliographicStyle.
                if (!this.Document.BibliographicStyles.ContainsKey(newBibliographicStyle.Key))
                {
                    this.Document.BibliographicStyles.Add(newBibliographicStyle.Key, newBibliographicStyle);
                }
                ChangeDocumentPropertyCommandContext<BibliographicReferenceStyleBase> propertyCommandContext1 = new ChangeDocumentPropertyCommandContext<BibliographicReferenceStyleBase>(this.Document, newBibliographicStyle);
                DocumentCommands.ChangeDocumentBibliographicStyle.Execute((DocumentCommandContextBase)propertyCommandContext1);
                foreach (FieldRangeStart fieldRangeStart in list)
                {
                    this.UpdateFieldInternal(fieldRangeStart, FieldDisplayMode.Result);
                }
            }
        }

        /// <summary>
        /// Inserts a field at the caret and returns true. It returns false, with no undo group
        /// opened, when the user lacks editing permission or the InsertField command cannot
        /// execute.
        /// </summary>
        internal bool InsertFieldInternal(Field field, Span currentSpanStyle)
        {
            if (!this.permissionChecker.HasEditingPermissions())
            {
                return false;
            }
            // The passed style span is copied into a new Span for the command context.
            InsertFieldCommandContext fieldCommandContext = new InsertFieldCommandContext(this.Document, field, new Span(currentSpanStyle));
            if (!DocumentCommands.InsertField.CanExecute((DocumentCommandContextBase)fieldCommandContext))
            {
                return false;
            }
            TableOfContentsField tocField = field as TableOfContentsField;
            RadDocumentEditor.TableOfContentsEditor TOCEditor = (RadDocumentEditor.TableOfContentsEditor)null;
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertFieldCommand_Name")))
            {
                // A table of contents needs preparation by a TableOfContentsEditor before the
                // field itself is inserted.
                if (tocField != null)
                {
                    TOCEditor = new RadDocumentEditor.TableOfContentsEditor(this);
                    TOCEditor.ExecuteCommandsBeforeInsertTableOfContentsField(tocField);
                }
                this.ExecuteCommandsBeforeInsert();
                // The copy is anchored to its box index before insertion and restored afterwards,
                // so it points at where the field begins, while toPosition takes the caret after
                // the field.
                DocumentPosition documentPosition = new DocumentPosition(this.Document.CaretPosition);
                documentPosition.AnchorToCurrentBoxIndex();
                DocumentCommands.InsertField.Execute((DocumentCommandContextBase)fieldCommandContext);
                documentPosition.RestorePositionFromBoxIndex();
                DocumentPosition toPosition = new DocumentPosition(this.Document.CaretPosition);
                if (tocField != null)
                {
                    // Right after insertion the caret sits behind the new field, so the inline box
                    // before it is taken to be the field's end marker. Its FieldRangeStart
                    // identifies the table of contents whose page references are then updated.
                    FieldRangeEnd annotationMarker = (FieldRangeEnd)this.Document.CaretPosition.GetPreviousInlineBox().AssociatedInline;
                    TOCEditor.UpdatePageReferenceFieldsInsideTableOfContents(annotationMarker.FieldRangeStart);
                }
                // The start and end positions of the inserted field are passed on to the
                // post-insert commands.
                this.ExecuteCommandsAfterInsert(documentPosition, toPosition);
                return true;
            }
        }

        /// <summary>
        /// Changes one field's display mode in its own undo group. It returns false when the
        /// annotation range is not editable or the command cannot execute.
        /// </summary>
        bool ChangeFieldDisplayModeInternal(FieldRangeStart fieldRangeStart, FieldDisplayMode fieldDisplayMode)
        {
            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(fieldRangeStart, true))
            {
                return false;
            }
            ChangeFieldDisplayModeCommandContext fieldCommandContext = new ChangeFieldDisplayModeCommandContext(this.Document, fieldRangeStart, fieldDisplayMode);
            if (!DocumentCommands.ChangeFieldDisplayMode.CanExecute((DocumentCommandContextBase)fieldCommandContext))
            {
                return false;
            }
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeFieldDisplayModeCommand_Name")))
            {
                // The current content is saved and removed before the command runs, so the command
                // fills an empty field range with the content for the new mode.
                this.ExecuteCommandsBeforeChangeFieldDisplayMode(fieldRangeStart);
                DocumentCommands.ChangeFieldDisplayMode.Execute((DocumentCommandContextBase)fieldCommandContext);
            }
            return true;
        }

        /// <summary>
        /// Stores the field's current content as fragments, then selects the content between its
        /// markers and deletes it.
        /// </summary>
        private void ExecuteCommandsBeforeChangeFieldDisplayMode(FieldRangeStart fieldStart)
        {
            this.SaveFieldFragments(fieldStart);
            this.SelectFieldContent(fieldStart);
            if (!this.Document.Selection.IsEmpty)
            {
                // Track changes is turned off so that removing the field's content is not recorded
                // as a tracked deletion. The finally block restores the original setting even if
                // DeleteSelection throws.
                bool isTrackChangesEnabled = this.Document.IsTrackChangesEnabled;
                this.Document.IsTrackChangesEnabled = false;
                try
                {
                    this.DeleteSelection(false);
                }
                finally
                {
                    this.Document.IsTrackChangesEnabled = isTrackChangesEnabled;
                }
            }
        }

        /// <summary>
        /// Saves the field's content under its current display mode. When the field shows its code,
        /// nested fields that also show code are walked first and their code fragments are saved,
        /// so they can be restored along with the outer field.
        /// </summary>
        private void SaveFieldFragments(FieldRangeStart fieldStart)
        {
            FieldDisplayMode displayMode = fieldStart.Field.DisplayMode;
            if (displayMode == FieldDisplayMode.Code)
            {
                DocumentPosition documentPosition = new DocumentPosition(this.Document);
                documentPosition.MoveToStartOfDocumentElement((DocumentElement)fieldStart);
                // Walking starts at the inline after the start marker and stops before the end
                // marker, so the outer field itself is not visited by the loop.
                documentPosition.MoveToNextInline();
                DocumentPosition endPosition = new DocumentPosition(this.Document);
                endPosition.MoveToStartOfDocumentElement((DocumentElement)fieldStart.End);
                while (documentPosition < endPosition)
                {
                    if (documentPosition.GetCurrentInline() is FieldRangeStart currentInline && currentInline.Field.DisplayMode == FieldDisplayMode.Code)
                    {
                        this.SaveFragment(currentInline, FieldDisplayMode.Code);
                    }
                    documentPosition.MoveToNextInline();
                }
            }
            // The outer field's own fragment is saved last. Each SaveFragment call replaces the
            // document selection.
            this.SaveFragment(fieldStart, displayMode);
        }

        /// <summary>
        /// Selects the field's content, copies it as a DocumentFragment and stores it on the Field
        /// under the given mode.
        /// </summary>
        private void SaveFragment(FieldRangeStart fieldStart, FieldDisplayMode mode)
        {
            this.SelectFieldContent(fieldStart);
            DocumentFragment fragment = this.Document.Selection.CopySelectedDocumentElements(false);
            fieldStart.Field.SetFragmentByDisplayMode(mode, fragment);
        }

        /// <summary>
        /// Selects the range from just after the start marker to the start of the end marker. The
        /// markers themselves are left out, and any earlier selection is cleared first.
        /// </summary>
        private void SelectFieldContent(FieldRangeStart fieldStart)
        {
            DocumentPosition startPosition = new DocumentPosition(this.Document);
            startPosition.MoveToStartOfNextDocumentElement((DocumentElement)fieldStart);
            DocumentPosition endPosition = new DocumentPosition(this.Document);
            endPosition.MoveToStartOfDocumentElement((DocumentElement)fieldStart.End);
            this.Document.Selection.Clear();
            this.Document.Selection.AddSelectionStart(startPosition);
            this.Document.Selection.AddSelectionEnd(endPosition);
        }

        /// <summary>
        /// Re-evaluates one field in the given display mode inside its own undo group. It returns
        /// false when the range is not editable or CanExecute rejects the context. A table of
        /// contents gets extra handling around the update.
        /// </summary>
        bool UpdateFieldInternal(FieldRangeStart fieldRangeStart, FieldDisplayMode fieldDisplayMode)
        {
            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(fieldRangeStart, true))
            {
                return false;
            }
            UpdateFieldCommandContext fieldCommandContext = new UpdateFieldCommandContext(this.Document, fieldRangeStart, fieldDisplayMode);
            if (!DocumentCommands.ChangeFieldDisplayMode.CanExecute((DocumentCommandContextBase)fieldCommandContext))
            {
                return false;
            }
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_UpdateFieldCommand_Name")))
            {
                bool tocEditorExecuted = false;
                TableOfContentsField tocField = fieldRangeStart.Field as TableOfContentsField;
                RadDocumentEditor.TableOfContentsEditor tocEditor = (RadDocumentEditor.TableOfContentsEditor)null;
                // For a table of contents, document updates are suspended from the editor's
                // preparation until the field update has run.
                if (tocField != null)
                {
                    tocEditor = new RadDocumentEditor.TableOfContentsEditor(this);
                    this.Document.BeginUpdate();
                    tocEditorExecuted = tocEditor.ExecuteCommandsBeforeUpdateTableOfContentsField(fieldRangeStart);
                }
                this.ExecuteCommandsBeforeChangeFieldDisplayMode(fieldRangeStart);
                DocumentCommands.UpdateField.Execute((DocumentCommandContextBase)fieldCommandContext);
                if (tocField != null)
                {
                    this.Document.EndUpdate();
                }
                // Page references inside the table of contents are refreshed only when the
                // preparation step reported true, and only after EndUpdate.
                if (tocEditorExecuted)
                {
                    tocEditor.UpdatePageReferenceFieldsInsideTableOfContents(fieldRangeStart);
                }
                return true;
            }
        }

        /// <summary>
        /// Keeps only fields that start after the end of the last field kept, which drops fields
        /// nested inside an earlier one. The list must be in document order. For example, A
        /// spanning 1–10, B spanning 3–5 and C spanning 12–15 give A (last end 10), skip B since 3
        /// is not after 10, then keep C.
        /// </summary>
        private List<FieldRangeStart> ClearNestedFields(List<FieldRangeStart> fieldStarts)
        {
            if (fieldStarts.Count == 0)
            {
                // An empty input is returned as the same instance rather than as a new list.
                return fieldStarts;
            }
            List<FieldRangeStart> list = new List<FieldRangeStart>();
            HierarchicalIndex hierarchicalIndex1 = (HierarchicalIndex)null;
            foreach (FieldRangeStart fieldStart in fieldStarts)
            {
                // Positions are compared as hierarchical indexes taken from layout boxes, so the
                // document must already be measured and arranged.
                HierarchicalIndex hierarchicalIndex2 = HierarchicalIndex.GetHierarchicalIndexByBox(fieldStart.FirstLayoutBox, 0);
                if (hierarchicalIndex1 == null || hierarchicalIndex2.CompareTo(hierarchicalIndex1) > 0)
                {
                    list.Add(fieldStart);
                    // The end marker's index becomes the limit that the next field's start must
                    // pass.
                    hierarchicalIndex1 = HierarchicalIndex.GetHierarchicalIndexByBox(fieldStart.End.FirstLayoutBox, 0);
                }
            }
            return list;
        }

        /// <summary>
        /// Inserts a caption as optional label text, an optional STYLEREF heading field with
        /// separator, a SEQ numbering field and the caption text, and then applies the Caption
        /// style if the repository has it.
        /// </summary>
        public void InsertCaption(CaptionDefinition captionDefinition, string caption, bool includeLabel, bool insertBelow)
        {
            this.Document.EnsureDocumentMeasuredAndArranged();
            // A definition whose label is already registered leaves the stored definition in
            // place.
            if (!this.Document.CaptionDefinitions.ContainsKey(captionDefinition.Label))
            {
                this.Document.CaptionDefinitions.Add(captionDefinition.Label, captionDefinition);
            }
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertCaptionCommand_Name")))
            {
                // insertBefore and insertAfter decide whether line breaks are added around the
                // caption. With an empty selection, both stay false and the caption goes in at the
                // caret.
                bool insertBefore = false;
                bool insertAfter = false;
                if (!this.Document.Selection.IsEmpty)
                {
                    DocumentCommands.SavePositionAndSelection.Execute((DocumentCommandContextBase)new SavePositionAndSelectionCommandContext(this.Document));
                    if (insertBelow)
                    {
                        SelectionRange lastSelectionRange = this.Document.Selection.Ranges.Last;
                        // When the selection ends in a table, either as cells or as a selected
                        // element, the caption goes after the whole table rather than inside a
                        // cell.
                        if ((lastSelectionRange.RangeType == SelectionRangeType.TableCell || lastSelectionRange.SelectedElement != null) && lastSelectionRange.EndPosition.IsPositionInsideTable)
                        {
                            Table table = lastSelectionRange.EndPosition.GetCurrentTableCellBox().AssociatedTableCell.Row.Table;
                            this.Document.CaretPosition.MoveToEndOfDocumentElement((DocumentElement)table);
                            // MoveToNext steps out of the table's end. Because the caption is
                            // written after the table, a line break follows it.
                            this.Document.CaretPosition.MoveToNext();
                            insertBefore = false;
                            insertAfter = true;
                        }
                        else
                        {
                            this.Document.CaretPosition.MoveToPosition(this.Document.Selection.Ranges.Last.EndPosition);
                            // A line break is added before the caption unless the caret is already
                            // at a paragraph start, and after it unless the caret is at a
                            // paragraph end, so the caption gets its own paragraph.
                            insertBefore = !DocumentPosition.IsAtParagraphStart(this.Document.CaretPosition);
                            insertAfter = !DocumentPosition.IsAtParagraphEnd(this.Document.CaretPosition);
                        }
                    }
                    else
                    {
                        SelectionRange firstSelectionRange = this.Document.Selection.Ranges.First;
                        if ((firstSelectionRange.RangeType == SelectionRangeType.TableCell || firstSelectionRange.SelectedElement != null) && firstSelectionRange.StartPosition.IsPositionInsideTable)
                        {
                            // The table is found from StartPosition, as in the check above; the
                            // caret goes just before the table.
                            Table table = firstSelectionRange.StartPosition.GetCurrentTableCellBox().AssociatedTableCell.Row.Table;
                            this.Document.CaretPosition.MoveToStartOfDocumentElement((DocumentElement)table);
                            // MoveToPrevious leaves the caret just before the table, and a line
                            // break before the caption separates it from the preceding content.
                            this.Document.CaretPosition.MoveToPrevious();
                            insertBefore = true;
                            insertAfter = false;
                        }
                        else
                        {
                            this.Document.CaretPosition.MoveToPosition(this.Document.Selection.Ranges.First.StartPosition);
                            insertBefore = !DocumentPosition.IsAtParagraphStart(this.Document.CaretPosition);
                            insertAfter = !DocumentPosition.IsAtParagraphEnd(this.Document.CaretPosition);
                        }
                    }
                    // The selection is cleared so the inserted text does not replace the selected
                    // content.
                    this.Document.Selection.Clear();
                }
                Span currentSpanStyle = new Span();
                // For example, with insertBefore true, includeLabel true and label "Figure", the
                // text inserted here is a line break followed by "Figure ".
                string str = insertBefore ? System.Environment.NewLine : string.Empty;
                if (includeLabel)
                {
                    str = str + captionDefinition.Label + " ";
                }
                if (!string.IsNullOrEmpty(str))
                {
                    this.InsertTextInternal(str, currentSpanStyle);
                }
                if (captionDefinition.IsLinkedToHeading)
                {
                    // For a caption linked to heading level 1, the STYLEREF field gets StyleName
                    // "1" and is followed by the separator text before the number.
                    StyleReferenceField fieldToInsert = new StyleReferenceField()
                    {
                        StyleName = captionDefinition.LinkedHeadingLevel.ToString(),
                        ShouldDisplayBullet = true
                    };
                    this.InsertField((Field)fieldToInsert, FieldDisplayMode.Result);
                    this.InsertTextInternal(FieldsHelperMethods.ConvertSeparatorTypeToString(captionDefinition.SeparatorType), currentSpanStyle);
                }
                // The SEQ field counts captions that share this label. When linked to a heading,
                // its count restarts at that heading level.
                SequentialField fieldToInsert1 = new SequentialField()
                {
                    SequenceID = captionDefinition.Label,
                    GeneralFormatting = FieldsHelperMethods.ConvertNumberingFormatToGeneralSwitchArgument(captionDefinition.NumberingFormat)
                };
                if (captionDefinition.IsLinkedToHeading)
                {
                    fieldToInsert1.RestartCountingOnHeadingLevel = new int?(captionDefinition.LinkedHeadingLevel);
                }
                this.InsertField((Field)fieldToInsert1, FieldDisplayMode.Result);
                // The caption text follows the number after one space, and it is followed by a
                // line break when content came after the insertion point.
                string str1 = " " + caption + (insertAfter ? System.Environment.NewLine : string.Empty);
                this.InsertTextInternal(str1, currentSpanStyle);
                if (insertAfter)
                {
                    // The caret goes back into the caption's paragraph so that the style change
                    // below applies to it and not to the paragraph created after it.
                    this.Document.CaretPosition.MoveToLastPositionInPreviousParagraph();
                }
                if (this.Document.StyleRepository.GetValueOrNull(RadDocumentDefaultStyles.CaptionStyleName, true) != null)
                {
                    this.ChangeStyleName(RadDocumentDefaultStyles.CaptionStyleName);
                }
            }
        }

        /// <summary>
        /// Rebuilds every caption numbering group in the document from captionDefinition. The caret
        /// and any selection are anchored before the edits and restored once the undo group has
        /// closed.
        /// </summary>
        public void UpdateAllCaptions(CaptionDefinition captionDefinition)
        {
            DocumentPosition documentPosition = new DocumentPosition(this.Document.CaretPosition);
            documentPosition.AnchorToCurrentBoxIndex();
            Telerik.WinForms.Documents.Selection.DocumentSelection documentSelection = CommandHelper.SaveSelection(this.Document);
            if (documentSelection != null)
            {
                documentSelection.AnchorSelectionPositions();
            }
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_UpdateAllCaptionsCommand_Name")))
            {
                // Every Sequential field is processed, whatever its SequenceID, from the document
                // end backwards.
                foreach (FieldRangeStart fieldRangeStart in this.Document.EnumerateChildrenOfType<FieldRangeStart>().Where<FieldRangeStart>((Func<FieldRangeStart, bool>)(c => c.Field.FieldType == FieldType.Sequential)).Reverse<FieldRangeStart>())
                {
                    this.SelectCaptionFields(fieldRangeStart);
                    // A caption group is re-inserted only when its old fields were actually
                    // deleted.
                    if (this.DeleteSelection(true))
                    {
                        this.InsertUpdatedCaption(captionDefinition);
                    }
                }
            }
            // The caret was anchored to its box index, so restoring it here accounts for the text
            // that was deleted and re-inserted.
            documentPosition.RestorePositionFromBoxIndex();
            this.Document.CaretPosition.MoveToPosition(documentPosition);
            if (documentSelection != null)
            {
                documentSelection.RemoveSelectionPositionsAnchor();
                CommandHelper.RestoreSelection(this.Document, documentSelection);
            }
            else
            {
                // With no saved selection, the selections left by SelectCaptionFields are cleared.
                this.Document.Selection.Clear();
            }
        }

        /// <summary>
        /// Inserts at the caret the same heading reference, separator and SEQ field that
        /// InsertCaption writes, without the label or the caption text.
        /// </summary>
        private void InsertUpdatedCaption(CaptionDefinition captionDefinition)
        {
            Span currentSpanStyle = new Span();
            if (captionDefinition.IsLinkedToHeading)
            {
                StyleReferenceField fieldToInsert = new StyleReferenceField()
                {
                    StyleName = captionDefinition.LinkedHeadingLevel.ToString(),
                    ShouldDisplayBullet = true
                };
                this.InsertField((Field)fieldToInsert, FieldDisplayMode.Result);
                this.InsertTextInternal(FieldsHelperMethods.ConvertSeparatorTypeToString(captionDefinition.SeparatorType), currentSpanStyle);
            }
            SequentialField fieldToInsert1 = new SequentialField()
            {
                SequenceID = captionDefinition.Label,
                GeneralFormatting = FieldsHelperMethods.ConvertNumberingFormatToGeneralSwitchArgument(captionDefinition.NumberingFormat)
            };
            if (captionDefinition.IsLinkedToHeading)
            {
                fieldToInsert1.RestartCountingOnHeadingLevel = new int?(captionDefinition.LinkedHeadingLevel);
            }
            this.InsertField((Field)fieldToInsert1, FieldDisplayMode.Result);
        }

        /// <summary>
        /// Selects a SEQ field together with its end marker, and extends the start back over a
        /// one-character caption separator and a field ending just before it, which is the STYLEREF
        /// part of a linked caption.
        /// </summary>
        private void SelectCaptionFields(FieldRangeStart fieldRangeStart)
        {
            DocumentPosition startPosition = new DocumentPosition(this.Document);
            startPosition.MoveToStartOfDocumentElement((DocumentElement)fieldRangeStart);
            DocumentPosition endPosition = new DocumentPosition(this.Document);
            endPosition.MoveToEndOfDocumentElement((DocumentElement)fieldRangeStart.End);
            // MoveToNext moves past the end marker so it is included in the selection.
            endPosition.MoveToNext();
            DocumentPosition documentPosition = new DocumentPosition(startPosition);
            documentPosition.MoveToPrevious();
            SpanLayoutBox currentSpanBox = documentPosition.GetCurrentSpanBox();
            // The separator is only taken when the span box before the field holds exactly one
            // character listed as a caption separator.
            if (currentSpanBox != null && currentSpanBox.Text.Length == 1 && FieldsHelperMethods.GetCaptionSeprators().Contains(currentSpanBox.Text))
            {
                startPosition = new DocumentPosition(documentPosition);
            }
            // The check moves one inline further back. If that inline ends a field, the start
            // moves to where that field begins.
            documentPosition.MoveToPreviousInline();
            if (documentPosition.GetCurrentInlineBox() is AnnotationMarkerLayoutBox currentInlineBox && currentInlineBox.AssociatedAnnotationMarker is FieldRangeEnd)
            {
                documentPosition.MoveToStartOfDocumentElement((DocumentElement)((FieldRangeEnd)currentInlineBox.AssociatedAnnotationMarker).Start);
                startPosition = new DocumentPosition(documentPosition);
            }
            this.Document.Selection.SetSelectionStart(startPosition);
            this.Document.Selection.AddSelectionEnd(endPosition);
        }

        /// <summary>
        /// Inserts a reference field to the named bookmark in Result mode; the bookmark name is not
        /// checked here.
        /// </summary>
        public void InsertCrossReferenceToBookmark(string bookmarkName, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            ReferenceFieldBase fieldBase = this.CreateReferenceField(contentType, insertAsHyperlink);
            fieldBase.BookmarkName = bookmarkName;
            this.InsertField((Field)fieldBase, FieldDisplayMode.Result);
        }

        public void InsertCrossReferenceToHeading(Paragraph headingParagraph, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            ReferenceFieldBase field = this.CreateReferenceField(contentType, insertAsHyperlink);
            this.InsertCrossReferenceToHeading(field, headingParagraph);
        }

        /// <summary>
        /// Makes a bookmark over the heading paragraph if none fits, then inserts the reference
        /// field at the caret. Paragraphs that are not headings are ignored.
        /// </summary>
        internal void InsertCrossReferenceToHeading(ReferenceFieldBase field, Paragraph headingParagraph)
        {
            if (!headingParagraph.IsHeading)
            {
                return;
            }
            using (UndoGroupScope unused = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertCrossReferenceCommand_Name")))
            {
                DocumentPosition startPosition = new DocumentPosition(this.Document.DocumentLayoutBox);
                startPosition.MoveToStartOfDocumentElement((DocumentElement)headingParagraph);
                DocumentPosition endPosition = new DocumentPosition(this.Document.DocumentLayoutBox);
                endPosition.MoveToEndOfDocumentElement((DocumentElement)headingParagraph);
                string bookmarkName;
                if (!FieldsHelperMethods.TryFindAppropriateBookmark(startPosition, endPosition, out bookmarkName))
                {
                    // No new bookmark is made while the caret sits strictly inside the heading;
                    // Cancel is called on the undo group and nothing is inserted.
                    if (startPosition < this.Document.CaretPosition && this.Document.CaretPosition < endPosition)
                    {
                        unused.Cancel();
                        return;
                    }
                    // The caret is copied before the bookmark insertion changes the selection, so
                    // the field can be inserted where the caret was.
                    DocumentPosition localCaretPosition = new DocumentPosition(this.CaretPosition);
                    DocumentCommands.SavePositionAndSelection.Execute((DocumentCommandContextBase)new SavePositionAndSelectionCommandContext(this.Document));
                    // The bookmark name is generated with the reference prefix.
                    bookmarkName = this.Document.GenerateBookmarkName(ReferenceFieldBase.REF_PREFIX);
                    if (!this.InsertBookmarkInternal(bookmarkName, startPosition, endPosition))
                    {
                        unused.Cancel();
                        return;
                    }
                    this.Document.Selection.Clear();
                    this.CaretPosition.MoveToPosition(localCaretPosition);
                }
                field.BookmarkName = bookmarkName;
                // A failed field insertion calls Cancel on the undo group, which also holds any
                // bookmark just added.
                if (!this.InsertField((Field)field, FieldDisplayMode.Result))
                {
                    unused.Cancel();
                }
            }
        }

        /// <summary>
        /// Inserts a reference to a caption paragraph. It returns without changes unless the
        /// paragraph uses the Caption style and contains a Sequential field; the first such field
        /// is used.
        /// </summary>
        public void InsertCrossReferenceToCaption(Paragraph captionParagraph, ReferenceContentType contentType, bool insertAsHyperlink)
        {
            if (captionParagraph.StyleName != RadDocumentDefaultStyles.CaptionStyleName)
            {
                return;
            }
            FieldRangeStart sequenceFieldStart = captionParagraph.EnumerateChildrenOfType<FieldRangeStart>().Where<FieldRangeStart>((Func<FieldRangeStart, bool>)(c => c.Field.FieldType == FieldType.Sequential)).FirstOrDefault<FieldRangeStart>();
            if (sequenceFieldStart == null)
            {
                return;
            }
            ReferenceFieldBase field = this.CreateReferenceField(contentType, insertAsHyperlink);
            this.InsertCrossReferenceToCaption(field, sequenceFieldStart, contentType);
        }

        /// <summary>
        /// Works like the heading case, except that the bookmark range comes from
        /// GetPositionsForCaptionReferenceBookmark for the given content type and the SEQ field.
        /// </summary>
        internal void InsertCrossReferenceToCaption(ReferenceFieldBase fieldToInsert, FieldRangeStart sequenceFieldStart, ReferenceContentType contentType)
        {
            using (UndoGroupScope undoGroupScoper = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertCrossReferenceCommand_Name")))
            {
                DocumentPosition startPosition;
                DocumentPosition endPosition;
                this.GetPositionsForCaptionReferenceBookmark(sequenceFieldStart, contentType, out startPosition, out endPosition);
                string bookmarkName;
                if (!FieldsHelperMethods.TryFindAppropriateBookmark(startPosition, endPosition, out bookmarkName))
                {
                    // A caret strictly inside the bookmark range stops the operation; Cancel is
                    // called on the undo group.
                    if (startPosition < this.Document.CaretPosition && this.Document.CaretPosition < endPosition)
                    {
                        undoGroupScoper.Cancel();
                        return;
                    }
                    // The caret is saved before bookmark insertion and restored after it, so the
                    // reference lands at the original insertion point.
                    DocumentPosition localCaretPosition = new DocumentPosition(this.CaretPosition);
                    DocumentCommands.SavePositionAndSelection.Execute((DocumentCommandContextBase)new SavePositionAndSelectionCommandContext(this.Document));
                    bookmarkName = this.Document.GenerateBookmarkName(ReferenceFieldBase.REF_PREFIX);
                    if (!this.InsertBookmarkInternal(bookmarkName, startPosition, endPosition))
                    {
                        undoGroupScoper.Cancel();
                        return;
                    }
                    this.Document.Selection.Clear();
                    this.CaretPosition.MoveToPosition(localCaretPosition);
                }
                fieldToInsert.BookmarkName = bookmarkName;
                // If the reference field cannot be inserted, Cancel is called on the undo group,
                // which also holds the bookmark just created.
                if (!this.InsertField((Field)fieldToInsert, FieldDisplayMode.Result))
                {
                    undoGroupScoper.Cancel();
                }
            }
        }
    }
}
