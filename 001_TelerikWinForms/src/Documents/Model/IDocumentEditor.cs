using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Model.Code;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents an interface that enables manipulation with a document.
    /// </summary>
    public interface IDocumentEditor
    {
        /// <summary>
        /// Gets the <see cref="Telerik.WinForms.Documents.Model.RadDocument"/> instance this editor manipulates.
        /// </summary>
        RadDocument Document { get; }

        /// <summary>
        /// Inserts pair of <see cref="Telerik.WinForms.Documents.Model.AnnotationRangeStart"/> and <see cref="Telerik.WinForms.Documents.Model.AnnotationRangeEnd"/> into this document. 
        /// </summary>
        /// <param name="rangeStart">The start of the <see cref="Telerik.WinForms.Documents.Model.AnnotationRange"/>.</param>
        /// <param name="rangeEnd">The end of the <see cref="Telerik.WinForms.Documents.Model.AnnotationRange"/>.</param>
        void InsertAnnotationRange(AnnotationRangeStart rangeStart, AnnotationRangeEnd rangeEnd);

        /// <summary>
        /// Deletes the range end from the document and then the range between the end and the range start from the document.
        /// If the range start matches none of the above document annotation range end elements, an exception is thrown.
        /// </summary>
        /// <param name="rangeStart">The start of the annotation range to delete.</param>
        void DeleteAnnotationRange(AnnotationRangeStart rangeStart);

        /// <summary>
        /// Splits given <see cref="Telerik.WinForms.Documents.Model.AnnotationRange"/> on the first available paragraph mark.
        /// </summary>
        /// <param name="rangeStart">The start of the <see cref="Telerik.WinForms.Documents.Model.AnnotationRange"/>.</param>
        void SplitAnnotationRange(AnnotationRangeStart rangeStart);

        /// <summary>
        /// Splits given <see cref="Telerik.WinForms.Documents.Model.AnnotationRange"/> on give <see cref="Telerik.WinForms.Documents.Model.DocumentPosition"/>.
        /// If there are two instances of <see cref="Telerik.WinForms.Documents.Model.DocumentPosition"/> with same LayoutIndex and Offset, the given position will be last in positions sorting.
        /// You may gain access to the <see cref="Telerik.WinForms.Documents.Model.DocumentPosition"/> instances in the document by navigating through the document content, or through the current editor <see cref="Selection"/>.
        /// </summary>
        /// <param name="rangeStart">The start of the <see cref="Telerik.WinForms.Documents.Model.AnnotationRange"/>.</param>
        /// <param name="position">The split position.</param>
        void SplitAnnotationRange(AnnotationRangeStart rangeStart, DocumentPosition position);

        /// <summary>
        /// Inserts a new bookmark in the current selection with the specified name.
        /// </summary>
        /// <param name="bookmarkName">The name to use for the bookmark. Cannot be null or empty.</param>
        void InsertBookmark(string bookmarkName);

        /// <summary>
        /// Deletes all bookmark ranges from this document with the specified name.
        /// </summary>
        /// <param name="bookmarkName">The name of the bookmark ranges that will be deleted. Cannot be null or empty.</param>
        void DeleteBookmark(string bookmarkName);

        /// <summary>
        /// Deletes the specified bookmark range.
        /// </summary>
        /// <param name="bookmarkRangeStart">The bookmark range that should be deleted.</param>
        void DeleteBookmark(BookmarkRangeStart bookmarkRangeStart);

        /// <summary>
        /// Inserts multiple permission range starts and permission information. The removal type for the added permission ranges is <see cref="Telerik.WinForms.Documents.Model.RangePermissionRemovalType.Automatic"/>.
        /// </summary>
        /// <param name="permissionInfos">Contains permission access information. For example AccessScope contains information about the permission range if the range is given to all users or a specific group.</param>
        void InsertPermissionRange(IEnumerable<PermissionRangeInfo> permissionInfos);

        /// <summary>
        /// Deletes the specified permission range.
        /// </summary>
        /// <param name="rangeStart">The permission range that should be deleted.</param>
        void DeletePermissionRange(PermissionRangeStart rangeStart);

        /// <summary>
        /// Used to update <see cref="ProtectionType.AllowOnlyEditingInRanges"/> protection.
        /// First adds all permission ranges specified in the permissionsToAdd parameter, then removes the ranges specified in the permissionsToRemove parameter.
        /// </summary>
        /// <param name="permissionsToAdd">Ranges to be added.</param>
        /// <param name="permissionsToRemove">Ranges to be removed.</param>
        void UpdatePermissionRanges(IEnumerable<PermissionRangeInfo> permissionsToAdd, IEnumerable<PermissionRangeInfo> permissionsToRemove);

        /// <summary>
        /// Inserts the specified comment in the current selection. If there is no selection, the comment is inserted where the caret is.
        /// </summary>
        void InsertComment(Comment comment);

        /// <summary>
        /// Removes the comment at the caret or in the current selection; the overload below takes
        /// an explicit range start instead.
        /// </summary>
        void DeleteComment();

        /// <summary>
        /// Deletes the specified comment annotation range.
        /// </summary>
        /// <param name="commentRangeStart">The comment annotation range that should be deleted. Cannot be null.</param>
        void DeleteComment(CommentRangeStart commentRangeStart);

        /// <summary>
        /// Deletes all comment ranges and comment references in the document.
        /// </summary>
        void DeleteAllComments();

        /// <summary>
        /// Wraps the current selection in a read-only range, so it stays fixed when the document is
        /// protected.
        /// </summary>
        void InsertReadOnlyRange();
        /// <summary>
        /// Removes the read-only range around the caret or selection; the range content stays in
        /// the document.
        /// </summary>
        void DeleteReadOnlyRange();
        /// <summary>
        /// Removes the read-only range that begins at the given start element.
        /// </summary>
        void DeleteReadOnlyRange(ReadOnlyRangeStart readOnlyRangeStart);

        /// <summary>
        /// Includes the selected text or the text where the caret is in a hyperlink. The hyperlink is represented by a <see cref="Hyperlink"/> object.
        /// </summary>
        /// <param name="hyperlinkInfo">Represents the hyperlink information, it determines the target of the hyperlink.</param>
        void InsertHyperlink(HyperlinkInfo hyperlinkInfo);

        /// <summary>
        /// Removes the selected text and inserts new hyperlink instance which content is the collection of the provided inlines. The hyperlink is represented by a <see cref="Hyperlink"/> object.
        /// </summary>
        /// <param name="hyperlinkInfo">Represents the hyperlink information, it determines the target of the hyperlink.</param>
        /// <param name="inlines">The inline elements that will constitute the text content of the new hyperlink.</param>
        void InsertHyperlink(HyperlinkInfo hyperlinkInfo, IEnumerable<Inline> inlines);

        /// <summary>
        /// Removes the selected text and inserts a new hyperlink, where the text content is the element specified by the text parameter. The hyperlink is represented by a <see cref="Hyperlink"/> object.
        /// </summary>
        /// <param name="hyperlinkInfo">Represents the hyperlink information, it determines the target of the hyperlink.</param>
        /// <param name="hyperlinkText">The new text content of the new hyperlink.</param>
        void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText);

        /// <summary>
        /// Removes the selected text and inserts a new hyperlink, where the text content is the element specified by the text parameter and has a style specified by the <see cref="StyleDefinition"/> parameter. The hyperlink is represented by a <see cref="Hyperlink"/> object.
        /// </summary>
        /// <param name="hyperlinkInfo">Represents the hyperlink information, it determines the target of the hyperlink.</param>
        /// <param name="hyperlinkText">The new text content of the new hyperlink.</param>
        /// <param name="hyperlinkStyle">The hyperlink style.</param>
        void InsertHyperlink(HyperlinkInfo hyperlinkInfo, string hyperlinkText, StyleDefinition hyperlinkStyle);

        /// <summary>
        /// Includes the selected text or the text where the caret is in a hyperlink, and formats the hyperlink with style specified by the <see cref="StyleDefinition"/> parameter. The hyperlink is represented by a <see cref="Hyperlink"/> object.
        /// </summary>
        /// <param name="hyperlinkInfo">Represents the hyperlink information, it determines the target of the hyperlink.</param>
        /// <param name="hyperlinkStyle">The hyperlink style.</param>
        void InsertHyperlink(HyperlinkInfo hyperlinkInfo, StyleDefinition hyperlinkStyle);

        /// <summary>
        /// Removes the hyperlink where the caret is located or the current selection and keeps only the hyperlink content.
        /// </summary>
        void DeleteHyperlink();

        /// <summary>
        /// Removes the hyperlink specified by the <see cref="HyperlinkRangeStart"/> parameter. Only the hyperlink is removed, the range content is preserved.
        /// </summary>
        /// <param name="rangeStart">The hyperlink start inline</param>
        void DeleteHyperlink(HyperlinkRangeStart rangeStart);

        /// <summary>
        /// Inserts a <see cref="Footnote"/> at the current caret position. Important note: If the <see cref="Selection"/> property is not empty, 
        /// this method has no effect, i.e. the footnote is not inserted. In case the <see cref="Selection"/> is not empty, you should use the <see cref="DocumentEditorCommands.InsertFootnote"/>
        /// command as this command takes into account the selection. Also, the inserted footnote will get the location of the end of the selection. The selection is being deleted.
        /// </summary>
        void InsertFootnote();

        /// <summary>
        /// Inserts a <see cref="Footnote"/> at the current caret position. Important note: If the <see cref="Selection"/> property is not empty, 
        /// this method has no effect, i.e. the footnote is not inserted. In case the <see cref="Selection"/> is not empty, you should use the <see cref="DocumentEditorCommands.InsertFootnote"/>
        /// command as this command takes into account the selection. Also, the inserted footnote will get the location of the end of the selection. The selection is being deleted.
        /// </summary>
        /// <param name="footnote">The footnote to insert in the current selection.</param>
        void InsertFootnote(Note footnote);

        /// <summary>
        /// Inserts a <see cref="Endnote"/> at the current caret position. Important note: If the <see cref="Selection"/> property is not empty, 
        /// this method has no effect, i.e. the endnote is not inserted. In case the <see cref="Selection"/> is not empty, you should use the <see cref="DocumentEditorCommands.InserEndnote"/>
        /// command as this command takes into account the selection. Also, the inserted endnote will get the location of the end of the selection. The selection is being deleted.
        /// </summary>
        void InsertEndnote();

        /// <summary>
        /// Inserts a <see cref="Endnote"/> at the current caret position. Important note: If the <see cref="Selection"/> property is not empty, 
        /// this method has no effect, i.e. the endnote is not inserted. In case the <see cref="Selection"/> is not empty, you should use the <see cref="DocumentEditorCommands.InserEndnote"/>
        /// command as this command takes into account the selection.
        /// </summary>
        /// <param name="endnote">The endnote to insert in the current selection.</param>
        void InsertEndnote(Note endnote);

        /// <summary>
        /// Inserts caption of the specified <see cref="CaptionDefinition"/> with provided text in caption.
        /// </summary>
        /// <param name="definition">The definition (consists of label and numbering format) of the caption.</param>
        /// <param name="caption">The text to be inserted as caption.</param>
        /// <param name="includeLabel">Specifies whether to include label of the caption.</param>
        /// <param name="insertBelow">Specifies whether the caption is inserted below or above the selection.</param>
        void InsertCaption(CaptionDefinition definition, string caption, bool includeLabel, bool insertBelow);

        /// <summary>
        /// Updates all caption SEQ field templates to be of provided caption definition.
        /// </summary>
        /// <param name="captionDefinition">The new definition to be used.</param>
        void UpdateAllCaptions(CaptionDefinition captionDefinition);

        /// <summary>
        /// Inserts field reference to the specified bookmark. If the bookmark is not found in the document bookmarks and empty string field result is inserted.
        /// </summary>
        /// <param name="bookmarkName">Specifies the bookmark to insert reference to.</param>
        /// <param name="contentType">Specifies the type of content to be displayed from the reference.</param>
        /// <param name="insertAsHyperlink">Specifies whether to insert hyperlink referencing the target bookmark.</param>
        void InsertCrossReferenceToBookmark(string bookmarkName, ReferenceContentType contentType, bool insertAsHyperlink);

        /// <summary>
        /// Inserts field reference to the specified caption paragraph.
        /// </summary>
        /// <param name="captionParagraph">Specifies the caption paragraph in the document.</param>
        /// <param name="contentType">Specifies the type of content to be displayed from the reference.</param>
        /// <param name="insertAsHyperlink">Specifies whether to insert hyperlink referencing the target bookmark.</param>
        void InsertCrossReferenceToCaption(Paragraph captionParagraph, ReferenceContentType contentType, bool insertAsHyperlink);

        /// <summary>
        /// Inserts field reference to the specified heading paragraph.
        /// </summary>
        /// <param name="headingParagraph">Specifies the heading paragraph in the document.</param>
        /// <param name="contentType">Specifies the type of content to be displayed from the reference.</param>
        /// <param name="insertAsHyperlink">Specifies whether to insert hyperlink referencing the target bookmark.</param>
        void InsertCrossReferenceToHeading(Paragraph headingParagraph, ReferenceContentType contentType, bool insertAsHyperlink);

        /// <summary>
        /// Accepts the specified <see cref="Revision"/>
        /// </summary>
        /// <param name="revision">The revision to accept</param>
        void AcceptRevision(Revision revision);

        /// <summary>
        /// Rejects the specified <see cref="Revision"/>
        /// </summary>
        void RejectRevision(Revision revision);

        /// <summary>
        /// Accepts all revisions in the document.
        /// </summary>
        void AcceptAllRevisions();

        /// <summary>
        /// Rejects all revisions in the document.
        /// </summary>
        void RejectAllRevisions();

        /// <summary>
        /// Changes display mode of all fields inside field with given start. DisplayMode property is ignored for nested fields.
        /// </summary>
        /// <param name="fieldStart">The start of the field.</param>
        /// <param name="displayMode">New display mode that should be applied</param>
        void ChangeFieldDisplayMode(FieldRangeStart fieldStart, FieldDisplayMode displayMode);
        /// <summary>
        /// Applies one display mode to every field in the document, unlike the per-field overload
        /// above.
        /// </summary>
        void ChangeAllFieldsDisplayMode(FieldDisplayMode displayMode);
        /// <summary>
        /// Switches the given field between showing its code and its result.
        /// </summary>
        void ToggleFieldCodes(FieldRangeStart fieldStart);

        /// <summary>
        /// Changes the style used when displaying Bibliographic References
        /// </summary>
        /// <param name="style">The style to be used</param>
        void ChangeBibliographicStyle(BibliographicReferenceStyleBase style);

        /// <summary>
        /// Inserts the specified <see cref="Field"/> as the last element in the current selection. 
        /// If the selection is empty the field is being inserted where the caret is currently positioned.
        /// The field is inserted using the <see cref="FieldDisplayMode.Result"/> display mode.
        /// </summary>
        /// <returns>True if the field was successfully inserted in the document, false otherwise.</returns>
        bool InsertField(Field field);

        /// <summary>
        /// Inserts the specified <see cref="Field"/> as the last element in the current selection. 
        /// If the selection is empty the field is being inserted where the caret is currently positioned.
        /// </summary>
        /// <param name="displayMode">The display mode of the field.</param>
        /// <returns>True if the field was successfully inserted in the document, false otherwise.</returns>
        bool InsertField(Field field, FieldDisplayMode displayMode);

        /// <summary>
        /// Updates the document field with the specified field range start.
        /// </summary>
        void UpdateField(FieldRangeStart fieldStart);

        /// <summary>
        /// Updates all fields in the document.
        /// </summary>
        void UpdateAllFields();
        /// <summary>
        /// Updates every field and then shows all of them in the given display mode.
        /// </summary>
        void UpdateAllFields(FieldDisplayMode displayMode);

        /// <summary>
        /// Inserts the specified text in the current selection, replacing all non-initial white space 
        /// characters with a single space. If the selection is empty, the text is inserted at the caret position.
        /// </summary>
        /// <returns>True if the text was successfully inserted, otherwise false.</returns>
        bool Insert(string text);

        /// <summary>
        /// Inserts a copied fragment at the current selection, keeping the fragment's formatting.
        /// </summary>
        void InsertFragment(DocumentFragment documentFragment);
        /// <summary>
        /// Inserts the fragment at the given position instead of at the selection.
        /// </summary>
        void InsertFragment(DocumentFragment documentFragment, DocumentPosition documentPosition);

        /// <summary>
        /// The extension names the image format of the stream's bytes, so it must match the stream
        /// content.
        /// </summary>
        void InsertImage(System.IO.Stream imageStream, string extension);

        /// <summary>
        /// Inserts one inline element at the current selection.
        /// </summary>
        void InsertInline(Inline inline);
        /// <summary>
        /// Inserts the inline at the given position, not at the caret.
        /// </summary>
        void InsertInline(Inline inline, DocumentPosition documentPosition);
        /// <summary>
        /// Splits the current paragraph at the caret, the same as pressing Enter.
        /// </summary>
        void InsertParagraph();

        /// <summary>
        /// Inserts new line in the body, header or footer
        /// </summary>
        void InsertLine(string text);
        /// <summary>
        /// Breaks the line inside the current paragraph without starting a new paragraph.
        /// </summary>
        void InsertLineBreak();
        /// <summary>
        /// Starts the following content on a new page.
        /// </summary>
        void InsertPageBreak();
        /// <summary>
        /// Starts a new section at the caret; the overload below picks the kind of break.
        /// </summary>
        void InsertSectionBreak();
        void InsertSectionBreak(SectionBreakType type);

        /// <summary>
        /// Clipboard operations act on the current selection.
        /// </summary>
        void Copy();
        void Cut();
        void Paste();

        /// <summary>
        /// Moves or copies the selected content to the position; deleteSelection decides whether
        /// the source text is removed.
        /// </summary>
        void MoveSelection(DocumentPosition position, bool deleteSelection);

        /// <summary>
        /// Deletes next or previous symbol
        /// </summary>
        /// <returns>True, if a symbols was deleted / False, if nothing is left</returns>
        bool Delete(bool deletePrevious);

        /// <summary>
        /// Sets a free-form tag string on the element; the tag does not change layout.
        /// </summary>
        void ChangeDocumentElementTag(DocumentElement element, string tag);

        /// <summary>
        /// Applies a named style to the selection; the overload can use the style's linked style
        /// instead.
        /// </summary>
        void ChangeStyleName(string styleName);
        void ChangeStyleName(string styleName, bool useLinkedStyle);
        /// <summary>
        /// Raises or lowers the selected text, as for superscript and subscript.
        /// </summary>
        void ChangeBaselineAlignment(BaselineAlignment baselineAlignment);
        void ChangeFontFamily(FontFamily fontFamily);
        void ChangeFontSize(double fontSize);
        /// <summary>
        /// Both font-size steps act on the selection, or on the typing position when nothing is
        /// selected.
        /// </summary>
        void DecrementFontSize();
        void IncrementFontSize();

        /// <summary>
        /// Changes the inline styles applied to the inline elements in the current selection.
        /// </summary>
        /// <remarks>
        /// <para>If the selection is empty, the styles apply to the typing position.</para>
        /// </remarks>
        void ChangeSpanStyle(StyleDefinition styleInfo);
        /// <summary>
        /// Sets the text color of the selection.
        /// </summary>
        void ChangeForeColor(Color color);

        /// <summary>
        /// Changes the <see cref="Color"/> that's used to draw text highlighting.
        /// </summary>
        void ChangeHighlightColor(Color color);
        /// <summary>
        /// The underline color is kept apart from the text fore color.
        /// </summary>
        void ChangeUnderlineColor(Color color);
        /// <summary>
        /// The provider decides how the underline is drawn, for example its line shape.
        /// </summary>
        void ChangeUnderlineDecoration(IUnderlineUIDecorationProvider decoration);
        /// <summary>
        /// Toggle methods flip the current state, while the Change methods below them set it
        /// explicitly.
        /// </summary>
        void ToggleBold();
        void ChangeFontWeight(FontWeight fontWeight);
        void ToggleItalic();
        void ChangeFontStyle(FontStyle fontStyle);
        void ToggleStrikethrough();
        void ChangeStrikethrough(bool isStrikethrough);
        /// <summary>
        /// Clears character formatting only; ClearAllFormatting further down clears all formatting.
        /// </summary>
        void ClearFormatting();

        /// <summary>
        /// Changes the current ImageInline element in the selection with RotateAngle equal to angle.
        /// </summary>
        void ChangeImageRotateAngle(ImageInline image, double angle);

        /// <summary>
        /// Changes the current ImageInline element in the selection with Height and Width equal to size.
        /// </summary>
        void ChangeImageSize(ImageInline image, Size size);

        /// <summary>
        /// Changes the formatting applied to the paragraphs in the current selection.
        /// </summary>
        /// <remarks>
        /// <para>If the selection is empty, the formatting applies to the typing position.</para>
        /// </remarks>
        void ChangeParagraphStyle(StyleDefinition styleInfo);
        /// <summary>
        /// Applies the list style to the paragraphs in the selection, turning them into list items.
        /// </summary>
        void ChangeParagraphListStyle(ListStyle style);

        void ChangeParagraphTextAlignment(RadTextAlignment alignment);
        void ChangeParagraphBackground(Color color);
        void ChangeParagraphFlowDirection(FlowDirection flowDirection);

        /// <summary>
        /// The meaning of the value depends on LineSpacingType: Auto scales the line height,
        /// AtLeast sets a minimum, Exact sets a fixed height.
        /// </summary>
        void ChangeParagraphLineSpacing(double lineSpacing);
        void ChangeParagraphLineSpacing(double lineSpacing, LineSpacingType lineSpacingType);

        /// <summary>
        /// Changes only how the existing spacing value is read; the value itself is kept.
        /// </summary>
        void ChangeParagraphLineSpacingType(LineSpacingType lineSpacingType);
        void ChangeParagraphLeftIndent(double leftIndent);
        void ChangeParagraphRightIndent(double rightIndent);
        void ChangeParagraphFirstLineIndent(double firstLineIndent);

        /// <summary>
        /// Moves the left indent by one fixed step in either direction.
        /// </summary>
        void IncrementParagraphLeftIndent();
        void DecrementParagraphLeftIndent();

        void ChangeParagraphSpacingBefore(double spacingBefore);
        /// <summary>
        /// When automatic spacing is on, the manual spacing value set by the matching method is not
        /// used.
        /// </summary>
        void ChangeParagraphAutomaticSpacingBefore(bool value);
        void ChangeParagraphSpacingAfter(double spacingAfter);
        void ChangeParagraphAutomaticSpacingAfter(bool value);
        /// <summary>
        /// The list level is a zero-based nesting depth within the paragraph's list.
        /// </summary>
        void ChangeParagraphListLevel(int listLevel);
        /// <summary>
        /// Turns the document's line-breaking rules on or off for the selected paragraphs.
        /// </summary>
        void ChangeParagraphIsLineBreakingRuleEnabled(bool value);

        /// <summary>
        /// Swaps one existing tab stop for another in a single step.
        /// </summary>
        void ReplaceTabStop(TabStop oldTabStop, TabStop tabStop);
        void AddTabStop(TabStop tabStop);
        void AddTabStopRange(IEnumerable<TabStop> tabStops);
        void RemoveTabStop(TabStop tabStop);
        void RemoveTabStopRange(IEnumerable<TabStop> tabStops);
        void ClearTabStops();

        /// <summary>
        /// Clears both character and paragraph formatting from the selection.
        /// </summary>
        void ClearAllFormatting();

        /// <summary>
        /// Creates an empty table with the given number of rows and columns at the caret.
        /// </summary>
        void InsertTable(int rows, int columns);
        void InsertTable(Table table);

        /// <summary>
        /// Deletes the table that holds the caret; the overload deletes the table passed in.
        /// </summary>
        void DeleteTable();
        void DeleteTable(Table table);


        /// <summary>
        /// Deletes the given row; the overload without a parameter deletes the row at the caret.
        /// </summary>
        void DeleteTableRow(TableRow row);


        /// <summary>
        /// Adds a column next to the current cell; the two variants below choose the side.
        /// </summary>
        void InsertTableColumn();
        void InsertTableColumnToTheLeft();
        void InsertTableColumnToTheRight();
        void DeleteTableColumn();

        /// <summary>
        /// columnIndex is a zero-based index into the table's columns.
        /// </summary>
        void ResizeTableColumn(Table table, int columnIndex, double columnNewWidth);


        /// <summary>
        /// Change width of Grid tag from Table's TableGridDefinition.
        /// </summary>
        void ChangeTableGridColumnWidth(Table table, int gridColumnIndex, TableWidthUnit width);

        /// <summary>
        /// Adds a row to the table that holds the caret.
        /// </summary>
        void InsertTableRow();

        /// <summary>
        /// Inserts a new row above where the cursor is placed. This command works only if there is selection or the caret is
        /// in one of the table cells.
        /// </summary>
        void InsertTableRowAbove();

        /// <summary>
        /// Inserts a new row below where the cursor is placed. This command works only if there is selection or the caret is
        /// in one of the table cells.
        /// </summary>
        void InsertTableRowBelow();

        /// <summary>
        /// Changes the height of a table row. Plase note: this method's behavior is different from the Height property of TableRow - 
        /// Height property is layout affecting and uses auto layouting when given value is bigger than the actual content of the row.
        /// </summary>
        void ChangeTableRowHeight(TableRow row, double rowHeight);
        /// <summary>
        /// Deletes the row that holds the caret or selection.
        /// </summary>
        void DeleteTableRow();
        void ChangeTableBorders(TableBorders border);
        void ChangeTableCellBackground(Color color);
        /// <summary>
        /// Applies one border to every side of the selected cells; the overload sets each side
        /// separately.
        /// </summary>
        void ChangeTableCellBorders(Border border);
        void ChangeTableCellBorders(TableCellBorders tableCellBorders);
        /// <summary>
        /// Sets horizontal and vertical alignment together; the two methods below set only one of
        /// them.
        /// </summary>
        void ChangeTableCellContentAlignment(RadTextAlignment textAlignment, RadVerticalAlignment verticalAlignment);
        void ChangeTableCellVerticalContentAlignment(RadVerticalAlignment verticalAlignment);
        void ChangeTableCellHorizontalContentAlignment(RadTextAlignment textAlignment);
        /// <summary>
        /// Padding for the selected cells only; ChangeTableDefaultCellPadding sets the table-wide
        /// default.
        /// </summary>
        void ChangeTableCellPadding(Padding padding);
        void ChangeTableCellSpacing(double cellSpacing);
        /// <summary>
        /// AutoFit lets column widths follow the content, while Fixed keeps the set widths.
        /// </summary>
        void ChangeTableLayoutMode(Table table, TableLayoutMode tableLayoutMode);
        void ChangeTableDefaultCellPadding(Padding padding);
        void ChangeTableFlowDirection(FlowDirection flowDirection);
        void ChangeTableIndent(double indent);
        void ChangeTableHorizontalAlignment(RadHorizontalAlignment alignment);
        void ChangeTablePreferredWidth(TableWidthUnit tableWidth);
        void ChangeTableLook(TableLook tableLook);
        /// <summary>
        /// Merging needs a rectangular block of selected cells.
        /// </summary>
        void MergeTableCells();
        void UnmergeTableCells();

        /// <summary>
        /// Restarts the numbering of the selected list. Note that this method will not work in readonly documents.
        /// </summary>
        bool RestartListNumbering();

        /// <summary>
        /// Continues the numbering of the selected list. Note that this method will not work in readonly documents.
        /// </summary>
        bool ContinueListNumbering();
        /// <summary>
        /// Sets where the list numbering of the selected list continues from.
        /// </summary>
        bool SetListNumbering(int numbersToSkip);

        /// <summary>
        /// Mail-merge preview methods return false when they cannot move to the requested record.
        /// </summary>
        bool PreviewFirstMailMergeDataRecord();

        bool PreviewLastMailMergeDataRecord();

        /// <summary>
        /// index selects the mail-merge data record to preview.
        /// </summary>
        bool PreviewMailMergeDataRecordAtIndex(int index);

        bool PreviewPreviousMailMergeDataRecord();

        bool PreviewNextMailMergeDataRecord();

        /// <summary>
        /// Returns a separate document merged with the current record only.
        /// </summary>
        RadDocument MailMergeCurrentRecord();

        /// <summary>
        /// Returns a new document made from all records; the flag starts each record on a new page.
        /// </summary>
        RadDocument MailMerge(bool startEachRecordOnNewPage);

        /// <summary>
        /// Undoes the last executed action on the <see cref="Document"/> on which this editor is working.
        /// </summary>
        void Undo();

        /// <summary>
        /// Redoes the last undone action on the <see cref="Document"/> on which this editor is working.
        /// </summary>
        void Redo();

        /// <summary>
        /// Begins a new undo group.
        /// </summary>
        void BeginUndoGroup();

        /// <summary>
        /// Ends the last started undo group. If a name is provided, it is set to reflect the content of the group.
        /// </summary>
        void EndUndoGroup();

        /// <summary>
        /// Ends the last started undo group and sets a name to reflect the content of the group.
        /// </summary>
        /// <param name="groupDisplayText">Custom name for the undo group.</param>
        void EndUndoGroup(string groupDisplayText);

        /// <summary>
        /// Cancels the last initiated undo group and discards all actions (pending and committed) that have been performed between its beginning and cancellation. No action can be undone to this point.
        /// </summary>
        void CancelUndoGroup();

        /// <summary>
        /// Sets the margin the section actually uses on the page, separate from
        /// ChangeSectionPageMargin below.
        /// </summary>
        void ChangeSectionActualPageMargin(Padding sectionMargin);
        void ChangeSectionPageMargin(Padding sectionMargin);
        /// <summary>
        /// Changing the orientation swaps the page width and height.
        /// </summary>
        void ChangeSectionPageOrientation(PageOrientation sectionPageOrientation);
        /// <summary>
        /// Size is the page size of the section that holds the caret.
        /// </summary>
        void ChangeSectionPageSize(Size size);

        /// <summary>
        /// Changes the distance measured in twips from the top of the physical page in
        /// which header content will be rendered to the top of the extents of the header
        /// content.
        /// </summary>
        /// <param name="sectionHeaderTopMargin">The distance in twips from the top of the
        /// physical page to the top of the extents of the header content. The minimum is 0.
        /// The maximum is the greater of the footer's bottom margin and (the top margin-Default tab stop size).</param>
        void ChangeSectionHeaderTopMargin(int sectionHeaderTopMargin);

        /// <summary>
        /// Changes the distance, measured in twips, between the bottom of the physical page and the bottom extent of the document's footer content.
        /// </summary>
        /// <param name="sectionFooterBottomMargin">The distance in twips from the bottom of the
        /// physical page to the bottom of the extents of the footer content. The minimum is 0.
        /// The maximum value is the greater of the header's top margin or (the bottom 
        /// margin-Default tab stop size).</param>
        void ChangeSectionFooterBottomMargin(int sectionFooterBottomMargin);

        /// <summary>
        /// When true, the first page of the section gets its own header and footer.
        /// </summary>
        void ChangeDifferentFirstPageHeaderFooter(bool value);

        /// <summary>
        /// Sets the <see cref="ListNumberingFormat"/> for the footnotes in the current section. This property
        /// has effect only if all footnotes in the current section have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual format for a single note, use the <see cref="Note.CustomNumberingFormat"/> property.
        /// </summary>
        void ChangeSectionFootnotesNumberingFormat(ListNumberingFormat listNumberingFormat);

        /// <summary>
        /// Sets the first number to be used for the footnotes in the current section. This property
        /// has effect only if all footnotes in the current section have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual first number for a single note, use the <see cref="Note.CustomNumberingFirstNumber"/> property.
        /// </summary>
        void ChangeSectionFootnotesFirstNumber(int firstNumber);

        /// <summary>
        /// Sets the <see cref="NumberingRestartType"/> for the footnotes in the current section. This property
        /// has effect only if all footnotes in the current section have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual restart type for a single note, use the <see cref="Note.CustomNumberingRestartType"/> property.
        /// </summary>
        void ChangeSectionFootnotesNumberingRestartType(NumberingRestartType numberingRestartType);

        /// <summary>
        /// Sets the <see cref="ListNumberingFormat"/> for the endnotes in the current section. This property
        /// has effect only if all endnotes in the current section have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual format for a single note, use the <see cref="Note.CustomNumberingFormat"/> property.
        /// </summary>
        void ChangeSectionEndnotesNumberingFormat(ListNumberingFormat listNumberingFormat);

        /// <summary>
        /// Sets the first number to be used for the endnotes in the current section. This property
        /// has effect only if all endnotes in the current section have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual first number for a single note, use the <see cref="Note.CustomNumberingFirstNumber"/> property.
        /// </summary>
        void ChangeSectionEndnotesFirstNumber(int firstNumber);

        /// <summary>
        /// Sets the <see cref="NumberingRestartType"/> for the endnotes in the current section. This property
        /// has effect only if all endnotes in the current section have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual restart type for a single note, use the <see cref="Note.CustomNumberingRestartType"/> property.
        /// </summary>
        void ChangeSectionEndnotesNumberingRestartType(NumberingRestartType numberingRestartType);

        /// <summary>
        /// When set, it is used as the start number for the first page in the section.
        /// If the value is null the continuous numbering from the previous section is used.
        /// </summary>
        void ChangeSectionFirstPageNumber(int? firstPageNumber);

        /// <summary>
        /// Creates a watermark from one of the predefined texts, either rotated or level.
        /// </summary>
        void SetWatermark(PredefinedWatermarkType predefinedType);

        /// <summary>
        /// Sets the document watermark.
        /// </summary>
        void SetWatermark(DocumentWatermarkSettings watermarkSettings);

        /// <summary>
        /// headerType chooses which header of the section is replaced, such as the first-page or
        /// even-page header.
        /// </summary>
        void ChangeSectionHeader(Section section, HeaderFooterType headerType, Header header);
        void ChangeSectionFooter(Section section, HeaderFooterType footerType, Footer footer);

        /// <summary>
        /// When linked, the section reuses the previous section's header instead of its own.
        /// </summary>
        void ChangeSectionHeaderLinkToPrevious(Section section, HeaderFooterType headerType, bool value);
        void ChangeSectionFooterLinkToPrevious(Section section, HeaderFooterType footerType, bool value);

        /// <summary>
        /// When true, odd and even pages get separate headers and footers.
        /// </summary>
        void ChangeDifferentOddAndEvenPagesHeaderFooter(bool value);

        /// <summary>
        /// Sets the <see cref="ListNumberingFormat"/> for the footnotes in the current document. This property
        /// has effect only if the current section and all footnotes in the current document have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual format for a single note, use the <see cref="Note.CustomNumberingFormat"/> property.
        /// If you want to set individual format for a single section, use the <see cref="Section.FootnotesNumberingFormat"/> property.
        /// </summary>
        void ChangeDocumentFootnotesNumberingFormat(ListNumberingFormat listNumberingFormat);

        /// <summary>
        /// Sets the first number to be used for the footnotes in the current document. This property
        /// has effect only if the current section and all footnotes in the current document have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual first number for a single note, use the <see cref="Note.CustomNumberingFirstNumber"/> property.
        /// If you want to set individual first number for a single section, use the <see cref="Section.FootnotesFirstNumber"/> property.
        /// </summary>
        void ChangeDocumentFootnotesFirstNumber(int firstNumber);

        /// <summary>
        /// Sets the <see cref="NumberingRestartType"/> for the footnotes in the current document. This property
        /// has effect only if the current sectionand all footnotes in the current document have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual restart type for a single note, use the <see cref="Note.CustomNumberingRestartType"/> property.
        /// If you want to set individual restart type for a single section, use the <see cref="Section.FootnotesNumberingRestartType"/> property.
        /// </summary>
        void ChangeDocumentFootnotesNumberingRestartType(NumberingRestartType numberingRestartType);

        /// <summary>
        /// Sets where all footnotes are displayed in the document - at the bottom of the page or immediately beneath the text.
        /// </summary>
        void ChangeDocumentFootnotesPosition(FootnotesPosition footnotesPosition);

        /// <summary>
        /// Sets the <see cref="ListNumberingFormat"/> for the endnotes in the current document. This property
        /// has effect only if the current section and all endnotes in the current document have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual format for a single note, use the <see cref="Note.CustomNumberingFormat"/> property.
        /// If you want to set individual format for a single section, use the <see cref="Section.EndnotesNumberingFormat"/> property.
        /// </summary>
        void ChangeDocumentEndnotesNumberingFormat(ListNumberingFormat listNumberingFormat);

        /// <summary>
        /// Sets the first number to be used for the endnotes in the current document. This property
        /// has effect only if the current section and all endnotes in the current document have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual first number for a single note, use the <see cref="Note.CustomNumberingFirstNumber"/> property.
        /// If you want to set individual first number for a single section, use the <see cref="Section.EndnotesFirstNumber"/> property.
        /// </summary>
        void ChangeDocumentEndnotesFirstNumber(int firstNumber);

        /// <summary>
        /// Sets the <see cref="NumberingRestartType"/> for the endnotes in the current document. This property
        /// has effect only if the current section and all endnotes in the current document have the <see cref="NumberingType.Custom"/>.
        /// If you want to set individual restart type for a single note, use the <see cref="Note.CustomNumberingRestartType"/> property.
        /// If you want to set individual restart type for a single section, use the <see cref="Section.EndnotesNumberingRestartType"/> property.
        /// </summary>
        void ChangeDocumentEndnotesNumberingRestartType(NumberingRestartType numberingRestartType);

        /// <summary>
        /// Sets where all endnotes are displayed in the document - at the end of the document or at the end of the current section.
        /// </summary>
        void ChangeDocumentEndnotesPosition(EndnotesPosition endnotesPosition);

        /// <summary>
        /// The default tab width is the gap between tab positions where no tab stop is set.
        /// </summary>
        void ChangeDocumentDefaultTabWidth(double tabWidth);

        /// <summary>
        /// Turns on the strict set of line-breaking rules for the whole document.
        /// </summary>
        void ChangeDocumentIsStrictLineBreakingRuleEnabled(bool value);

        /// <summary>
        /// Sets which characters may not start a line.
        /// </summary>
        void ChangeDocumentNoLineBreaksBeforeRule(LineBreakingRule lineBreakingCharacterRule);

        /// <summary>
        /// Sets which characters may not end a line.
        /// </summary>
        void ChangeDocumentNoLineBreaksAfterRule(LineBreakingRule lineBreakingCharacterRule);

        /// <summary>
        /// Chooses the language whose line-breaking character rules apply.
        /// </summary>
        void ChangeDocumentLineBreakingRuleLanguage(LineBreakingRuleLanguage lineBreakingRuleLanguage);

        #region Code Blocks

        /// <summary>
        /// Inserts the code as a formatted block; the settings decide its highlighting and layout.
        /// </summary>
        void InsertCodeBlock(string code, CodeFormattingSettings settings);

        /// <summary>
        /// Removes the code block that begins at the given range start.
        /// </summary>
        void DeleteCodeBlock(CodeAnnotationRangeStart rangeStart);
        #endregion
    }
}
