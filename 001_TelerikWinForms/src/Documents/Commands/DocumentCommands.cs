/*
 * Keeps one shared instance of each editing command that the document model runs, as static
 * read-only fields, so every caller reaches the same object by name. Plain commands are built with
 * parameterless constructors in the static constructor. Property-changing commands are built in
 * field initializers from three arguments: a style property key (or null), a getter lambda and a
 * setter lambda, each bound to one element type such as paragraph, table, row, cell, section,
 * document, image or floating block. Initializers run in textual order before the static
 * constructor body, and all of it runs once, when any member is first used.
 */
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Commands.Styles.Sections;
using Telerik.WinForms.Documents.Commands.Styles.TableRows;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Commands.Lists;
using Telerik.WinForms.Documents.Commands.Annotations;
using Telerik.WinForms.Documents.Commands.Annotations.PositionMarkers;
using Telerik.WinForms.Documents.Commands.Annotations.Revisions;
using Telerik.WinForms.Documents.Commands.Styles.Spans;
using Telerik.WinForms.Documents.Commands.Fields;
using Telerik.WinForms.Documents.Commands.Tables;
using Telerik.WinForms.Documents.Commands.Styles;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs.TabStops;
using Telerik.WinForms.Documents.Commands.Styles.Documents;
using Telerik.WinForms.Documents.Commands.Styles.TableCells;
using Telerik.WinForms.Documents.Commands.DocumentLists;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
using Telerik.WinForms.Documents.Commands.HeadersFooters;
using Telerik.WinForms.Documents.Commands.Annotations.Bookmarks;
using Telerik.WinForms.Documents.Commands.Annotations.Comments;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Commands.Styles.Tables;
using Telerik.WinForms.Documents.Model;
namespace Telerik.WinForms.Documents.Commands
{
	/// <summary>
	/// The class has an explicit static constructor, so the runtime runs all of its initialization
	/// exactly once, just before the first access to any member, and makes other threads wait until
	/// it finishes. If any command constructor or initializer throws, type initialization fails
	/// with TypeInitializationException. Every later access to any field then rethrows it, so one
	/// failing constructor makes all of these commands unreachable.
	/// </summary>
	internal static class DocumentCommands
	{
		/// <summary>
		/// Fields without an initializer hold null until the static constructor body assigns them.
		/// Outside code cannot read them before that body finishes. A command constructor that
		/// reads another field of this class during initialization would still see null for any
		/// field that comes later in the assignment list below.
		/// </summary>
		public static readonly SavePositionAndSelectionCommand SavePositionAndSelection;
		/// <summary>
		/// Each field is a single instance that every caller in the process reuses. Anything a
		/// command keeps in its own instance fields is therefore shared by every document that runs
		/// it, not created fresh for each call.
		/// </summary>
		public static readonly UpdateDocumentLayoutCommand UpdateDocumentLayout;
		/// <summary>
		/// The deletion and merge commands below are created with no arguments. Whatever target
		/// they act on must come from the caller at execution time, not from this class.
		/// </summary>
		public static readonly DeleteParagraphCommand DeleteParagraph;
		public static readonly DeleteRangeCommand DeleteRange;
		public static readonly DeleteAnnotationRangeCommand DeleteAnnotationRange;
		public static readonly MergeSectionsCommand MergeSections;
		public static readonly MergeParagraphsCommand MergeParagraphs;
		/// <summary>
		/// Insertion commands for fragments, fields, text, section breaks and IME text are plain
		/// instances. Their only link to the rest of this class is that they live in the same set
		/// of shared singletons.
		/// </summary>
		public static readonly InsertFragmentCommand InsertFragment;
		public static readonly InsertFieldCommand InsertField;
		public static readonly InsertTextCommand InsertText;
		public static readonly InsertSectionBreakCommand InsertSectionBreak;
		public static readonly InsertIMETextCommand InsertIMEText;
		/// <summary>
		/// The table structure commands from here through the column insertions each get their own
		/// instance, even where names suggest close variants such as above or below. A caller must
		/// pick the exact field it needs.
		/// </summary>
		public static readonly InsertParagraphBeforeTableCommand InsertParagraphBeforeTable;
		public static readonly DeleteTableCommand DeleteTable;
		public static readonly DeleteTableRowCommand DeleteTableRow;
		public static readonly DeleteTableColumnCommand DeleteTableColumn;
		public static readonly DeleteTableCellCommand DeleteTableCell;
		public static readonly InsertTableCellCommand InsertTableCell;
		public static readonly InsertTableCommand InsertTable;
		public static readonly InsertTableRowCommand InsertTableRow;
		public static readonly InsertTableRowAboveCommand InsertTableRowAbove;
		public static readonly InsertTableRowBelowCommand InsertTableRowBelow;
		public static readonly InsertTableColumnCommand InsertTableColumn;
		public static readonly InsertTableColumnToTheLeftCommand InsertTableColumnToTheLeft;
		public static readonly InsertTableColumnToTheRightCommand InsertTableColumnToTheRight;
		/// <summary>
		/// Field display mode is covered twice. This command is one field. A separate per-document
		/// simple-property command, ChangeDocumentFieldsDisplayMode, appears further down.
		/// </summary>
		public static readonly ChangeFieldDisplayModeCommand ChangeFieldDisplayMode;
		public static readonly UpdateFieldCommand UpdateField;
		public static readonly InsertAnnotationRangeCommand InsertAnnotationRange;
		/// <summary>
		/// A closed generic type with AnnotationRangeStart as its type argument. SplitRevisionRange
		/// uses the same generic class closed over RevisionRangeStart. In this file the type
		/// argument is the only difference between them, and the two are separate instances of
		/// distinct types.
		/// </summary>
		public static readonly SplitAnnotationRangeCommand<AnnotationRangeStart> SplitAnnotationRange;
		public static readonly InsertHyperlinkCommand InsertHyperlink;
		/// <summary>
		/// Comment and bookmark insert/delete commands come in matching pairs. Each member of a
		/// pair is an independent instance, so changing one does not affect its partner.
		/// </summary>
		public static readonly InsertCommentCommand InsertComment;
		public static readonly DeleteCommentCommand DeleteComment;
		public static readonly DeleteBookmarkCommand DeleteBookmark;
		public static readonly InsertBookmarkCommand InsertBookmark;
		/// <summary>
		/// Revision ranges have four commands, formed from two actions (insert, delete) and two
		/// range kinds (delete-revision, insert-revision). The names nest, so
		/// InsertDeleteRevisionRange inserts a range of the delete-revision kind.
		/// </summary>
		public static readonly InsertDeleteRevisionRangeCommand InsertDeleteRevisionRange;
		public static readonly InsertInsertRevisionRangeCommand InsertInsertRevisionRange;
		public static readonly DeleteDeleteRevisionRangeCommand DeleteDeleteRevisionRange;
		public static readonly DeleteInsertRevisionRangeCommand DeleteInsertRevisionRange;
		public static readonly MergeRevisionRangesCommand MergeRevisionRanges;
		/// <summary>
		/// Revision info has separate change and clear commands for paragraphs and for table rows.
		/// Span and general element formatting revisions each get a single command.
		/// </summary>
		public static readonly ChangeParagraphRevisionInfoCommand ChangeParagraphRevisionInfo;
		public static readonly ClearParagraphRevisionInfoCommand ClearParagraphRevisionInfo;
		public static readonly ChangeTableRowRevisionInfoCommand ChangeTableRowRevisionInfo;
		public static readonly ClearTableRowRevisionInfoCommand ClearTableRowRevisionInfo;
		public static readonly SpanFormattingRevisionCommand SpanFormattingRevision;
		public static readonly DocumentElementFormattingRevisionCommand DocumentElementFormattingRevision;
		public static readonly SplitAnnotationRangeCommand<RevisionRangeStart> SplitRevisionRange;
		/// <summary>
		/// Position markers have an insert and a delete command, both created with no arguments in
		/// the static constructor.
		/// </summary>
		public static readonly InsertPositionMarkerCommand InsertPositionMarker;
		public static readonly DeletePositionMarkerCommand DeletePositionMarker;
		/// <summary>
		/// The span formatting commands have their own concrete classes. Unlike the paragraph and
		/// table properties below, they receive no key or accessor lambdas here.
		/// </summary>
		public static readonly ChangeSpanStyleNameCommand ChangeSpanStyleName;
		public static readonly ClearSpanFormattingCommand ClearSpanFormatting;
		public static readonly ChangeSpanBaselineAlignmentCommand ChangeSpanBaselineAlignment;
		public static readonly ChangeSpanFontFamilyCommand ChangeSpanFontFamily;
		public static readonly ChangeSpanFontSizeCommand ChangeSpanFontSize;
		public static readonly ChangeSpanFontStyleCommand ChangeSpanFontStyle;
		public static readonly ChangeSpanFontWeightCommand ChangeSpanFontWeight;
		public static readonly ChangeSpanStrikethroughCommand ChangeSpanStrikethrough;
		public static readonly ChangeSpanForeColorCommand ChangeSpanForeColor;
		public static readonly ChangeSpanHighlightColorCommand ChangeSpanHighlightColor;
		public static readonly ChangeSpanUnderlineColorCommand ChangeSpanUnderlineColor;
		public static readonly ChangeSpanUnderlineDecorationCommand ChangeSpanUnderlineDecoration;
		/// <summary>
		/// The incremental font size command is separate from ChangeSpanFontSize. Any step or
		/// direction must come from the caller, because nothing is configured here.
		/// </summary>
		public static readonly IncrementalChangeSpanFontSizeCommand IncrementalChangeSpanFontSize;
		public static readonly ApplySpanStyleCommand ApplySpanStyle;
		public static readonly ChangeParagraphStyleNameCommand ChangeParagraphStyleName;
		/// <summary>
		/// This is the first field with an initializer, so it runs before the static constructor
		/// body even though it is declared after fields that body assigns. Here the key is
		/// Paragraph.BackgroundProperty, the getter p =&gt; p.Background reads the current value,
		/// and the setter (p, v) =&gt; p.Background = v writes the new one. The type argument fixes
		/// the value type: passing anything other than the UI Color type does not compile.
		/// </summary>
		public static readonly ChangeParagraphStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Color> ChangeParagraphBackground = new ChangeParagraphStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Color>(Paragraph.BackgroundProperty, p => p.Background, (p, v) => p.Background = v);
		public static readonly ChangeParagraphStylePropertyCommand<double> ChangeParagraphFirstLineIndent = new ChangeParagraphStylePropertyCommand<double>(Paragraph.FirstLineIndentProperty, p => p.FirstLineIndent, (p, v) => p.FirstLineIndent = v);
		/// <summary>
		/// The UI Color, FlowDirection and Size types are written with fully qualified names
		/// because the usings at the top of the file do not import their namespace.
		/// </summary>
		public static readonly ChangeParagraphStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.FlowDirection> ChangeParagraphFlowDirection = new ChangeParagraphStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.FlowDirection>(Paragraph.FlowDirectionProperty, p => p.FlowDirection, (p, v) => p.FlowDirection = v);
		/// <summary>
		/// Line spacing is split into a numeric value (a double) and a separate LineSpacingType
		/// command. Each command writes only its own property, so changing both takes two
		/// executions.
		/// </summary>
		public static readonly ChangeParagraphStylePropertyCommand<double> ChangeParagraphLineSpacing = new ChangeParagraphStylePropertyCommand<double>(Paragraph.LineSpacingProperty, p => p.LineSpacing, (p, v) => p.LineSpacing = v);
		public static readonly ChangeParagraphStylePropertyCommand<LineSpacingType> ChangeParagraphLineSpacingType = new ChangeParagraphStylePropertyCommand<LineSpacingType>(Paragraph.LineSpacingTypeProperty, p => p.LineSpacingType, (p, v) => p.LineSpacingType = v);
		public static readonly ChangeParagraphStylePropertyCommand<double> ChangeParagraphRightIndent = new ChangeParagraphStylePropertyCommand<double>(Paragraph.RightIndentProperty, p => p.RightIndent, (p, v) => p.RightIndent = v);
		public static readonly ChangeParagraphStylePropertyCommand<double> ChangeParagraphLeftIndent = new ChangeParagraphStylePropertyCommand<double>(Paragraph.LeftIndentProperty, p => p.LeftIndent, (p, v) => p.LeftIndent = v);
		public static readonly ChangeParagraphStylePropertyCommand<double> ChangeParagraphSpacingAfter = new ChangeParagraphStylePropertyCommand<double>(Paragraph.SpacingAfterProperty, p => p.SpacingAfter, (p, v) => p.SpacingAfter = v);
		/// <summary>
		/// The automatic spacing flags are independent bool commands next to the numeric
		/// SpacingAfter and SpacingBefore commands. Setting a flag does not touch the numeric
		/// spacing value, and setting the value does not touch the flag.
		/// </summary>
		public static readonly ChangeParagraphStylePropertyCommand<bool> ChangeParagraphAutomaticSpacingAfter = new ChangeParagraphStylePropertyCommand<bool>(Paragraph.AutomaticSpacingAfterProperty, p => p.AutomaticSpacingAfter, (p, v) => p.AutomaticSpacingAfter = v);
		public static readonly ChangeParagraphStylePropertyCommand<double> ChangeParagraphSpacingBefore = new ChangeParagraphStylePropertyCommand<double>(Paragraph.SpacingBeforeProperty, p => p.SpacingBefore, (p, v) => p.SpacingBefore = v);
		public static readonly ChangeParagraphStylePropertyCommand<bool> ChangeParagraphAutomaticSpacingBefore = new ChangeParagraphStylePropertyCommand<bool>(Paragraph.AutomaticSpacingBeforeProperty, p => p.AutomaticSpacingBefore, (p, v) => p.AutomaticSpacingBefore = v);
		public static readonly ChangeParagraphStylePropertyCommand<RadTextAlignment> ChangeParagraphTextAlignment = new ChangeParagraphStylePropertyCommand<RadTextAlignment>(Paragraph.TextAlignmentProperty, p => p.TextAlignment, (p, v) => p.TextAlignment = v);
		public static readonly ChangeParagraphStylePropertyCommand<bool> ChangeParagraphIsLineBreakingRuleEnabled = new ChangeParagraphStylePropertyCommand<bool>(Paragraph.IsLineBreakingRuleEnabledProperty, p => p.IsLineBreakingRuleEnabled, (p, v) => p.IsLineBreakingRuleEnabled = v);
		/// <summary>
		/// The list, indent-clearing, formatting-clearing, style-saving and tab stop commands for
		/// paragraphs have dedicated classes and are assigned in the static constructor, not built
		/// from lambdas.
		/// </summary>
		public static readonly ChangeParagraphListLevelCommand ChangeParagraphListLevel;
		public static readonly ChangeParagraphListStyleCommand ChangeParagraphListStyle;
		public static readonly ClearParagraphLeftIndentPropertyCommand ClearParagraphLeftIndentProperty;
		public static readonly ClearParagraphFormattingCommand ClearParagraphFormatting;
		public static readonly SaveParagraphStyleCommand SaveParagraphStyle;
		public static readonly AddParagraphTabStopRangeCommand AddParagraphTabStopRange;
		public static readonly ClearParagraphTabStopsCommand ClearParagraphTabStops;
		public static readonly RemoveParagraphTabStopsCommand RemoveParagraphTabStops;
		/// <summary>
		/// Unlike its neighbors, this command passes null instead of a property key, while its
		/// getter and setter still read and write StyleName. Anything the command does with the key
		/// is skipped or handled differently inside its own class for this field.
		/// </summary>
		public static readonly ChangeTableStylePropertyCommand<string> ChangeTableStyleName = new ChangeTableStylePropertyCommand<string>(null, t => t.StyleName, (t, v) => t.StyleName = v);
		/// <summary>
		/// The remaining table commands follow the paragraph pattern. Each pairs a Table property
		/// key with a getter and setter on the same Table property. For example,
		/// ChangeTableCellSpacing reads t.CellSpacing and writes t.CellSpacing = v, using doubles.
		/// </summary>
		public static readonly ChangeTableStylePropertyCommand<TableBorders> ChangeTableBorders = new ChangeTableStylePropertyCommand<TableBorders>(Table.BordersProperty, t => t.Borders, (t, v) => t.Borders = v);
		public static readonly ChangeTableStylePropertyCommand<Padding> ChangeTableDefaultCellPadding = new ChangeTableStylePropertyCommand<Padding>(Table.CellPaddingProperty, t => t.CellPadding, (t, v) => t.CellPadding = v);
		public static readonly ChangeTableStylePropertyCommand<double> ChangeTableCellSpacing = new ChangeTableStylePropertyCommand<double>(Table.CellSpacingProperty, t => t.CellSpacing, (t, v) => t.CellSpacing = v);
		public static readonly ChangeTableStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Color> ChangeTableBackground = new ChangeTableStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Color>(Table.BackgroundProperty, t => t.Background, (t, v) => t.Background = v);
		public static readonly ChangeTableStylePropertyCommand<double> ChangeTableTableIndent = new ChangeTableStylePropertyCommand<double>(Table.TableIndentProperty, t => t.TableIndent, (t, v) => t.TableIndent = v);
		public static readonly ChangeTableStylePropertyCommand<RadHorizontalAlignment> ChangeTableHorizontalAlignment = new ChangeTableStylePropertyCommand<RadHorizontalAlignment>(Table.HorizontalAlignmentProperty, t => t.HorizontalAlignment, (t, v) => t.HorizontalAlignment = v);
		public static readonly ChangeTableStylePropertyCommand<TableLayoutMode> ChangeTableLayoutMode = new ChangeTableStylePropertyCommand<TableLayoutMode>(Table.LayoutModeProperty, t => t.LayoutMode, (t, v) => t.LayoutMode = v);
		public static readonly ChangeTableStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.FlowDirection> ChangeTableFlowDirection = new ChangeTableStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.FlowDirection>(Table.FlowDirectionProperty, t => t.FlowDirection, (t, v) => t.FlowDirection = v);
		public static readonly ChangeTableStylePropertyCommand<TableWidthUnit> ChangeTablePreferredWidth = new ChangeTableStylePropertyCommand<TableWidthUnit>(Table.PreferredWidthProperty, t => t.PreferredWidth, (t, v) => t.PreferredWidth = v);
		public static readonly ChangeTableStylePropertyCommand<TableLook> ChangeTableTableLook = new ChangeTableStylePropertyCommand<TableLook>(Table.TableLookProperty, t => t.TableLook, (t, v) => t.TableLook = v);
		/// <summary>
		/// Row height is the only row property built here. It uses the row variant of the pattern
		/// with TableRow.HeightProperty and a double value.
		/// </summary>
		public static readonly ChangeTableRowStylePropertyCommand<double> ChangeTableRowHeight = new ChangeTableRowStylePropertyCommand<double>(TableRow.HeightProperty, r => r.Height, (r, v) => r.Height = v);
		/// <summary>
		/// Grid column width is a dedicated class, not a lambda-built command, so it is assigned in
		/// the static constructor.
		/// </summary>
		public static readonly ChangeTableGridColumnWidthCommand ChangeTableGridColumnWidth;
		/// <summary>
		/// The cell commands use the TableCell variant of the pattern. The lambda parameter name r
		/// is only a name; it refers to the cell.
		/// </summary>
		public static readonly ChangeTableCellStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Color> ChangeTableCellBackground = new ChangeTableCellStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Color>(TableCell.BackgroundProperty, r => r.Background, (r, v) => r.Background = v);
		public static readonly ChangeTableCellStylePropertyCommand<TableCellBorders> ChangeTableCellBorders = new ChangeTableCellStylePropertyCommand<TableCellBorders>(TableCell.BordersProperty, r => r.Borders, (r, v) => r.Borders = v);
		public static readonly ChangeTableCellStylePropertyCommand<Padding> ChangeTableCellPadding = new ChangeTableCellStylePropertyCommand<Padding>(TableCell.PaddingProperty, r => r.Padding, (r, v) => r.Padding = v);
		public static readonly ChangeTableCellStylePropertyCommand<RadTextAlignment> ChangeTableCellTextAlignment = new ChangeTableCellStylePropertyCommand<RadTextAlignment>(TableCell.TextAlignmentProperty, r => r.TextAlignment, (r, v) => r.TextAlignment = v);
		public static readonly ChangeTableCellStylePropertyCommand<RadVerticalAlignment> ChangeTableCellVerticalAlignment = new ChangeTableCellStylePropertyCommand<RadVerticalAlignment>(TableCell.VerticalAlignmentProperty, r => r.VerticalAlignment, (r, v) => r.VerticalAlignment = v);
		/// <summary>
		/// Clearing selected cell borders is a dedicated command that is separate from
		/// ChangeTableCellBorders above.
		/// </summary>
		public static readonly ClearSelectedTableCellsBordersCommand ClearSelectedTableCellsBorders;
		/// <summary>
		/// The section commands use the Section variant of the pattern. Page size is typed as the
		/// UI Size type, and margins use Padding.
		/// </summary>
		public static readonly ChangeSectionStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Size> ChangeSectionPageSize = new ChangeSectionStylePropertyCommand<Telerik.WinControls.RichTextEditor.UI.Size>(Section.PageSizeProperty, s => s.PageSize, (s, v) => s.PageSize = v);
		public static readonly ChangeSectionStylePropertyCommand<Padding> ChangeSectionPageMargin = new ChangeSectionStylePropertyCommand<Padding>(Section.PageMarginProperty, s => s.PageMargin, (s, v) => s.PageMargin = v);
		/// <summary>
		/// This command uses the same Section.PageMarginProperty key as ChangeSectionPageMargin
		/// just above. The two differ only in their accessors: this one reads and writes
		/// ActualPageMargin instead of PageMargin.
		/// </summary>
		public static readonly ChangeSectionStylePropertyCommand<Padding> ChangeSectionActualPageMargin = new ChangeSectionStylePropertyCommand<Padding>(Section.PageMarginProperty, s => s.ActualPageMargin, (s, v) => s.ActualPageMargin = v);
		public static readonly ChangeSectionStylePropertyCommand<PageOrientation> ChangeSectionPageOrientation = new ChangeSectionStylePropertyCommand<PageOrientation>(Section.PageOrientationProperty, s => s.PageOrientation, (s, v) => s.PageOrientation = v);
		/// <summary>
		/// Header top and footer bottom margins are typed as int, unlike the Padding used for page
		/// margins. Callers must pass whole numbers for these two.
		/// </summary>
		public static readonly ChangeSectionStylePropertyCommand<int> ChangeSectionHeaderTopMargin = new ChangeSectionStylePropertyCommand<int>(Section.HeaderTopMarginProperty, s => s.HeaderTopMargin, (s, v) => s.HeaderTopMargin = v);
		public static readonly ChangeSectionStylePropertyCommand<int> ChangeSectionFooterBottomMargin = new ChangeSectionStylePropertyCommand<int>(Section.FooterBottomMarginProperty, s => s.FooterBottomMargin, (s, v) => s.FooterBottomMargin = v);
		public static readonly ChangeSectionStylePropertyCommand<bool> ChangeSectionHasDifferentFirstPageHeaderFooter = new ChangeSectionStylePropertyCommand<bool>(Section.HasDifferentFirstPageHeaderFooterProperty, s => s.HasDifferentFirstPageHeaderFooter, (s, v) => s.HasDifferentFirstPageHeaderFooter = v);
		/// <summary>
		/// The footnote and endnote settings at section level mirror the document-level commands
		/// further down. Each writes only to its own element: a section here, the document there.
		/// </summary>
		public static readonly ChangeSectionStylePropertyCommand<ListNumberingFormat> ChangeSectionFootnotesNumberingFormat = new ChangeSectionStylePropertyCommand<ListNumberingFormat>(Section.FootnotesNumberingFormatProperty, s => s.FootnotesNumberingFormat, (s, v) => s.FootnotesNumberingFormat = v);
		public static readonly ChangeSectionStylePropertyCommand<int> ChangeSectionFootnotesFirstNumber = new ChangeSectionStylePropertyCommand<int>(Section.FootnotesFirstNumberProperty, s => s.FootnotesFirstNumber, (s, v) => s.FootnotesFirstNumber = v);
		public static readonly ChangeSectionStylePropertyCommand<NumberingRestartType> ChangeSectionFootnotesNumberingRestartType = new ChangeSectionStylePropertyCommand<NumberingRestartType>(Section.FootnotesNumberingRestartTypeProperty, s => s.FootnotesNumberingRestartType, (s, v) => s.FootnotesNumberingRestartType = v);
		public static readonly ChangeSectionStylePropertyCommand<ListNumberingFormat> ChangeSectionEndnotesNumberingFormat = new ChangeSectionStylePropertyCommand<ListNumberingFormat>(Section.EndnotesNumberingFormatProperty, s => s.EndnotesNumberingFormat, (s, v) => s.EndnotesNumberingFormat = v);
		public static readonly ChangeSectionStylePropertyCommand<int> ChangeSectionEndnotesFirstNumber = new ChangeSectionStylePropertyCommand<int>(Section.EndnotesFirstNumberProperty, s => s.EndnotesFirstNumber, (s, v) => s.EndnotesFirstNumber = v);
		public static readonly ChangeSectionStylePropertyCommand<NumberingRestartType> ChangeSectionEndnotesNumberingRestartType = new ChangeSectionStylePropertyCommand<NumberingRestartType>(Section.EndnotesNumberingRestartTypeProperty, s => s.EndnotesNumberingRestartType, (s, v) => s.EndnotesNumberingRestartType = v);
		/// <summary>
		/// This simple-property command takes two type arguments, the element type and the value
		/// type, plus only a getter and a setter, with no style property key. The value type is
		/// int?, so null is a value the setter can pass through to FirstPageNumber.
		/// </summary>
		public static readonly ChangeDocumentElementSimplePropertyCommand<Section, int?> ChangeSectionFirstPageNumber = new ChangeDocumentElementSimplePropertyCommand<Section, int?>(e => e.FirstPageNumber, (e, v) => e.FirstPageNumber = v);
		/// <summary>
		/// The watermark command is a dedicated class assigned in the static constructor.
		/// </summary>
		public static readonly ChangeWatermarkCommand ChangeWatermark;
		/// <summary>
		/// The document-level commands use the RadDocument variant of the pattern.
		/// FootnotesPosition and EndnotesPosition are separate enum types, so one command cannot be
		/// used for the other.
		/// </summary>
		public static readonly ChangeDocumentStylePropertyCommand<FootnotesPosition> ChangeDocumentFootnotesPosition = new ChangeDocumentStylePropertyCommand<FootnotesPosition>(RadDocument.FootnotesPositionProperty, d => d.FootnotesPosition, (d, v) => d.FootnotesPosition = v);
		public static readonly ChangeDocumentStylePropertyCommand<int> ChangeDocumentFootnotesFirstNumber = new ChangeDocumentStylePropertyCommand<int>(RadDocument.FootnotesFirstNumberProperty, d => d.FootnotesFirstNumber, (d, v) => d.FootnotesFirstNumber = v);
		public static readonly ChangeDocumentStylePropertyCommand<ListNumberingFormat> ChangeDocumentFootnotesNumberingFormat = new ChangeDocumentStylePropertyCommand<ListNumberingFormat>(RadDocument.FootnotesNumberingFormatProperty, d => d.FootnotesNumberingFormat, (d, v) => d.FootnotesNumberingFormat = v);
		public static readonly ChangeDocumentStylePropertyCommand<NumberingRestartType> ChangeDocumentFootnotesNumberingRestartType = new ChangeDocumentStylePropertyCommand<NumberingRestartType>(RadDocument.FootnotesNumberingRestartTypeProperty, d => d.FootnotesNumberingRestartType, (d, v) => d.FootnotesNumberingRestartType = v);
		public static readonly ChangeDocumentStylePropertyCommand<EndnotesPosition> ChangeDocumentEndnotesPosition = new ChangeDocumentStylePropertyCommand<EndnotesPosition>(RadDocument.EndnotesPositionProperty, d => d.EndnotesPosition, (d, v) => d.EndnotesPosition = v);
		public static readonly ChangeDocumentStylePropertyCommand<int> ChangeDocumentEndnotesFirstNumber = new ChangeDocumentStylePropertyCommand<int>(RadDocument.EndnotesFirstNumberProperty, d => d.EndnotesFirstNumber, (d, v) => d.EndnotesFirstNumber = v);
		public static readonly ChangeDocumentStylePropertyCommand<ListNumberingFormat> ChangeDocumentEndnotesNumberingFormat = new ChangeDocumentStylePropertyCommand<ListNumberingFormat>(RadDocument.EndnotesNumberingFormatProperty, d => d.EndnotesNumberingFormat, (d, v) => d.EndnotesNumberingFormat = v);
		public static readonly ChangeDocumentStylePropertyCommand<NumberingRestartType> ChangeDocumentEndnotesNumberingRestartType = new ChangeDocumentStylePropertyCommand<NumberingRestartType>(RadDocument.EndnotesNumberingRestartTypeProperty, d => d.EndnotesNumberingRestartType, (d, v) => d.EndnotesNumberingRestartType = v);
		/// <summary>
		/// Like ChangeTableStyleName, this command passes null as its key while its getter and
		/// setter still target HasDifferentEvenAndOddHeadersFooters.
		/// </summary>
		public static readonly ChangeDocumentStylePropertyCommand<bool> ChangeDocumentHasDifferentEvenAndOddHeadersFooters = new ChangeDocumentStylePropertyCommand<bool>(null, d => d.HasDifferentEvenAndOddHeadersFooters, (d, v) => d.HasDifferentEvenAndOddHeadersFooters = v);
		/// <summary>
		/// From here through the line-breaking rules, document settings use the keyless
		/// simple-property form with RadDocument as the element type. This includes the field
		/// display mode, the bibliographic style object and the line-breaking rule settings.
		/// </summary>
		public static readonly ChangeDocumentElementSimplePropertyCommand<RadDocument, FieldDisplayMode> ChangeDocumentFieldsDisplayMode = new ChangeDocumentElementSimplePropertyCommand<RadDocument, FieldDisplayMode>(e => e.FieldsDisplayMode, (e, v) => e.FieldsDisplayMode = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<RadDocument, BibliographicReferenceStyleBase> ChangeDocumentBibliographicStyle = new ChangeDocumentElementSimplePropertyCommand<RadDocument, BibliographicReferenceStyleBase>(e => e.SelectedBibliographicStyle, (e, v) => e.SelectedBibliographicStyle = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<RadDocument, bool> ChangeDocumentIsStrictLineBreakingRuleEnabled = new ChangeDocumentElementSimplePropertyCommand<RadDocument, bool>(e => e.IsStrictLineBreakingRuleEnabled, (e, v) => e.IsStrictLineBreakingRuleEnabled = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<RadDocument, LineBreakingRule> ChangeDocumentNoLineBreaksBeforeRule = new ChangeDocumentElementSimplePropertyCommand<RadDocument, LineBreakingRule>(e => e.NoLineBreaksBeforeRule, (e, v) => e.NoLineBreaksBeforeRule = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<RadDocument, LineBreakingRule> ChangeDocumentNoLineBreaksAfterRule = new ChangeDocumentElementSimplePropertyCommand<RadDocument, LineBreakingRule>(e => e.NoLineBreaksAfterRule, (e, v) => e.NoLineBreaksAfterRule = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<RadDocument, LineBreakingRuleLanguage> ChangeDocumentLineBreakingRuleLanguage = new ChangeDocumentElementSimplePropertyCommand<RadDocument, LineBreakingRuleLanguage>(e => e.LineBreakingRuleLanguage, (e, v) => e.LineBreakingRuleLanguage = v);
		/// <summary>
		/// The default tab width goes back to the keyed style form, with
		/// RadDocument.DefaultTabWidthProperty and a double value.
		/// </summary>
		public static readonly ChangeDocumentStylePropertyCommand<double> ChangeDocumentDefaultTabWidth = new ChangeDocumentStylePropertyCommand<double>(RadDocument.DefaultTabWidthProperty, d => d.DefaultTabWidth, (d, v) => d.DefaultTabWidth = v);
		/// <summary>
		/// The list numbering and indent commands work on document lists. They are plain instances
		/// assigned in the static constructor.
		/// </summary>
		public static readonly IncreaseDocumentListLeftIndentCommand IncreaseDocumentListLeftIndent;
		public static readonly ChangeListStyleStartingIndexesCommand ChangeListStyleStartingIndexes;
		public static readonly ContinueListNumberingCommand ContinueListNumbering;
		public static readonly RestartListNumberingCommand RestartListNumbering;
		public static readonly SetListNumberingCommand SetListNumbering;
		/// <summary>
		/// Reading and writing go through different members here. The getter builds a new Size from
		/// e.Width and e.Height, so an image 200 wide and 100 high reads back as Size(200, 100).
		/// The setter assigns the whole value through the single e.Size property.
		/// </summary>
		public static readonly ChangeDocumentElementSimplePropertyCommand<ImageInline, Telerik.WinControls.RichTextEditor.UI.Size> ChangeImageSize = new ChangeDocumentElementSimplePropertyCommand<ImageInline, Telerik.WinControls.RichTextEditor.UI.Size>(e => new Telerik.WinControls.RichTextEditor.UI.Size(e.Width, e.Height), (e, v) => e.Size = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<ImageInline, double> ChangeImageRotateAngle = new ChangeDocumentElementSimplePropertyCommand<ImageInline, double>(e => e.RotateAngle, (e, v) => e.RotateAngle = v);
		/// <summary>
		/// Floating block position commands use the simple-property form with separate horizontal
		/// and vertical position types, so each axis changes on its own.
		/// </summary>
		public static readonly ChangeDocumentElementSimplePropertyCommand<FloatingBlock, FloatingBlockHorizontalPosition> ChangeFloatingBlockHorizontalPosition = new ChangeDocumentElementSimplePropertyCommand<FloatingBlock, FloatingBlockHorizontalPosition>(e => e.HorizontalPosition, (e, v) => e.HorizontalPosition = v);
		public static readonly ChangeDocumentElementSimplePropertyCommand<FloatingBlock, FloatingBlockVerticalPosition> ChangeFloatingBlockVerticalPosition = new ChangeDocumentElementSimplePropertyCommand<FloatingBlock, FloatingBlockVerticalPosition>(e => e.VerticalPosition, (e, v) => e.VerticalPosition = v);
		/// <summary>
		/// DocumentElement is the element type here, so this command accepts any element that
		/// derives from it. It reads and writes the string Tag.
		/// </summary>
		public static readonly ChangeDocumentElementSimplePropertyCommand<DocumentElement, string> ChangeDocumentElementTag = new ChangeDocumentElementSimplePropertyCommand<DocumentElement, string>(e => e.Tag, (e, v) => e.Tag = v);
		/// <summary>
		/// The header, footer and link-to-previous commands are plain instances. Headers and
		/// footers each get separate commands for content and for linking.
		/// </summary>
		public static readonly ChangeSectionHeaderCommand ChangeSectionHeader;
		public static readonly ChangeSectionFooterCommand ChangeSectionFooter;
		public static readonly ChangeSectionHeaderLinkToPreviousCommand ChangeSectionHeaderLinkToPrevious;
		public static readonly ChangeSectionFooterLinkToPreviousCommand ChangeSectionFooterLinkToPrevious;
		public static readonly ChangeCaptionDefinitionCommand ChangeCaptionDefinition;
		/// <summary>
		/// The field has the same name as its type. Inside this class, the bare name
		/// DelegateCommand resolves to the field or to the type depending on context.
		/// </summary>
		public static readonly DelegateCommand DelegateCommand;
		/// <summary>
		/// Runs once, after every field initializer above has finished. It assigns each field that
		/// has no initializer, in declaration order. Fields built in initializers are not touched
		/// here.
		/// </summary>
		static DocumentCommands()
		{
			// All of these constructors take no arguments, so any configuration a command needs
			// must come at execution time or from its own class.
			SavePositionAndSelection = new SavePositionAndSelectionCommand();
			UpdateDocumentLayout = new UpdateDocumentLayoutCommand();
			DeleteParagraph = new DeleteParagraphCommand();
			DeleteRange = new DeleteRangeCommand();
			DeleteAnnotationRange = new DeleteAnnotationRangeCommand();
			MergeSections = new MergeSectionsCommand();
			MergeParagraphs = new MergeParagraphsCommand();
			InsertFragment = new InsertFragmentCommand();
			InsertField = new InsertFieldCommand();
			InsertText = new InsertTextCommand();
			InsertSectionBreak = new InsertSectionBreakCommand();
			InsertIMEText = new InsertIMETextCommand();
			InsertParagraphBeforeTable = new InsertParagraphBeforeTableCommand();
			DeleteTable = new DeleteTableCommand();
			DeleteTableRow = new DeleteTableRowCommand();
			DeleteTableColumn = new DeleteTableColumnCommand();
			DeleteTableCell = new DeleteTableCellCommand();
			InsertTableCell = new InsertTableCellCommand();
			InsertTable = new InsertTableCommand();
			InsertTableRow = new InsertTableRowCommand();
			InsertTableRowAbove = new InsertTableRowAboveCommand();
			InsertTableRowBelow = new InsertTableRowBelowCommand();
			InsertTableColumn = new InsertTableColumnCommand();
			InsertTableColumnToTheLeft = new InsertTableColumnToTheLeftCommand();
			InsertTableColumnToTheRight = new InsertTableColumnToTheRightCommand();
			ChangeFieldDisplayMode = new ChangeFieldDisplayModeCommand();
			UpdateField = new UpdateFieldCommand();
			InsertAnnotationRange = new InsertAnnotationRangeCommand();
			// The same generic class is closed over AnnotationRangeStart here and over
			// RevisionRangeStart for SplitRevisionRange further down, which makes two distinct
			// types and two instances.
			SplitAnnotationRange = new SplitAnnotationRangeCommand<AnnotationRangeStart>();
			InsertHyperlink = new InsertHyperlinkCommand();
			InsertComment = new InsertCommentCommand();
			DeleteComment = new DeleteCommentCommand();
			DeleteBookmark = new DeleteBookmarkCommand();
			InsertBookmark = new InsertBookmarkCommand();
			InsertDeleteRevisionRange = new InsertDeleteRevisionRangeCommand();
			InsertInsertRevisionRange = new InsertInsertRevisionRangeCommand();
			DeleteDeleteRevisionRange = new DeleteDeleteRevisionRangeCommand();
			DeleteInsertRevisionRange = new DeleteInsertRevisionRangeCommand();
			MergeRevisionRanges = new MergeRevisionRangesCommand();
			ChangeParagraphRevisionInfo = new ChangeParagraphRevisionInfoCommand();
			ClearParagraphRevisionInfo = new ClearParagraphRevisionInfoCommand();
			ChangeTableRowRevisionInfo = new ChangeTableRowRevisionInfoCommand();
			ClearTableRowRevisionInfo = new ClearTableRowRevisionInfoCommand();
			SpanFormattingRevision = new SpanFormattingRevisionCommand();
			DocumentElementFormattingRevision = new DocumentElementFormattingRevisionCommand();
			SplitRevisionRange = new SplitAnnotationRangeCommand<RevisionRangeStart>();
			InsertPositionMarker = new InsertPositionMarkerCommand();
			DeletePositionMarker = new DeletePositionMarkerCommand();
			ChangeSpanStyleName = new ChangeSpanStyleNameCommand();
			ClearSpanFormatting = new ClearSpanFormattingCommand();
			ChangeSpanBaselineAlignment = new ChangeSpanBaselineAlignmentCommand();
			ChangeSpanFontFamily = new ChangeSpanFontFamilyCommand();
			ChangeSpanFontSize = new ChangeSpanFontSizeCommand();
			ChangeSpanFontStyle = new ChangeSpanFontStyleCommand();
			ChangeSpanFontWeight = new ChangeSpanFontWeightCommand();
			ChangeSpanStrikethrough = new ChangeSpanStrikethroughCommand();
			ChangeSpanForeColor = new ChangeSpanForeColorCommand();
			ChangeSpanHighlightColor = new ChangeSpanHighlightColorCommand();
			ChangeSpanUnderlineColor = new ChangeSpanUnderlineColorCommand();
			ChangeSpanUnderlineDecoration = new ChangeSpanUnderlineDecorationCommand();
			IncrementalChangeSpanFontSize = new IncrementalChangeSpanFontSizeCommand();
			ApplySpanStyle = new ApplySpanStyleCommand();
			ChangeParagraphStyleName = new ChangeParagraphStyleNameCommand();
			ChangeParagraphListLevel = new ChangeParagraphListLevelCommand();
			ChangeParagraphListStyle = new ChangeParagraphListStyleCommand();
			ClearParagraphLeftIndentProperty = new ClearParagraphLeftIndentPropertyCommand();
			ClearParagraphFormatting = new ClearParagraphFormattingCommand();
			SaveParagraphStyle = new SaveParagraphStyleCommand();
			AddParagraphTabStopRange = new AddParagraphTabStopRangeCommand();
			ClearParagraphTabStops = new ClearParagraphTabStopsCommand();
			RemoveParagraphTabStops = new RemoveParagraphTabStopsCommand();
			// Grid column width and cell border clearing are the only table commands assigned
			// here. The other table property commands were already built in their initializers.
			ChangeTableGridColumnWidth = new ChangeTableGridColumnWidthCommand();
			ClearSelectedTableCellsBorders = new ClearSelectedTableCellsBordersCommand();
			ChangeWatermark = new ChangeWatermarkCommand();
			IncreaseDocumentListLeftIndent = new IncreaseDocumentListLeftIndentCommand();
			ChangeListStyleStartingIndexes = new ChangeListStyleStartingIndexesCommand();
			ContinueListNumbering = new ContinueListNumberingCommand();
			RestartListNumbering = new RestartListNumberingCommand();
			SetListNumbering = new SetListNumberingCommand();
			// The header and footer commands are assigned next to their link-to-previous
			// counterparts, but each remains an independent instance.
			ChangeSectionHeader = new ChangeSectionHeaderCommand();
			ChangeSectionFooter = new ChangeSectionFooterCommand();
			ChangeSectionHeaderLinkToPrevious = new ChangeSectionHeaderLinkToPreviousCommand();
			ChangeSectionFooterLinkToPrevious = new ChangeSectionFooterLinkToPreviousCommand();
			ChangeCaptionDefinition = new ChangeCaptionDefinitionCommand();
			// In an object creation expression the name after new must be a type, so new
			// DelegateCommand() builds the class, and the result is stored in the field of the
			// same name.
			DelegateCommand = new DelegateCommand();
		}
	}
}
