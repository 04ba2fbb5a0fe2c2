/*
 * Translates RTF control words into changes on a shared RtfImportContext. The targets are document
 * defaults, the current section, the current paragraph and span formatting, the current table row
 * and cell style, style-sheet definitions, or inline content appended through the context. The
 * Initialize methods fill a string-keyed dictionary that maps each control word name to a static
 * handler, and every handler receives the parsed tag and the context. Handlers keep no state of
 * their own, so many of them depend on the order of the tags. Border attribute words act on
 * whichever border a preceding row or cell border word selected, \slmult reinterprets the value
 * stored by \sl, and a tab stop's type must precede the \tx that commits it. Twip measurements are
 * converted through Unit, while several table values are stored raw.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Exceptions;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinControls.RichTextEditor.UI;
namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import.RtfHandlers
{
	/// <summary>
	/// Has no fields; every handler's effect goes through the context it is given, so the same
	/// dictionary of delegates can serve any number of imports.
	/// </summary>
	static class RtfTagHandlers
	{
		#region Static Methods

		/// <summary>
		/// Registers the handlers for the document body. Assigning through the indexer replaces any
		/// earlier entry for the same key instead of throwing, so when a name is registered twice
		/// the last assignment wins. Keys are matched with the dictionary's own comparer; under the
		/// default ordinal comparer, mixed-case names such as "trwWidth" must match exactly.
		/// </summary>
		public static void InitializeTagHandlers( Dictionary<string, ControlTagHandler> tagHandlers )
		{
			// \deff only records the id; the font table is not consulted until a span actually
			// selects a font.
			tagHandlers["deff"] = DefaultFontHandler;
			tagHandlers["deflang"] = DefaultLanguageHandler;
			tagHandlers["adeff"] = DefaultLanguageHandler;

			// Page size and margins from these document-level words become the defaults for
			// sections, not the settings of the current section.
			tagHandlers["viewkind"] = DocumentLayoutModeHandler;

			tagHandlers["paperw"] = DocumentPageSizeHandler;
			tagHandlers["paperh"] = DocumentPageSizeHandler;

			tagHandlers["margl"] = DocumentPageMarginsHandler;
			tagHandlers["margr"] = DocumentPageMarginsHandler;
			tagHandlers["margt"] = DocumentPageMarginsHandler;
			tagHandlers["margb"] = DocumentPageMarginsHandler;

			tagHandlers["landscape"] = DocumentLadscapeModeHandler;
			tagHandlers["deftab"] = DocumentTabDefaultWidthHandler;

			// Section words from here on act on context.CurrentSection, except facingp, which sets
			// a document flag.
			tagHandlers["sect"] = SectionEndHandler;
			tagHandlers["sectd"] = ResetSectionStyleHandler;

			tagHandlers["pgwsxn"] = SectionPageSizeHandler;
			tagHandlers["pghsxn"] = SectionPageSizeHandler;

			tagHandlers["marglsxn"] = SectionMarginsHandler;
			tagHandlers["margrsxn"] = SectionMarginsHandler;
			tagHandlers["margtsxn"] = SectionMarginsHandler;
			tagHandlers["margbsxn"] = SectionMarginsHandler;

			tagHandlers["lndscpsxn"] = SectionLadscapeModeHandler;
			tagHandlers["pgnstarts"] = SectionFirstPageNumberHandler;

			tagHandlers["titlepg"] = SectionDifferentFirstPageHeaderFooterHandler;
			tagHandlers["facingp"] = SectionDifferentOddEvenHeaderFooterHandler;

			tagHandlers["headery"] = SectionHeaderTopMarginHandler;
			tagHandlers["footery"] = SectionFooterBottomMarginHandler;
			tagHandlers["sbkpage"] = SectionBreakNewPageHandler;
			tagHandlers["sbkeven"] = SectionBreakEvenPageHandler;
			tagHandlers["sbkodd"] = SectionBreakOddPageHandler;

			// The group registrations run before "cs", "s" and "ts" are set below. None of the
			// groups registers those three keys, so nothing overwrites them afterwards.
			InitializeSpanStyleHandlers( tagHandlers );
			InitializeParagraphStyleHandlers( tagHandlers );
			InitializeTableStyleHandlers( tagHandlers );

			// In the body these three words apply an existing style by number.
			// InitializeStyleDefinitionHandlers maps the same names to a handler that only records
			// the id.
			tagHandlers["cs"] = CharacterStyleHandler;
			tagHandlers["s"] = ParagraphStyleHandler;
			tagHandlers["ts"] = TableStyleHandler;

			// cell/nestcell share one handler, as do row/nestrow. The nesting depth comes from
			// intbl and itap, not from these words.
			tagHandlers["par"] = ParagraphEndHandler;
			tagHandlers["cell"] = CellEndHandler;
			tagHandlers["nestcell"] = CellEndHandler;
			tagHandlers["row"] = RowEndHandler;
			tagHandlers["nestrow"] = RowEndHandler;
			tagHandlers["intbl"] = ParagraphInTableHandler;
			tagHandlers["itap"] = ParagraphNestingLevelHandler;

			// The character words below each append a one-character span styled with the current
			// span formatting; page and line breaks are added unstyled.
			tagHandlers["page"] = PageBreakHandler;
			tagHandlers["line"] = LineBreakHandler;
			tagHandlers["tab"] = TabHandler;
			tagHandlers["_"] = NonBreakingHyphenHandler;
			tagHandlers["rquote"] = RightSingleQuoteHandler;
			tagHandlers["lquote"] = LeftSingleQuoteHandler;
			tagHandlers["rdblquote"] = RightDoubleQuoteHandler;
			tagHandlers["ldblquote"] = LeftDoubleQuoteHandler;
			tagHandlers["endash"] = EnDashHandler;
			tagHandlers["emdash"] = EmDashHandler;

			tagHandlers["enspace"] = EnSpaceHandler;
			tagHandlers["emspace"] = EmSpaceHandler;

			tagHandlers["bullet"] = BulletCharHandler;
		}

		/// <summary>
		/// Registers the character formatting words. Each writes into CurrentStyle.SpanStyle, or
		/// into CurrentStyle for hidden text, so the values apply to text read afterwards until
		/// \plain resets them.
		/// </summary>
		public static void InitializeSpanStyleHandlers( Dictionary<string, ControlTagHandler> tagHandlers )
		{
			tagHandlers["plain"] = SpanResetFormattingHandler;

			tagHandlers["sub"] = SpanBaselineAlignmentHandler;
			tagHandlers["super"] = SpanBaselineAlignmentHandler;
			tagHandlers["nosupersub"] = SpanBaselineAlignmentHandler;

			tagHandlers["b"] = SpanBoldHandler;
			tagHandlers["i"] = SpanItalicHandler;

			tagHandlers["strike"] = SpanStrikethroughHandler;
			tagHandlers["striked"] = SpanStrikethroughHandler;

			tagHandlers["fs"] = SpanFontSizeHandler;
			tagHandlers["f"] = SpanFontHandler;

			tagHandlers["cf"] = SpanForecolorHandler;
			tagHandlers["cb"] = SpanHighlightColorHandler;
			tagHandlers["highlight"] = SpanHighlightColorHandler;

			tagHandlers["ulc"] = SpanUnderlineColorHandler;
			tagHandlers["ulnone"] = SpanClearUnderlineHandler;
			// All underline variants share one handler, which chooses the decoration from the tag
			// name, so one method covers every style.
			tagHandlers["ul"] = SpanUnderlineHandler;
			tagHandlers["uld"] = SpanUnderlineHandler;
			tagHandlers["uldash"] = SpanUnderlineHandler;
			tagHandlers["uldashd"] = SpanUnderlineHandler;
			tagHandlers["uldashdd"] = SpanUnderlineHandler;
			tagHandlers["uldb"] = SpanUnderlineHandler;
			tagHandlers["ulhwave"] = SpanUnderlineHandler;
			tagHandlers["ulldash"] = SpanUnderlineHandler;
			tagHandlers["ulth"] = SpanUnderlineHandler;
			tagHandlers["ulthd"] = SpanUnderlineHandler;
			tagHandlers["ulthdash"] = SpanUnderlineHandler;
			tagHandlers["ulthdashd"] = SpanUnderlineHandler;
			tagHandlers["ulthdashdd"] = SpanUnderlineHandler;
			tagHandlers["ulthldash"] = SpanUnderlineHandler;
			tagHandlers["ululdbwave"] = SpanUnderlineHandler;
			tagHandlers["ulw"] = SpanUnderlineHandler;
			tagHandlers["ulwave"] = SpanUnderlineHandler;

			tagHandlers["ltrch"] = SpanLTRHandler;
			tagHandlers["rtlch"] = SpanRTLHandler;

			tagHandlers["v"] = SpanHiddenHandler;
		}

		/// <summary>
		/// Registers the paragraph words. Values go into CurrentStyle.ParagraphStyle, and \pard
		/// discards whatever was set before it.
		/// </summary>
		public static void InitializeParagraphStyleHandlers( Dictionary<string, ControlTagHandler> tagHandlers )
		{
			tagHandlers["pard"] = ResetParagraphStyleHandler;

			tagHandlers["qc"] = CenterParagraphAlignementHandler;
			tagHandlers["ql"] = LeftParagraphAlignementHandler;
			tagHandlers["qr"] = RightParagraphAlignementHandler;
			tagHandlers["qj"] = JustifyParagraphAlignementHandler;
			tagHandlers["qd"] = DistributeParagraphAlignementHandler;

			tagHandlers["fi"] = ParagraphFirstLineIndentHandler;
			tagHandlers["cufi"] = ParagraphFirstLineIndentInCharUnitsHandler;

			// li and ri depend on the flow direction current when they are read, while lin and rin
			// always write the left and right indent.
			tagHandlers["li"] = ParagraphLeftIndentHandler;
			tagHandlers["lin"] = ParagraphLeftIndentBiDirectionalHandler;
			tagHandlers["culi"] = ParagraphLeftIndentInCharUnitsHandler;

			tagHandlers["ri"] = ParagraphRightIndentHandler;
			tagHandlers["rin"] = ParagraphRightIndentBiDirectionalHandler;
			tagHandlers["curi"] = ParagraphRightIndentInCharUnitsHandler;

			tagHandlers["sb"] = ParagraphSpacingBeforeHandler;
			tagHandlers["sbauto"] = ParagraphAutomaticSpacingBeforeHandler;
			tagHandlers["sa"] = ParagraphSpacingAfterHandler;
			tagHandlers["saauto"] = ParagraphAutomaticSpacingAfterHandler;
			tagHandlers["lisb"] = ParagraphSpacingBeforeInCharUnitsHandler;
			tagHandlers["lisa"] = ParagraphSpacingAfterInCharUnitsHandler;

			tagHandlers["sl"] = ParagraphLineSpacingHandler;
			tagHandlers["slmult"] = ParagraphLineSpacingTypeHandler;

			tagHandlers["cbpat"] = ParagraphBackgroundHandler;

			tagHandlers["ls"] = ParagraphListIdHandler;
			tagHandlers["ilvl"] = ParagraphListLevelHandler;

			// tqr, tqc and tqdec only set the type of the pending tab stop; \tx commits the stop
			// and starts a fresh pending one.
			tagHandlers["tx"] = TabStopPositionHandler;
			tagHandlers["tqr"] = TabStopTypeHandler;
			tagHandlers["tqc"] = TabStopTypeHandler;
			tagHandlers["tqdec"] = TabStopTypeHandler;

			tagHandlers["ltrpar"] = ParagraphLTRHandler;
			tagHandlers["rtlpar"] = ParagraphRTLHandler;
		}

		/// <summary>
		/// Registers the row, cell and border words. trowd and tsrowd share the row reset.
		/// </summary>
		public static void InitializeTableStyleHandlers( Dictionary<string, ControlTagHandler> tagHandlers )
		{
			tagHandlers["trowd"] = ResetRowSettingsHandler;
			tagHandlers["tsrowd"] = ResetRowSettingsHandler;
			tagHandlers["tcelld"] = ResetCellSettingsHandler;

			tagHandlers["tblind"] = TableIndentHandler;
			tagHandlers["tblindtype"] = TableIndentTypeHandler;

			tagHandlers["trleft"] = TableRowPositionHandler;

			tagHandlers["trql"] = TableAlignemntHandler;
			tagHandlers["trqc"] = TableAlignemntHandler;
			tagHandlers["trqr"] = TableAlignemntHandler;

			tagHandlers["trrh"] = RowSettingsHandler;
			tagHandlers["trgaph"] = RowSettingsHandler;
			tagHandlers["trautofit"] = RowSettingsHandler;
			tagHandlers["trwWidth"] = RowSettingsHandler;
			tagHandlers["trftsWidth"] = RowSettingsHandler;

			tagHandlers["ltrrow"] = RowLTRHandler;
			tagHandlers["rtlrow"] = RowRTLHandler;
			tagHandlers["taprtl"] = TableRTLHandler;

			// The trbrdr and clbrdr words only select a border. The brdr words registered further
			// down then fill in the selected border's properties.
			tagHandlers["trbrdrt"] = RowBordersHandler;
			tagHandlers["trbrdrl"] = RowBordersHandler;
			tagHandlers["trbrdrb"] = RowBordersHandler;
			tagHandlers["trbrdrr"] = RowBordersHandler;
			tagHandlers["trbrdrh"] = RowBordersHandler;
			tagHandlers["trbrdrv"] = RowBordersHandler;

			tagHandlers["clbrdrt"] = CellBordersHandler;
			tagHandlers["clbrdrl"] = CellBordersHandler;
			tagHandlers["clbrdrb"] = CellBordersHandler;
			tagHandlers["clbrdrr"] = CellBordersHandler;

			// Diagonal words select a border the same way side borders do.
			tagHandlers["cldglu"] = CellBordersHandler;
			tagHandlers["cldgll"] = CellBordersHandler;

			// The cl and ts forms of each vertical alignment write the same cell style field.
			tagHandlers["clvertalt"] = CellSettingsHandler;
			tagHandlers["tsvertalt"] = CellSettingsHandler;

			tagHandlers["clvertalc"] = CellSettingsHandler;
			tagHandlers["tsvertalc"] = CellSettingsHandler;

			tagHandlers["clvertalb"] = CellSettingsHandler;
			tagHandlers["tsvertalb"] = CellSettingsHandler;

			tagHandlers["clcbpat"] = CellSettingsHandler;
			tagHandlers["clcbpatraw"] = CellSettingsHandler;

			tagHandlers["clcfpat"] = CellSettingsHandler;
			tagHandlers["clcfpatraw"] = CellSettingsHandler;

			tagHandlers["clshdng"] = CellSettingsHandler;
			tagHandlers["clshdngraw"] = CellSettingsHandler;

			tagHandlers["tscellcbpat"] = CellSettingsHandler;

			tagHandlers["cellx"] = CellSettingsHandler;
			tagHandlers["clwWidth"] = CellSettingsHandler;
			tagHandlers["clftsWidth"] = CellSettingsHandler;

			tagHandlers["clmgf"] = CellMergeSettingsHandler;
			tagHandlers["clmrg"] = CellMergeSettingsHandler;
			tagHandlers["clvmgf"] = CellMergeSettingsHandler;
			tagHandlers["clvmrg"] = CellMergeSettingsHandler;

			tagHandlers["clpadt"] = CellPaddingHandler;
			tagHandlers["clpadl"] = CellPaddingHandler;
			tagHandlers["clpadr"] = CellPaddingHandler;
			tagHandlers["clpadb"] = CellPaddingHandler;
			tagHandlers["clpadft"] = CellPaddingHandler;
			tagHandlers["clpadfl"] = CellPaddingHandler;
			tagHandlers["clpadfr"] = CellPaddingHandler;
			tagHandlers["clpadfb"] = CellPaddingHandler;

			tagHandlers["trpaddl"] = RowCellPaddingHandler;
			tagHandlers["trpaddt"] = RowCellPaddingHandler;
			tagHandlers["trpaddr"] = RowCellPaddingHandler;
			tagHandlers["trpaddb"] = RowCellPaddingHandler;
			tagHandlers["trpaddfl"] = RowCellPaddingHandler;
			tagHandlers["trpaddft"] = RowCellPaddingHandler;
			tagHandlers["trpaddfr"] = RowCellPaddingHandler;
			tagHandlers["trpaddfb"] = RowCellPaddingHandler;

			tagHandlers["trspdl"] = RowCellSpacingHandler;
			tagHandlers["trspdt"] = RowCellSpacingHandler;
			tagHandlers["trspdr"] = RowCellSpacingHandler;
			tagHandlers["trspdb"] = RowCellSpacingHandler;
			tagHandlers["trspdfl"] = RowCellSpacingHandler;
			tagHandlers["trspdft"] = RowCellSpacingHandler;
			tagHandlers["trspdfr"] = RowCellSpacingHandler;
			tagHandlers["trspdfb"] = RowCellSpacingHandler;


			// Border attribute words carry no target of their own; they are forwarded to the
			// border most recently selected, or ignored when none is selected.
			tagHandlers["brdrw"] = BorderSettingsHandler;
			tagHandlers["brdrs"] = BorderSettingsHandler;
			tagHandlers["brdrth"] = BorderSettingsHandler;
			tagHandlers["brdrcf"] = BorderSettingsHandler;
			tagHandlers["brdrsh"] = BorderSettingsHandler;
			tagHandlers["brdrdb"] = BorderSettingsHandler;
			tagHandlers["brdrdot"] = BorderSettingsHandler;
			tagHandlers["brdrdash"] = BorderSettingsHandler;
			tagHandlers["brdrhair"] = BorderSettingsHandler;
			tagHandlers["brdrdashsm"] = BorderSettingsHandler;
			tagHandlers["brdrdashd"] = BorderSettingsHandler;
			tagHandlers["brdrdashdd"] = BorderSettingsHandler;
			tagHandlers["brdrdashdot"] = BorderSettingsHandler;
			tagHandlers["brdrdashdotdot"] = BorderSettingsHandler;
			tagHandlers["brdrinset"] = BorderSettingsHandler;
			tagHandlers["brdroutset"] = BorderSettingsHandler;
			tagHandlers["brdrtriple"] = BorderSettingsHandler;
			tagHandlers["brdrtnthsg"] = BorderSettingsHandler;
			tagHandlers["brdrthtnsg"] = BorderSettingsHandler;
			tagHandlers["brdrtnthtnsg"] = BorderSettingsHandler;
			tagHandlers["brdrtnthmg"] = BorderSettingsHandler;
			tagHandlers["brdrthtnmg"] = BorderSettingsHandler;
			tagHandlers["brdrtnthtnmg"] = BorderSettingsHandler;
			tagHandlers["brdrtnthlg"] = BorderSettingsHandler;
			tagHandlers["brdrthtnlg"] = BorderSettingsHandler;
			tagHandlers["brdrtnthtnlg"] = BorderSettingsHandler;
			tagHandlers["brdrwavy"] = BorderSettingsHandler;
			tagHandlers["brdrwavydb"] = BorderSettingsHandler;
			tagHandlers["brdrdashdotstr"] = BorderSettingsHandler;
			tagHandlers["brdremboss"] = BorderSettingsHandler;
			tagHandlers["brdrengrave"] = BorderSettingsHandler;
			tagHandlers["brdrnone"] = BorderSettingsHandler;
		}

		/// <summary>
		/// Alternative handlers for reading style definitions. They overwrite "cs", "s" and "ts" in
		/// the given dictionary, so calling this on the dictionary filled by InitializeTagHandlers
		/// replaces the body handlers for those three words.
		/// </summary>
		public static void InitializeStyleDefinitionHandlers( Dictionary<string, ControlTagHandler> tagHandlers )
		{
			tagHandlers["cs"] = StyleDefinitionIdHandler;
			tagHandlers["s"] = StyleDefinitionIdHandler;
			tagHandlers["ts"] = StyleDefinitionIdHandler;

			tagHandlers["sbasedon"] = BasedOnStyleHandler;
			tagHandlers["slink"] = LinkedStyleHandler;
			tagHandlers["snext"] = NextParagraphStyleHandler;
			tagHandlers["sqformat"] = IsPrimaryStyleHandler;
			tagHandlers["spriority"] = UIPriorityStyleHandler;
		}

		static void DefaultFontHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "deff" );

			// Stored as "f" followed by the number. For example \deff2 stores "f2".
			context.DefaultFontId = "f" + tag.ValueAsNumber;
		}

		static void DefaultLanguageHandler( RtfTag tag, RtfImportContext context )
		{
			// Both deflang and adeff end here; their values are not stored anywhere.
			Util.EnsureTagName( tag, "deflang", "adeff" );
		}

		static void DocumentLayoutModeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "viewkind" );

			// RtfHelper turns the numeric view kind into a document layout mode.
			context.Document.LayoutMode = RtfHelper.RtfLayoutModeToDocumentLayoutMode( tag.ValueAsNumber );
		}

		static void DocumentPageSizeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "paperw", "paperh" );

			// Each word replaces one dimension and keeps the other from the current default, so
			// paperw and paperh can arrive in either order and both end up applied.
			Size pageSize = context.Document.SectionDefaultPageSize;

			switch( tag.Name )
			{
				case "paperw":
					context.Document.SectionDefaultPageSize = new Size( Unit.TwipToDipF( tag.ValueAsNumber ), pageSize.Height );
					break;
				case "paperh":
					context.Document.SectionDefaultPageSize = new Size( pageSize.Width, Unit.TwipToDipF( tag.ValueAsNumber ) );
					break;
			}
		}

		static void DocumentPageMarginsHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "margl", "margr", "margt", "margb" );

			// Read-modify-write: only the side named by the tag changes and the other three keep
			// their current values. The result of the twip conversion is truncated to int by the
			// cast.
			var margin = context.Document.SectionDefaultPageMargin;

			switch( tag.Name )
			{
				case "margl":
					margin.Left = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "margr":
					margin.Right = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "margt":
					margin.Top = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "margb":
					margin.Bottom = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
			}

			// Assigned back as a whole so the document receives the updated margin.
			context.Document.SectionDefaultPageMargin = margin;
		}

		static void DocumentLadscapeModeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "landscape" );
		}

		static void DocumentTabDefaultWidthHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "deftab" );

			// TwipToDipI gives an integer width directly, unlike the margin handlers, which cast.
			context.Document.DefaultTabWidth = Unit.TwipToDipI( tag.ValueAsNumber );
		}

		static void SectionEndHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sect" );

			// Closing the section is left to the context. The section words that follow apply to
			// whatever the context makes CurrentSection after this call.
			context.HandleSectionEnd();
		}

		static void ResetSectionStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sectd" );
		}

		static void SectionPageSizeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "pgwsxn", "pghsxn" );

			// Converted once before the switch, then only the matching dimension of the section's
			// current actual size is replaced. For example \pgwsxn12240 changes the width to
			// TwipToDipF(12240) and leaves the height as it was.
			float tagValue = Unit.TwipToDipF( tag.ValueAsNumber );
			Size pageSize = context.CurrentSection.ActualPageSize.ToSize();

			switch( tag.Name )
			{
				case "pgwsxn":
					pageSize.Width = tagValue;
					break;
				case "pghsxn":
					pageSize.Height = tagValue;
					break;
			}

			// Converted back to SizeF because ActualPageSize is assigned as a SizeF.
			context.CurrentSection.ActualPageSize = pageSize.ToSizeF();
		}

		static void SectionMarginsHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "marglsxn", "margrsxn", "margtsxn", "margbsxn" );

			// Same read-modify-write as the document margins, but on the current section's actual
			// margin.
			var pageMargin = context.CurrentSection.ActualPageMargin;

			switch( tag.Name )
			{
				case "marglsxn":
					pageMargin.Left = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "margrsxn":
					pageMargin.Right = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "margtsxn":
					pageMargin.Top = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "margbsxn":
					pageMargin.Bottom = ( int )Unit.TwipToDip( tag.ValueAsNumber );
					break;
			}

			context.CurrentSection.ActualPageMargin = pageMargin;
		}

		static void SectionLadscapeModeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "lndscpsxn" );

			// Orientation is set first; afterwards the actual size and margin are re-read from
			// PageSize and PageMargin. Any pgwsxn, pghsxn or margin value already placed in
			// ActualPageSize or ActualPageMargin for this section is replaced by those values.
			context.CurrentSection.PageOrientation = PageOrientation.Rotate90;
			context.CurrentSection.ActualPageSize = context.CurrentSection.PageSize.ToSizeF();
			context.CurrentSection.ActualPageMargin = context.CurrentSection.PageMargin;
		}

		static void SectionDifferentFirstPageHeaderFooterHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "titlepg" );

			// titlepg applies to the current section only.
			context.CurrentSection.HasDifferentFirstPageHeaderFooter = true;
		}

		static void SectionDifferentOddEvenHeaderFooterHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "facingp" );

			// facingp arrives among the section words but sets a flag on the document rather than
			// on CurrentSection.
			context.Document.HasDifferentEvenAndOddHeadersFooters = true;
		}

		static void SectionFirstPageNumberHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "pgnstarts" );

			// Stored as the raw number without conversion.
			context.CurrentSection.FirstPageNumber = tag.ValueAsNumber;
		}

		static void SectionHeaderTopMarginHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "headery" );

			// Header distance from the top edge, converted from twips to an integer.
			context.CurrentSection.HeaderTopMargin = Unit.TwipToDipI( tag.ValueAsNumber );
		}

		static void SectionFooterBottomMarginHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "footery" );

			// Footer distance from the bottom edge, converted the same way as headery.
			context.CurrentSection.FooterBottomMargin = Unit.TwipToDipI( tag.ValueAsNumber );
		}

		static void SectionBreakNewPageHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sbkpage" );

			// Stored on the section being built. sbkeven and sbkodd write the same property, so
			// the last of these three words in a section wins.
			context.CurrentSection.PreviousSectionBreakType = SectionBreakType.NextPage;
		}

		static void SectionBreakEvenPageHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sbkeven" );

			context.CurrentSection.PreviousSectionBreakType = SectionBreakType.EvenPage;
		}

		static void SectionBreakOddPageHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sbkodd" );

			context.CurrentSection.PreviousSectionBreakType = SectionBreakType.OddPage;
		}

		static void ResetParagraphStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "pard" );

			// Clearing the selected border makes BorderSettingsHandler ignore brdr words after
			// \pard until a row or cell border word selects a new border.
			context.CurrentStyle.CurrentBorder = null;
			context.CurrentStyle.CurrentBorderedElementType = BorderedElementType.Paragprah;
			// The border state is cleared before the paragraph style is reset.
			context.CurrentStyle.ResetParagraphStyle();
		}

		static void CenterParagraphAlignementHandler( RtfTag tag, RtfImportContext context )
		{
			// The alignment handlers do not check the tag name. Whichever alignment word comes
			// last sets the alignment.
			context.CurrentStyle.ParagraphStyle.TextAlignment = RadTextAlignment.Center;
		}

		static void LeftParagraphAlignementHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentStyle.ParagraphStyle.TextAlignment = RadTextAlignment.Left;
		}

		static void RightParagraphAlignementHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentStyle.ParagraphStyle.TextAlignment = RadTextAlignment.Right;
		}

		static void JustifyParagraphAlignementHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentStyle.ParagraphStyle.TextAlignment = RadTextAlignment.Justify;
		}

		static void DistributeParagraphAlignementHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentStyle.ParagraphStyle.TextAlignment = RadTextAlignment.Distribute;
		}

		static void ParagraphFirstLineIndentHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "fi" );

			// Converted from twips. Unlike li and ri, flow direction plays no part here.
			context.CurrentStyle.ParagraphStyle.FirstLineIndent = Unit.TwipToDip( tag.ValueAsNumber );
		}

		static void ParagraphFirstLineIndentInCharUnitsHandler( RtfTag tag, RtfImportContext context )
		{

		}

		static void ParagraphLeftIndentHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "li" );

			double value = Unit.TwipToDip( tag.ValueAsNumber );

			// li follows the reading direction: in left-to-right paragraphs it sets LeftIndent,
			// otherwise RightIndent. FlowDirection is read at this moment, so \rtlpar\li720 sets
			// RightIndent to TwipToDip(720) while \li720\rtlpar sets LeftIndent.
			if( context.CurrentStyle.ParagraphStyle.FlowDirection == FlowDirection.LeftToRight )
			{
				context.CurrentStyle.ParagraphStyle.LeftIndent = value;
			}
			else
			{
				context.CurrentStyle.ParagraphStyle.RightIndent = value;
			}
		}

		static void ParagraphLeftIndentBiDirectionalHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "lin" );

			// lin always sets LeftIndent, whatever the flow direction.
			context.CurrentStyle.ParagraphStyle.LeftIndent = Unit.TwipToDip( tag.ValueAsNumber );
		}

		static void ParagraphLeftIndentInCharUnitsHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "culi" );
		}

		static void ParagraphRightIndentHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ri" );

			double value = Unit.TwipToDip( tag.ValueAsNumber );

			// Mirror of li: in left-to-right paragraphs ri sets RightIndent, otherwise LeftIndent.
			// The same ordering rule applies.
			if( context.CurrentStyle.ParagraphStyle.FlowDirection == FlowDirection.LeftToRight )
			{
				context.CurrentStyle.ParagraphStyle.RightIndent = value;
			}
			else
			{
				context.CurrentStyle.ParagraphStyle.LeftIndent = value;
			}
		}

		static void ParagraphRightIndentBiDirectionalHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "rin" );

			// rin always sets RightIndent.
			context.CurrentStyle.ParagraphStyle.RightIndent = Unit.TwipToDip( tag.ValueAsNumber );
		}

		static void ParagraphRightIndentInCharUnitsHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "curi" );
		}

		static void ParagraphSpacingBeforeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sb" );

			// Space before the paragraph, converted from twips.
			context.CurrentStyle.ParagraphStyle.SpacingBefore = Unit.TwipToDip( tag.ValueAsNumber );
		}

		static void ParagraphAutomaticSpacingBeforeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sbauto" );

			// Only the exact text "1" turns automatic spacing on. "0" or a missing value leaves
			// the current setting as it is rather than clearing it.
			if( tag.ValueAsText == "1" )
			{
				context.CurrentStyle.ParagraphStyle.AutomaticSpacingBefore = true;
			}
		}

		static void ParagraphSpacingAfterHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sa" );

			// Space after the paragraph, converted from twips.
			context.CurrentStyle.ParagraphStyle.SpacingAfter = Unit.TwipToDip( tag.ValueAsNumber );
		}

		static void ParagraphAutomaticSpacingAfterHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "saauto" );

			// Same rule as sbauto: only "1" sets the flag, and nothing here clears it.
			if( tag.ValueAsText == "1" )
			{
				context.CurrentStyle.ParagraphStyle.AutomaticSpacingAfter = true;
			}
		}

		static void ParagraphSpacingBeforeInCharUnitsHandler( RtfTag tag, RtfImportContext context )
		{

		}

		static void ParagraphSpacingAfterInCharUnitsHandler( RtfTag tag, RtfImportContext context )
		{

		}

		static void ParagraphLineSpacingHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sl" );

			// A missing or zero value leaves both the line spacing and its type unchanged.
			if( tag.HasValue && tag.ValueAsNumber != 0 )
			{
				// A negative value means an exact line height of its absolute value; a positive
				// value means a minimum. \sl-360 gives Exact with TwipToDip(360), and \sl360 gives
				// AtLeast with the same amount.
				if( tag.ValueAsNumber < 0 )
				{
					context.CurrentStyle.ParagraphStyle.LineSpacingType = LineSpacingType.Exact;
					context.CurrentStyle.ParagraphStyle.LineSpacing = Unit.TwipToDip( -tag.ValueAsNumber );
				}
				else
				{
					context.CurrentStyle.ParagraphStyle.LineSpacingType = LineSpacingType.AtLeast;
					context.CurrentStyle.ParagraphStyle.LineSpacing = Unit.TwipToDip( tag.ValueAsNumber );
				}
			}
		}

		static void ParagraphLineSpacingTypeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "slmult" );

			// \slmult1 turns the spacing stored by a preceding \sl into a multiple. The value goes
			// back to twips and is divided by DEFAULT_LINE_SPACING, and the type becomes Auto.
			// \sl480\slmult1 stores 480 / DEFAULT_LINE_SPACING. \sl must come first, and any other
			// slmult value keeps the Exact or AtLeast result.
			if( tag.ValueAsNumber == 1 )
			{
				double value = Unit.DipToTwip( context.CurrentStyle.ParagraphStyle.LineSpacing );
				value /= RtfHelper.DEFAULT_LINE_SPACING;

				context.CurrentStyle.ParagraphStyle.LineSpacingType = LineSpacingType.Auto;
				context.CurrentStyle.ParagraphStyle.LineSpacing = value;
			}
		}

		static void ParagraphBackgroundHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "cbpat" );

			// Reads the color table through its indexer and does not special-case automatic
			// entries, unlike cf and cb.
			context.CurrentStyle.ParagraphStyle.Background = context.ColorTable[tag.ValueAsNumber].Color;
		}

		static void ParagraphListIdHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ls" );

			// The number is resolved through the list override table, which returns the document
			// list the paragraph will belong to.
			context.CurrentStyle.CurrentList = context.ListOverrideTable.GetDocumentList( tag.ValueAsNumber );
		}

		static void ParagraphListLevelHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ilvl" );

			// The level is kept as the raw number and used together with the list chosen by \ls.
			context.CurrentStyle.CurrentListLevel = tag.ValueAsNumber;
		}

		static void TabStopTypeHandler( RtfTag tag, RtfImportContext context )
		{
			// Registered for three names, so the name is not checked. RtfHelper maps it to a type,
			// which stays pending until \tx.
			context.CurrentStyle.CurrentTabStop.Type = RtfHelper.RtfTagToTabStopType( tag.Name );
		}

		static void TabStopPositionHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "tx" );

			// The position completes the pending stop, which is built and added to the paragraph's
			// tab stops and then reset. \tqr\tx5000 adds a stop of the tqr type at
			// TwipToDipI(5000), and a following \tx6000 on its own uses the reset type.
			context.CurrentStyle.CurrentTabStop.Position = Unit.TwipToDipI( tag.ValueAsNumber );
			context.CurrentStyle.ParagraphStyle.TabStops.Add( context.CurrentStyle.CurrentTabStop.GetTabStop() );
			context.CurrentStyle.ResetTabStop();
		}		

		static void ParagraphLTRHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ltrpar" );

			// Set before li or ri to make those words use the left-to-right mapping.
			context.CurrentStyle.ParagraphStyle.FlowDirection = FlowDirection.LeftToRight;
		}

		static void ParagraphRTLHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "rtlpar" );

			// Set before li or ri to make those words swap to the opposite indent.
			context.CurrentStyle.ParagraphStyle.FlowDirection = FlowDirection.RightToLeft;
		}

		static void SpanResetFormattingHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "plain" );

			// \plain resets only span formatting; paragraph, row and hidden state are untouched.
			context.CurrentStyle.ResetSpanStyle();
		}

		static void SpanBaselineAlignmentHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sub", "super", "nosupersub" );

			// The initial Baseline already covers nosupersub. Each word replaces the previous
			// alignment instead of combining with it.
			BaselineAlignment value = BaselineAlignment.Baseline;

			switch( tag.Name )
			{
				case "sub":
					value = BaselineAlignment.Subscript;
					break;
				case "super":
					value= BaselineAlignment.Superscript;
					break;
				case "nosupersub":
					value = BaselineAlignment.Baseline;
					break;
			}

			context.CurrentStyle.SpanStyle.BaselineAlignment = value;
		}

		static void SpanBoldHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "b" );

			// \b or \b1 turns bold on, as does any other nonzero value; only an explicit \b0 gives
			// normal weight.
			context.CurrentStyle.SpanStyle.FontWeight = ( tag.HasValue && tag.ValueAsNumber == 0 ) ? FontWeights.Normal : FontWeights.Bold;
		}

		static void SpanItalicHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "i" );

			// Same rule as bold: only \i0 turns italic off.
			context.CurrentStyle.SpanStyle.FontStyle = ( tag.HasValue && tag.ValueAsNumber == 0 ) ? FontStyles.Normal : FontStyles.Italic;
		}

		static void SpanStrikethroughHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "strike", "striked" );

			// strike and striked share this rule: any form except an explicit zero turns
			// strikethrough on.
			context.CurrentStyle.SpanStyle.Strikethrough = !tag.HasValue || tag.ValueAsNumber != 0;
		}

		static void SpanHighlightColorHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "cb", "highlight" );

			RtfColor value;
			// TryGetColor means an index missing from the color table leaves the highlight
			// unchanged. An automatic entry becomes Transparent.
			if( context.ColorTable.TryGetColor( tag.ValueAsNumber, out value ) )
			{
				context.CurrentStyle.SpanStyle.HighlightColor = value.IsAutomatic ? Colors.Transparent : value.Color;
			}
		}

		static void SpanForecolorHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "cf" );

			RtfColor value;
			if( context.ColorTable.TryGetColor( tag.ValueAsNumber, out value ) )
			{
				// An index not in the table changes nothing; an automatic entry becomes Black.
				context.CurrentStyle.SpanStyle.ForeColor = value.IsAutomatic ? Colors.Black : value.Color;
			}
		}		

		static void SpanFontSizeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "fs" );

			// \fs is in half-points and is divided as a double, so odd values keep the half. \fs23
			// gives 11.5 points, which PointToDip then converts.
			double fontSize = ( double )tag.ValueAsNumber / 2;
			fontSize = Unit.PointToDip( fontSize );
			context.CurrentStyle.SpanStyle.FontSize = fontSize;
		}

		static void SpanFontHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "f" );

			// The family is resolved from the font table using the tag's full name rather than its
			// number alone.
			context.CurrentStyle.SpanStyle.FontFamily = context.FontTable.GetFontFamily( tag.FullName, context, true );
		}

		static void SpanClearUnderlineHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ulnone" );

			context.CurrentStyle.SpanStyle.UnderlineDecoration = UnderlineTypes.None;
		}

		static void SpanUnderlineColorHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ulc" );

			// Uses the color table's indexer directly, without the TryGetColor check used by cf.
			context.CurrentStyle.SpanStyle.UnderlineColor = context.ColorTable[tag.ValueAsNumber].Color;
		}

		static void SpanUnderlineHandler( RtfTag tag, RtfImportContext context )
		{
			IUnderlineUIDecorationProvider value;
			// No tag name check here because many underline names share this method. An explicit
			// zero turns the underline off; otherwise RtfHelper picks the decoration that matches
			// the specific name.
			if( tag.HasValue && tag.ValueAsNumber == 0 )
			{
				value = UnderlineTypes.None;
			}
			else
			{
				value = RtfHelper.RtfTagToUndelineDecoration( tag.Name );
			}
			context.CurrentStyle.SpanStyle.UnderlineDecoration = value;
		}

		static void SpanLTRHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ltrch" );

			// Direction for the following text runs, kept separate from the paragraph's direction.
			context.CurrentStyle.SpanStyle.FlowDirection = FlowDirection.LeftToRight;
		}

		static void SpanRTLHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "rtlch" );

			// Right-to-left direction for following text runs; paragraph direction is set
			// separately by rtlpar.
			context.CurrentStyle.SpanStyle.FlowDirection = FlowDirection.RightToLeft;
		}

		static void SpanHiddenHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "v" );

			// Hidden state is stored on CurrentStyle rather than on SpanStyle, and only an
			// explicit \v0 turns it off.
			context.CurrentStyle.IsHidden = !tag.HasValue || tag.ValueAsNumber != 0;
		}

		static void ParagraphInTableHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "intbl" );

			// intbl always sets the nesting level to 1. An \itap that follows overrides it, while
			// an \itap placed before \intbl would be reset to 1.
			context.CurrentStyle.IsInTable = true;
			context.CurrentStyle.CurrentNestingLevel = 1;
		}

		static void ParagraphNestingLevelHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "itap" );

			// The nesting depth is stored as the raw number.
			context.CurrentStyle.CurrentNestingLevel = tag.ValueAsNumber;
		}

		static void ParagraphEndHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "par" );

			// Ending a paragraph is left to the context, which works with the style state
			// collected so far.
			context.HandleParagraphEnd();
		}

		static void RowEndHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "row", "nestrow" );

			// row and nestrow both end here; the nesting level set by itap is left to the context
			// to interpret.
			context.HandleRowEnd();
		}

		static void CellEndHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "cell", "nestcell" );

			// cell and nestcell share this path, like the row words.
			context.HandleCellEnd();
		}

		static void PageBreakHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "page" );

			// Breaks are added without applying the current span style, unlike the character spans
			// below.
			context.AddInline( new Break( BreakType.PageBreak ) );
		}

		static void LineBreakHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "line" );

			context.AddInline( new Break( BreakType.LineBreak ) );
		}

		static void ResetRowSettingsHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "trowd", "tsrowd" );

			// Row reset goes through CurrentStyle, which owns the row style that CurrentRowStyle
			// exposes to the other handlers.
			context.CurrentStyle.ResetRowStyle();
		}

		static void ResetCellSettingsHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "tcelld" );

			// Making sure a cell style exists first means \tcelld can appear before any other cell
			// word and still have something to reset.
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			context.CurrentRowStyle.CurrentCellStyle.ResetDefaults();
		}

		static void RowBordersHandler( RtfTag tag, RtfImportContext context )
		{
			// Chooses which side of the row border set receives the following brdr words. Only the
			// registered names reach here, so the exception fires only if a new name is registered
			// without a matching case.
			switch( tag.Name )
			{
				case "trbrdrt":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.Borders.Top;
					break;
				case "trbrdrl":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.Borders.Left;
					break;
				case "trbrdrb":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.Borders.Bottom;
					break;
				case "trbrdrr":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.Borders.Right;
					break;
				case "trbrdrh":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.Borders.InnerHorizontal;
					break;
				case "trbrdrv":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.Borders.InnerVertical;
					break;
				default:
					throw new RtfUnexpectedElementException( "RowBorders control word", tag.Name );
			}

			// Recorded after the selection so the border handling knows the selected border
			// belongs to a row.
			context.CurrentStyle.CurrentBorderedElementType = BorderedElementType.TableRow;
		}

		static void CellBordersHandler( RtfTag tag, RtfImportContext context )
		{
			// The cell style must exist before its Borders are read.
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			switch( tag.Name )
			{
				case "clbrdrt":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.CurrentCellStyle.Borders.Top;
					break;
				case "clbrdrl":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.CurrentCellStyle.Borders.Left;
					break;
				case "clbrdrb":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.CurrentCellStyle.Borders.Bottom;
					break;
				case "clbrdrr":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.CurrentCellStyle.Borders.Right;
					break;
				case "cldgll":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.CurrentCellStyle.Borders.DiagonalLowerLeft;
					break;
				case "cldglu":
					context.CurrentStyle.CurrentBorder = context.CurrentRowStyle.CurrentCellStyle.Borders.DiagonalUpperLeft;
					break;
				default:
					throw new RtfUnexpectedElementException( "CellBorders control word", tag.Name );
			}

			// Marks the selected border as belonging to a cell, as the row selector does for rows.
			context.CurrentStyle.CurrentBorderedElementType = BorderedElementType.TableCell;
		}

		static void CellSettingsHandler( RtfTag tag, RtfImportContext context )
		{
			// Every cell word first makes sure a current cell style exists to write into.
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			switch( tag.Name )
			{
				case "clvertalt":
				case "tsvertalt":
					context.CurrentRowStyle.CurrentCellStyle.VerticalAlignment = RadVerticalAlignment.Top;
					break;
				case "clvertalc":
				case "tsvertalc":
					context.CurrentRowStyle.CurrentCellStyle.VerticalAlignment = RadVerticalAlignment.Center;
					break;
				case "clvertalb":
				case "tsvertalb":
					context.CurrentRowStyle.CurrentCellStyle.VerticalAlignment = RadVerticalAlignment.Bottom;
					break;
				case "clcbpat":
				case "clcbpatraw":
				case "tscellcbpat":
					// All three background words write the same field through the color table's
					// indexer.
					context.CurrentRowStyle.CurrentCellStyle.Background = context.ColorTable[tag.ValueAsNumber].Color;
					break;
				case "clcfpat":
				case "clcfpatraw":
					context.CurrentRowStyle.CurrentCellStyle.SecondBackground = context.ColorTable[tag.ValueAsNumber].Color;
					break;
				case "clshdng":
				case "clshdngraw":
					// The shading value is stored as the raw number.
					context.CurrentRowStyle.CurrentCellStyle.ShandingPercent = tag.ValueAsNumber;
					break;
				case "cellx":
					// \cellx records the cell's right boundary as the raw twip value, without
					// conversion, and locks the cell style. In RTF, \cellx closes a cell
					// definition.
					context.CurrentRowStyle.CurrentCellStyle.CellXBoundry = tag.ValueAsNumber;
					context.CurrentRowStyle.CurrentCellStyle.IsLocked = true;
					break;
				case "clwWidth":
					// Preferred width value and unit type arrive as separate words and are stored
					// raw, to be combined later.
					context.CurrentRowStyle.CurrentCellStyle.PreferredWidthValue = tag.ValueAsNumber;
					break;
				case "clftsWidth":
					context.CurrentRowStyle.CurrentCellStyle.PreferredWidthUnitType = tag.ValueAsNumber;
					break;
				default:
					throw new RtfUnexpectedElementException( "CellSettings control word", tag.Name );
			}
		}

		static void CellMergeSettingsHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			// Merge flags are only ever set to true here; nothing in this class sets them back to
			// false.
			switch( tag.Name )
			{
				case "clmgf":
					context.CurrentRowStyle.CurrentCellStyle.IsFirstInHorizontalRange = true;
					break;
				case "clmrg":
					context.CurrentRowStyle.CurrentCellStyle.IsInHorizontalRange = true;
					break;
				case "clvmgf":
					context.CurrentRowStyle.CurrentCellStyle.IsFirstInVerticalRange = true;
					break;
				case "clvmrg":
					context.CurrentRowStyle.CurrentCellStyle.IsInVerticalRange = true;
					break;
				default:
					throw new RtfUnexpectedElementException( "CellMergeSettings control word", tag.Name );
			}
		}

		static void CellPaddingHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			// The clpad words store a raw padding value and the clpadf words store a unit type
			// code. Both stay in RTF units.
			switch( tag.Name )
			{
				case "clpadt":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Left.Value = tag.ValueAsNumber;
					break;
				case "clpadl":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Top.Value = tag.ValueAsNumber;
					break;
				case "clpadr":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Right.Value = tag.ValueAsNumber;
					break;
				case "clpadb":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Bottom.Value = tag.ValueAsNumber;
					break;
				case "clpadft":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Left.UnitType = tag.ValueAsNumber;
					break;
				case "clpadfl":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Top.UnitType = tag.ValueAsNumber;
					break;
				case "clpadfr":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Right.UnitType = tag.ValueAsNumber;
					break;
				case "clpadfb":
					context.CurrentRowStyle.CurrentCellStyle.Padding.Bottom.UnitType = tag.ValueAsNumber;
					break;
				default:
					throw new RtfUnexpectedElementException( "cell padding control word", tag.Name );
			}
		}

		static void RowCellSpacingHandler( RtfTag tag, RtfImportContext context )
		{
			// The cell style is ensured even though these words write to the row's
			// DefaultCellSpacing.
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			// The trspd words store a raw RtfValue and the trspdf words store a unit type code,
			// per side.
			switch( tag.Name )
			{
				case "trspdl":
					context.CurrentRowStyle.DefaultCellSpacing.Left.RtfValue = tag.ValueAsNumber;
					break;
				case "trspdt":
					context.CurrentRowStyle.DefaultCellSpacing.Top.RtfValue = tag.ValueAsNumber;
					break;
				case "trspdr":
					context.CurrentRowStyle.DefaultCellSpacing.Right.RtfValue = tag.ValueAsNumber;
					break;
				case "trspdb":
					context.CurrentRowStyle.DefaultCellSpacing.Bottom.RtfValue = tag.ValueAsNumber;
					break;
				case "trspdfl":
					context.CurrentRowStyle.DefaultCellSpacing.Left.UnitType = tag.ValueAsNumber;
					break;
				case "trspdft":
					context.CurrentRowStyle.DefaultCellSpacing.Top.UnitType = tag.ValueAsNumber;
					break;
				case "trspdfr":
					context.CurrentRowStyle.DefaultCellSpacing.Right.UnitType = tag.ValueAsNumber;
					break;
				case "trspdfb":
					context.CurrentRowStyle.DefaultCellSpacing.Bottom.UnitType = tag.ValueAsNumber;
					break;
				default:
					throw new RtfUnexpectedElementException( "cell spacing control word", tag.Name );
			}
		}

		static void RowCellPaddingHandler( RtfTag tag, RtfImportContext context )
		{
			context.CurrentRowStyle.EnsureCurrentCellStyle();

			// Row-level default padding, stored as raw value and unit type per side like the cell
			// padding words.
			switch( tag.Name )
			{
				case "trpaddl":
					context.CurrentRowStyle.CellPadding.Left.Value = tag.ValueAsNumber;
					break;
				case "trpaddt":
					context.CurrentRowStyle.CellPadding.Top.Value = tag.ValueAsNumber;
					break;
				case "trpaddr":
					context.CurrentRowStyle.CellPadding.Right.Value = tag.ValueAsNumber;
					break;
				case "trpaddb":
					context.CurrentRowStyle.CellPadding.Bottom.Value = tag.ValueAsNumber;
					break;
				case "trpaddfl":
					context.CurrentRowStyle.CellPadding.Left.UnitType = tag.ValueAsNumber;
					break;
				case "trpaddft":
					context.CurrentRowStyle.CellPadding.Top.UnitType = tag.ValueAsNumber;
					break;
				case "trpaddfr":
					context.CurrentRowStyle.CellPadding.Right.UnitType = tag.ValueAsNumber;
					break;
				case "trpaddfb":
					context.CurrentRowStyle.CellPadding.Bottom.UnitType = tag.ValueAsNumber;
					break;
				default:
					throw new RtfUnexpectedElementException( "cell spacing control word", tag.Name );
			}
		}

		static void RowSettingsHandler( RtfTag tag, RtfImportContext context )
		{
			switch( tag.Name )
			{
				case "trrh":
					// A missing or zero height leaves RowHeight unchanged. Math.Abs drops the
					// sign, so \trrh-400 and \trrh400 both give TwipToDip(400).
					if( tag.HasValue && tag.ValueAsNumber != 0 )
					{
						int rowHeight = Math.Abs( tag.ValueAsNumber );
						context.CurrentRowStyle.RowHeight = Unit.TwipToDip( rowHeight );
					}
					break;
				case "trgaph":
					// trgaph is converted from twips, unlike the raw width values below.
					context.CurrentRowStyle.DefaultCellPadding = Unit.TwipToDip( tag.ValueAsNumber );
					break;
				case "trwWidth":
					context.CurrentRowStyle.PreferredWidthValue = tag.ValueAsNumber;
					break;
				case "trftsWidth":
					context.CurrentRowStyle.PreferredWidthUnitType = tag.ValueAsNumber;
					break;
				case "trautofit":
					// Only the value 1 selects AutoFit; any other value, including 0, selects
					// FixedWidth.
					context.CurrentRowStyle.AutoFit = tag.ValueAsNumber == 1 ? TableLayoutMode.AutoFit : TableLayoutMode.FixedWidth;
					break;
				default:
					throw new RtfUnexpectedElementException( "row settings control word", tag.Name );
			}
		}

		static void BorderSettingsHandler( RtfTag tag, RtfImportContext context )
		{
			// Without a selected border, which is the state right after \pard, brdr words are
			// ignored.
			if( context.CurrentStyle.CurrentBorder != null )
			{
				context.CurrentStyle.CurrentBorder.HandleTag( tag, context );
			}
		}

		static void RowLTRHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ltrrow" );

			context.CurrentRowStyle.FlowDirection = FlowDirection.LeftToRight;
		}

		static void RowRTLHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "rtlrow" );

			// rtlrow and taprtl both end up setting the row's flow direction.
			context.CurrentRowStyle.FlowDirection = FlowDirection.RightToLeft;
		}

		static void TableRTLHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "taprtl" );

			context.CurrentRowStyle.FlowDirection = FlowDirection.RightToLeft;
		}

		static void TableIndentHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "tblind" );

			// The indent is stored raw; its unit comes separately from \tblindtype.
			context.CurrentRowStyle.TableIndentValue = tag.ValueAsNumber;
		}

		static void TableIndentTypeHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "tblindtype" );

			context.CurrentRowStyle.TableIndentType = tag.ValueAsNumber;
		}

		static void TableRowPositionHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "trleft" );

			// trleft is stored as the raw twip value.
			context.CurrentRowStyle.TableRowPosition = tag.ValueAsNumber;
		}

		static void TableAlignemntHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "trql", "trqc", "trqr" );

			// RtfHelper maps the tag name to the horizontal alignment.
			context.CurrentRowStyle.TableHorizontalAlignment = RtfHelper.GetTableHorzontalAlignmentFormRtf( tag.Name );
		}

		static void StyleDefinitionIdHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "cs", "s", "ts" );

			// While a definition is being read, cs, s and ts only record its numeric id.
			context.CurrentStyle.StyleDefinitionInfo.StyleId = tag.ValueAsNumber;
		}

		static void BasedOnStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sbasedon" );

			// Parent style id, kept as a number to be resolved later.
			context.CurrentStyle.StyleDefinitionInfo.BasedOnStyleId = tag.ValueAsNumber;
		}

		static void LinkedStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "slink" );

			// Linked style id, kept as a number to be resolved later.
			context.CurrentStyle.StyleDefinitionInfo.LinkedStyleId = tag.ValueAsNumber;
		}

		static void NextParagraphStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "snext" );

			// Id of the style for the following paragraph, kept as a number to be resolved later.
			context.CurrentStyle.StyleDefinitionInfo.NextStyleId = tag.ValueAsNumber;
		}

		static void IsPrimaryStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "sqformat" );

			// sqformat carries no value; its presence alone marks the style as primary.
			context.CurrentStyle.StyleDefinitionInfo.IsPrimary = true;
		}

		static void UIPriorityStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "spriority" );

			context.CurrentStyle.StyleDefinitionInfo.UIPriority = tag.ValueAsNumber;
		}

		static void CharacterStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "cs" );

			// An unknown id, or a style of another type, is ignored and leaves the current
			// character style as it is.
			StyleDefinition style = context.StylesTable.GetStyleById( tag.ValueAsNumber );

			if( style != null && style.Type == StyleType.Character )
			{
				context.CurrentStyle.SpanStyleDefinition = style;
			}
		}

		static void ParagraphStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "s" );

			StyleDefinition style = context.StylesTable.GetStyleById( tag.ValueAsNumber );

			// Same lookup as cs, but only a paragraph style is accepted.
			if( style != null && style.Type == StyleType.Paragraph )
			{
				context.CurrentStyle.ParagraphStyleDefinition = style;
			}
		}

		static void TableStyleHandler( RtfTag tag, RtfImportContext context )
		{
			Util.EnsureTagName( tag, "ts" );

			StyleDefinition style = context.StylesTable.GetStyleById( tag.ValueAsNumber );

			// A table style is stored on the current row style rather than on the paragraph state.
			if( style != null && style.Type == StyleType.Table )
			{
				context.CurrentRowStyle.TableStyleDefinition = style;
			}
		}

		static void TabHandler( RtfTag tag, RtfImportContext context )
		{
			// The current style is applied before the span is added, so the tab carries the active
			// font and other span formatting.
			Span span = new Span( "\t" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void EnDashHandler( RtfTag tag, RtfImportContext context )
		{
			// An en dash span is styled and appended the same way as the tab.
			Span span = new Span( "\u2013" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void EmDashHandler( RtfTag tag, RtfImportContext context )
		{
			// An em dash span is styled and appended the same way as the tab.
			Span span = new Span( "\u2014" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void EnSpaceHandler( RtfTag tag, RtfImportContext context )
		{
			// An en space span is styled and appended the same way as the tab.
			Span span = new Span( "\u2002" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void EmSpaceHandler( RtfTag tag, RtfImportContext context )
		{
			// An em space span is styled and appended the same way as the tab.
			Span span = new Span( "\u2003" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void NonBreakingHyphenHandler( RtfTag tag, RtfImportContext context )
		{
			Span span = new Span( "\u2013" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void RightSingleQuoteHandler( RtfTag tag, RtfImportContext context )
		{
			// A right single quote span is styled and appended the same way as the tab.
			Span span = new Span( "\u2019" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void LeftSingleQuoteHandler( RtfTag tag, RtfImportContext context )
		{
			// A left single quote span is styled and appended the same way as the tab.
			Span span = new Span( "\u2018" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void RightDoubleQuoteHandler( RtfTag tag, RtfImportContext context )
		{
			// A right double quote span is styled and appended the same way as the tab.
			Span span = new Span( "\u201D" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void LeftDoubleQuoteHandler( RtfTag tag, RtfImportContext context )
		{
			// A left double quote span is styled and appended the same way as the tab.
			Span span = new Span( "\u201C" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		static void BulletCharHandler( RtfTag tag, RtfImportContext context )
		{
			// A bullet span is styled and appended the same way as the other character words.
			Span span = new Span( "\u2022" );
			context.CurrentStyle.ApplyStyleToSpan( span );

			context.AddInline( span );
		}

		#endregion
	}
}
