/*
 * Turns a plain code string into a syntax-coloured DocumentFragment. Registered taggers, keyed by
 * CodeLanguage, find classified text ranges in a freshly built document. Registered character
 * styles, keyed by classification type and language with a shared fallback key, decide the look of
 * each range. GetFormattedFragment builds the document as a one-cell table wrapped in a code
 * annotation range. The preview path puts the lines straight into a section. Both paths then run
 * ApplyFormatting, and the constructor fills both dictionaries with built-in styles and four
 * languages before any caller can change them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor.ColorEditor;
using DocumentModel = Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Model.Code
{
	public class CodeFormatter
	{
		private const char Space = ' ';
		/// <summary>
		/// Fallback language slot: styles registered without a language go under this key, and
		/// GetStyleDefinition looks here when no language-specific entry exists.
		/// </summary>
		private static readonly CodeLanguage defaultLanguageKey;

		/// <summary>
		/// Styles per classification type and language; every value is a character style, as both
		/// register overloads check.
		/// </summary>
		private readonly Dictionary<CodeAndTypeKey, StyleDefinition> classificationTypeToStyleDefinition;
		/// <summary>
		/// Tagger per language; CodeLanguage compares by Name, so two instances with the same name
		/// share one entry.
		/// </summary>
		private readonly Dictionary<CodeLanguage, ITagger<ClassificationTag>> codeLanguageTaggers;

		public CodeFormatter()
		{
			this.classificationTypeToStyleDefinition = new Dictionary<CodeAndTypeKey, StyleDefinition>();
			this.codeLanguageTaggers = new Dictionary<CodeLanguage, ITagger<ClassificationTag>>();
			this.InitializeDefaultClassificationTypes();
			this.InitializeDefaultCodeLanguages();
		}

		public void RegisterCodeLanguage(CodeLanguage codeLanguage, ITagger<ClassificationTag> tagger)
		{
			// Dictionary.Add throws ArgumentException if a language with the same Name is already
			// registered, the four built-in ones included, so a tagger must be unregistered before
			// it can be replaced.
			this.codeLanguageTaggers.Add(codeLanguage, tagger);
		}

		public void UnregisterCodeLanguage(CodeLanguage codeLanguage)
		{
			// Removing a language that is not registered does nothing.
			this.codeLanguageTaggers.Remove(codeLanguage);
		}

		public void RegisterClassificationType(ClassificationType type, StyleDefinition styleDefinition)
		{
			// The check runs here and again in the overload, so a paragraph or table style fails
			// before anything is stored.
			Guard.ThrowExceptionIfConditionNotSatisfied(styleDefinition.Type == StyleType.Character, true, "Style definition should be of type character!");
			this.RegisterClassificationType(type, defaultLanguageKey, styleDefinition);
		}

		public void RegisterClassificationType(ClassificationType type, CodeLanguage codeLanguage, StyleDefinition styleDefinition)
		{
			Guard.ThrowExceptionIfConditionNotSatisfied(styleDefinition.Type == StyleType.Character, true, "Style definition should be of type character!");
			// Registering an equal key a second time makes Dictionary.Add throw, so an existing
			// entry must be unregistered first.
			this.classificationTypeToStyleDefinition.Add(new CodeAndTypeKey(type, codeLanguage), styleDefinition);
		}

		public void UnregisterClassificationType(ClassificationType type)
		{
			this.UnregisterClassificationType(type, defaultLanguageKey);
		}

		public void UnregisterClassificationType(ClassificationType type, CodeLanguage codeLanguage)
		{
			this.classificationTypeToStyleDefinition.Remove(new CodeAndTypeKey(type, codeLanguage));
		}

		public IEnumerable<CodeLanguage> GetCodeLanguages()
		{
			// Returns the live key collection, so it reflects later register and unregister calls,
			// and changing the registrations while enumerating it throws.
			return this.codeLanguageTaggers.Keys;
		}

		public DocumentFragment GetFormattedFragment(string code, CodeFormattingSettings settings)
		{
			RadDocument document = this.GetDocument(code, settings);

			// Colouring runs on the finished document, so the tagger sees the same paragraphs that
			// end up in the fragment.
			this.ApplyFormatting(document, settings);

			DocumentFragment fragment = new DocumentFragment(document);
			// Lists exist only when line numbering was applied; without numbering this loop does
			// nothing.
			foreach (DocumentList documentList in fragment.DocumentLists.Values)
			{
				documentList.NewListOnInsert = true;
			}
			return fragment;
		}

		internal DocumentFragment GetFormattedFragmentForPreview(string code, CodeFormattingSettings settings)
		{
			// Unlike GetFormattedFragment, no table, annotation range or NewListOnInsert flag is
			// added, so the fragment holds only the styled, optionally numbered lines.
			RadDocument document = this.GetPreviewDocument(code, settings);
			this.ApplyFormatting(document, settings);
			DocumentFragment fragment = new DocumentFragment(document);
			return fragment;
		}

		internal ITagger<ClassificationTag> GetTagger(CodeLanguage codeLanguage)
		{
			// Returns null for an unregistered language, which makes ApplyFormatting leave the
			// text unstyled.
			return this.codeLanguageTaggers.GetValueOrNull(codeLanguage);
		}

		private void InitializeDefaultClassificationTypes()
		{
			// Built-in styles are marked neither custom nor primary. The keyword definition is
			// shared by Keyword and PreprocessorKeyword below, while Method and Data get separate
			// definitions with the same colour.
			StyleDefinition keywordDefinition = new StyleDefinition(ClassificationTypes.Keyword.Name, StyleType.Character) { IsCustom = false, IsPrimary = false };
			keywordDefinition.SpanProperties.ForeColor = Colors.Blue;
			StyleDefinition commentDefinition = new StyleDefinition(ClassificationTypes.Comment.Name, StyleType.Character);
			commentDefinition.SpanProperties.ForeColor = ColorConverter.ColorFromString("008200");
			commentDefinition.IsCustom = false; commentDefinition.IsPrimary = false;
			StyleDefinition stringLiteralDefinition = new StyleDefinition(ClassificationTypes.StringLiteral.Name, StyleType.Character);
			stringLiteralDefinition.SpanProperties.ForeColor = ColorConverter.ColorFromString("A31515");
			stringLiteralDefinition.IsCustom = false; stringLiteralDefinition.IsPrimary = false;
			StyleDefinition methodDefinition = new StyleDefinition(ClassificationTypes.Method.Name, StyleType.Character);
			methodDefinition.SpanProperties.ForeColor = ColorConverter.ColorFromString("ff1493");
			methodDefinition.IsCustom = false; methodDefinition.IsPrimary = false;
			StyleDefinition variableDefinition = new StyleDefinition(ClassificationTypes.Variable.Name, StyleType.Character);
			variableDefinition.SpanProperties.ForeColor = ColorConverter.ColorFromString("aa7700");
			variableDefinition.IsCustom = false; variableDefinition.IsPrimary = false;
			StyleDefinition attributesDefinition = new StyleDefinition(ClassificationTypes.Attributes.Name, StyleType.Character);
			attributesDefinition.SpanProperties.ForeColor = Colors.Gray;
			attributesDefinition.IsCustom = false; attributesDefinition.IsPrimary = false;
			StyleDefinition dataDefinition = new StyleDefinition(ClassificationTypes.Data.Name, StyleType.Character);
			dataDefinition.SpanProperties.ForeColor = ColorConverter.ColorFromString("ff1493");
			dataDefinition.IsCustom = false; dataDefinition.IsPrimary = false;

			// All defaults go under the fallback language key, so they apply to every language
			// that has no override of its own.
			this.RegisterClassificationType(ClassificationTypes.Attributes, attributesDefinition);
			this.RegisterClassificationType(ClassificationTypes.Comment, commentDefinition);
			this.RegisterClassificationType(ClassificationTypes.Data, dataDefinition);
			this.RegisterClassificationType(ClassificationTypes.Keyword, keywordDefinition);
			this.RegisterClassificationType(ClassificationTypes.StringLiteral, stringLiteralDefinition);
			this.RegisterClassificationType(ClassificationTypes.PreprocessorKeyword, keywordDefinition);
			this.RegisterClassificationType(ClassificationTypes.Method, methodDefinition);
			this.RegisterClassificationType(ClassificationTypes.Variable, variableDefinition);
		}

		private void InitializeDefaultCodeLanguages()
		{
			// Because RegisterCodeLanguage uses Add, these four names are taken before any caller
			// registers languages.
			this.RegisterCodeLanguage(CodeLanguages.CSharp, DefaultTaggers.CSharpTagger);
			this.RegisterCodeLanguage(CodeLanguages.JavaScript, DefaultTaggers.JavaScriptTagger);
			this.RegisterCodeLanguage(CodeLanguages.Php, DefaultTaggers.PhpTagger);
			this.RegisterCodeLanguage(CodeLanguages.Xml, DefaultTaggers.XmlTagger);
		}

		private RadDocument GetDocument(string code, CodeFormattingSettings settings)
		{
			RadDocument document = new RadDocument();
			document.History.IsEnabled = true;

			Section section = new Section();
			document.Sections.Add(section);

			// A single fixed-structure cell is the code block container; all code paragraphs go
			// into it.
			Table codeBlock = new Table(1, 1) { HasFixedStructure = true };
			codeBlock.StyleName = RadDocumentDefaultStyles.CodeBlockStyleName;

			TableCell blockContainer = codeBlock.Rows.First.Cells.First;

			this.AddCodeParagraphsToBlockContainer(blockContainer, code, settings);

			// The empty paragraph is added before the table, so the section does not start with
			// the table.
			section.Blocks.Add(new Paragraph());
			section.Blocks.Add(codeBlock);

			// Measuring first gives the document a layout for the caret moves and selection below
			// to work on.
			document.MeasureAndArrangeInDefaultSize();

			RadDocumentEditor editor = new RadDocumentEditor(document);
			// The caret is placed in the cell and the selection then spans its first to last
			// position, so the list style and annotation range cover every code line.
			document.CaretPosition.MoveToStartOfDocumentElement(blockContainer);
			if (editor.Document.CaretPosition.IsPositionInsideTable)
			{
				editor.Document.CaretPosition.MoveToFirstPositionInTableCell();
				editor.Document.Selection.SetSelectionStart(editor.Document.CaretPosition);

				editor.Document.CaretPosition.MoveToLastPositionInTableCell();
				editor.Document.Selection.AddSelectionEnd(editor.Document.CaretPosition);

				if (settings.IsLineNumberingEnabled)
				{
					ListStyle listStyle = GetListStyle();
					editor.ChangeParagraphListStyle(listStyle);
				}

				// The annotation range around the selected lines records the language name and
				// both flags.
				CodeAnnotationRangeStart start = new CodeAnnotationRangeStart()
				{
					Language = settings.CodeLanguage.Name,
					IsLineNumberingEnabled = settings.IsLineNumberingEnabled,
					IsAlternatingLinesEnabled = settings.IsAlternatingLinesEnabled
				};
				CodeAnnotationRangeEnd end = new CodeAnnotationRangeEnd();
				editor.InsertAnnotationRange(start, end);
			}
			else
			{
				// Reached only when the caret did not land in the table cell; no document is
				// returned then.
				throw new NotSupportedException("The caret position is not in code block parent table!");
			}
			editor.Document.Selection.Clear();

			return document;
		}

		private RadDocument GetPreviewDocument(string code, CodeFormattingSettings settings)
		{
			RadDocument document = new RadDocument();
			document.History.IsEnabled = true;

			Section section = new Section();
			document.Sections.Add(section);

			this.AddCodeParagraphsToBlockContainer(section, code, settings);

			document.MeasureAndArrangeInDefaultSize();

			// Numbering selects the whole document, since here the code lines are the section's
			// only content.
			if (settings.IsLineNumberingEnabled)
			{
				RadDocumentEditor editor = new RadDocumentEditor(document);
				editor.Document.Selection.SelectAll();
				ListStyle listStyle = GetListStyle();
				editor.ChangeParagraphListStyle(listStyle);
				editor.Document.Selection.Clear();
			}

			return document;
		}

		private void AddCodeParagraphsToBlockContainer(BlockContainerBase blockContainer, string code, CodeFormattingSettings settings)
		{
			code = TelerikHelper.CleanUpNewLines(code);
			// codeOffset becomes the smallest count of leading spaces over all lines with
			// non-space text; starting at int.MaxValue lets the first such line set it.
			int codeOffset = int.MaxValue;
			List<string> lines = new List<string>();
			using (StringReader reader = new StringReader(code))
			{
				string line;
				while ((line = reader.ReadLine()) != null)
				{
					lines.Add(line);
					int offset = 0;
					// Counts leading spaces only, not tabs, and stops early at the current
					// minimum, since counting further cannot lower it. A line of only spaces ends
					// with offset equal to its length and fails the check below, so blank lines
					// never set the indentation.
					for (; offset < line.Length && line[offset] == Space && offset < codeOffset; offset++)
					{
					}
					if (offset < line.Length)
					{
						codeOffset = Math.Min(codeOffset, offset);
					}
				}
			}
			// No line had non-space text (empty input or only blank lines), so nothing is trimmed.
			if (codeOffset == int.MaxValue)
			{
				codeOffset = 0;
			}

			string stylename = null;
			int index = 0;
			// Example: lines "    a", "  b" and "" give offsets 4 and 2, the empty line is
			// ignored, codeOffset is 2, and the paragraphs read "  a", "b" and empty.
			foreach (string text in lines)
			{
				// With alternating on, odd indexes (the second, fourth and later lines) get the
				// alternate style.
				if (settings.IsAlternatingLinesEnabled && index % 2 != 0)
				{
					stylename = RadDocumentDefaultStyles.CodeBlockLineAltStyleName;
				}
				else
				{
					stylename = RadDocumentDefaultStyles.CodeBlockLineStyleName;
				}

				Paragraph paragraph = new Paragraph(); paragraph.StyleName = stylename;
				string line = text;
				if (codeOffset > 0)
				{
					// A line no longer than the common indentation can only hold spaces, so it
					// becomes empty instead of reaching Substring with a start past its end.
					if (codeOffset >= text.Length)
					{
						line = string.Empty;
					}
					else
					{
						line = text.Substring(codeOffset, text.Length - codeOffset);
					}
				}
				// Empty lines still get a paragraph, just without a span, so paragraph count and
				// line alternation follow the input lines one to one.
				if(!string.IsNullOrEmpty(line ))
				{
					paragraph.Inlines.Add(new Span(line));
				}
				blockContainer.Blocks.Add(paragraph);
				index++;
			}
		}

		private void ApplyFormatting(RadDocument document, CodeFormattingSettings settings)
		{
			RadDocumentEditor editor = new RadDocumentEditor(document);
			// Read-only ranges are ignored so the style changes below are not refused anywhere in
			// this document.
			editor.RespectReadOnlyRanges = false;

			// Tracks style names already copied into this document, so the repository is checked
			// once per name rather than once per tagged range.
			HashSet<string> addedStyleNames = new HashSet<string>();
			ITagger<ClassificationTag> tagger = this.GetTagger(settings.CodeLanguage);
			if (tagger != null)
			{
				foreach (TaggedTextRange<ClassificationTag> taggedRange in tagger.GetTags(editor))
				{
					StyleDefinition style = this.GetStyleDefinition(taggedRange.Tag.ClassificationType, settings.CodeLanguage);
					if (style != null)
					{
						if (!addedStyleNames.Contains(style.Name))
						{
							// A copy goes into the document, so the registered definition stays
							// with this formatter and is not itself attached to a document.
							StyleDefinition curstomStyle = new StyleDefinition(style);
							this.EnsureStyleIsAdded(curstomStyle, document);
							addedStyleNames.Add(style.Name);
						}
						// The range is styled by name, so it gets whatever definition the document
						// holds under that name, which may be an older one kept by
						// EnsureStyleIsAdded.
						this.ApplyStyleToRange(editor, taggedRange, style);
					}
				}
			}
		}

		/// <summary>
		/// Lookup order is the language-specific entry, then the fallback key, else null. For
		/// example, a Keyword style registered for Xml wins for XML code, while other languages
		/// keep the default blue keyword style.
		/// </summary>
		private StyleDefinition GetStyleDefinition(ClassificationType classificationType, CodeLanguage codeLanguage)
		{
			StyleDefinition result = null;
			if(this.classificationTypeToStyleDefinition.TryGetValue(new CodeAndTypeKey(classificationType, codeLanguage), out result))
			{
				return result;
			}
			if (this.classificationTypeToStyleDefinition.TryGetValue(new CodeAndTypeKey(classificationType, defaultLanguageKey), out result))
			{
				return result;
			}
			return null;
		}

		private void ApplyStyleToRange(RadDocumentEditor editor, TaggedTextRange<ClassificationTag> taggedRange, StyleDefinition style)
		{
			// Start and end are restored from their stored box indexes before use, then selected
			// and restyled; clearing afterwards keeps one range's selection from carrying into the
			// next.
			taggedRange.Start.RestorePositionFromBoxIndex(null);
			taggedRange.End.RestorePositionFromBoxIndex(null);
			editor.Document.Selection.AddSelectionStart(taggedRange.Start);
			editor.Document.Selection.AddSelectionEnd(taggedRange.End);
			editor.ChangeStyleName(style.Name);
			editor.Document.Selection.Clear();
		}

		private void EnsureStyleIsAdded(StyleDefinition style, RadDocument document)
		{
			// Adds the style only if its name is absent; an existing style with that name is kept
			// unchanged.
			StyleDefinition existingStyle = document.StyleRepository.GetValueOrNull(style.Name, true);
			if (existingStyle == null)
			{
				document.StyleRepository.Add(style);
			}
		}

		internal static ListStyle GetListStyle()
		{
			// Each call returns a new numbered list style, changed only at level 0, where every
			// code line sits. The font size is 10 points in 96-per-inch units: 10 × 96 / 72 =
			// 13.33.
			ListStyle listStyle = new ListStyle(DefaultListStyles.Numbered);
			listStyle.Levels[0].HangingIndent = 24;
			listStyle.Levels[0].Indent = 24;
			listStyle.Levels[0].SpanProperties.FontFamily = new FontFamily("Courier New");
			listStyle.Levels[0].SpanProperties.FontSize = 13.333333333333334d; // 10pt
			return listStyle;
		}
	}
}
