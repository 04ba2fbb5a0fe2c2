/*
 * Builds the lookup tables an RTF import reads from the header groups: font ids to names and font
 * families, the colour list, list definitions, the \ls overrides that point to them, style
 * definitions and document info. Each class is filled from its RtfGroup and then queried by number
 * or id while the body is imported. The override table resolves an \ls through the context's
 * ListTable, so the list table must be read before GetDocumentList is called. The stylesheet
 * resolves based-on, next and linked ids only after every entry has been read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Export;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>\fonttbl: font ids ("f0") to font names; fonts not installed go through FontSubstituting.</summary>
	public class RtfFontTable
	{
		/// <summary>
		/// Maps the \f tag's full name to the font name, which is the text read up to its ';'.
		/// </summary>
		private readonly Dictionary<string, string> fonts = new Dictionary<string, string>();
		/// <summary>
		/// Caches families by font name, so ids that share a name share one FontFamily and the
		/// substitution event is raised once per name.
		/// </summary>
		private readonly Dictionary<string, FontFamily> families = new Dictionary<string, FontFamily>();

		public void FillFontTable(RtfGroup group)
		{
			string id = null;
			StringBuilder name = new StringBuilder();
			// The id and the name buffer are passed by ref so that a name split over several text
			// elements or nested groups still joins the entry that its \f tag started.
			this.ReadFonts(group, ref id, name);
		}

		private void ReadFonts(RtfGroup group, ref string id, StringBuilder name)
		{
			// A \f tag starts a new entry and clears the buffer. Text is appended only after some
			// \f has been seen. For example, "\f1 Times New Roman;" stores "Times New Roman" under
			// the tag's full name. Extension destinations are not walked.
			foreach (RtfElement element in group.Elements)
			{
				RtfTag tag = element as RtfTag;
				RtfText text = element as RtfText;
				RtfGroup child = element as RtfGroup;
				if (tag != null && tag.Name == "f")
				{
					id = tag.FullName;
					name.Clear();
				}
				else if (text != null && id != null)
				{
					name.Append(text.Text);
					string value = name.ToString();
					// Text after the first ';' in the buffer is dropped when the buffer is
					// cleared.
					int end = value.IndexOf(';');
					if (end >= 0)
					{
						this.fonts[id] = value.Substring(0, end).Trim();
						name.Clear();
					}
				}
				else if (child != null && !child.IsExtensionDestination)
				{
					this.ReadFonts(child, ref id, name);
				}
			}

			// Stores a name that never reached a ';', but only when the id has no name yet.
			if (id != null && name.Length > 0 && !this.fonts.ContainsKey(id))
			{
				this.fonts[id] = name.ToString().Trim();
			}
		}

		/// <summary>
		/// Returns null for a null or unknown id or an empty name. A cached family comes back
		/// unchanged, and so does a substitute chosen by an earlier call, even when
		/// allowSubstitution is false. A null SubstitutionFontFamily keeps the family built from
		/// the name.
		/// </summary>
		public FontFamily GetFontFamily(string fontId, RtfImportContext context, bool allowSubstitution)
		{
			string name;
			if (fontId == null || !this.fonts.TryGetValue(fontId, out name) || string.IsNullOrEmpty(name))
			{
				return null;
			}

			FontFamily family;
			if (this.families.TryGetValue(name, out family))
			{
				return family;
			}

			family = new FontFamily(name);
			if (allowSubstitution && context.Settings != null && !IsInstalled(name))
			{
				FontSubstitutingEventArgs args = new FontSubstitutingEventArgs(name, family);
				context.Settings.OnFontSubstituting(args);
				family = args.SubstitutionFontFamily ?? family;
			}

			this.families[name] = family;
			return family;
		}

		/// <summary>
		/// A font counts as installed when System.Drawing.FontFamily can be built for the name;
		/// GDI+ throws ArgumentException for an unknown family.
		/// </summary>
		private static bool IsInstalled(string name)
		{
			try
			{
				using (new System.Drawing.FontFamily(name))
				{
					return true;
				}
			}
			catch (ArgumentException)
			{
				return false;
			}
		}
	}

	/// <summary>One \colortbl entry; the empty first entry is the automatic colour.</summary>
	public class RtfColor
	{
		public RtfColor(Color color, bool isAutomatic)
		{
			this.Color = color;
			this.IsAutomatic = isAutomatic;
		}

		public Color Color { get; private set; }
		public bool IsAutomatic { get; private set; }
	}

	public class RtfColorTable
	{
		/// <summary>
		/// One shared instance is used for empty entries and for every index outside the table.
		/// </summary>
		private static readonly RtfColor Automatic = new RtfColor(Colors.Black, true);
		private readonly List<RtfColor> colors = new List<RtfColor>();

		/// <summary>
		/// Collects \red, \green and \blue, and each ';' closes one entry in order, so entry
		/// indexes match \cf numbers. A ';' with no components adds Automatic. A missing component
		/// is 0, so "\red255;" gives opaque (255,0,0). The components reset after every ';'.
		/// </summary>
		public void FillColorTable(RtfGroup group)
		{
			int? red = null, green = null, blue = null;
			foreach (RtfElement element in group.Elements)
			{
				RtfTag tag = element as RtfTag;
				RtfText text = element as RtfText;
				if (tag != null)
				{
					switch (tag.Name)
					{
						case "red": red = tag.ValueAsNumber; break;
						case "green": green = tag.ValueAsNumber; break;
						case "blue": blue = tag.ValueAsNumber; break;
					}
				}
				else if (text != null)
				{
					foreach (char c in text.Text)
					{
						if (c != ';')
						{
							continue;
						}

						if (red == null && green == null && blue == null)
						{
							this.colors.Add(Automatic);
						}
						else
						{
							this.colors.Add(new RtfColor(Color.FromArgb(255, red ?? 0, green ?? 0, blue ?? 0), false));
						}

						red = green = blue = null;
					}
				}
			}
		}

		/// <summary>
		/// Never returns null: an index outside the table yields Automatic.
		/// </summary>
		public RtfColor this[int index]
		{
			get
			{
				RtfColor color;
				return this.TryGetColor(index, out color) ? color : Automatic;
			}
		}

		public bool TryGetColor(int index, out RtfColor color)
		{
			color = index >= 0 && index < this.colors.Count ? this.colors[index] : null;
			return color != null;
		}
	}

	/// <summary>\listtable: list definitions by \listid.</summary>
	public class RtfListTable
	{
		/// <summary>
		/// Keyed by \listid; a later list with the same id replaces the earlier one.
		/// </summary>
		private readonly Dictionary<int, ListStyle> styles = new Dictionary<int, ListStyle>();

		public void ReadTable(RtfGroup group, RtfImportContext context)
		{
			foreach (RtfGroup list in group.Elements.OfType<RtfGroup>().Where(g => g.Destination == "list"))
			{
				ListStyle style = new ListStyle((int?)null);
				int? listId = null;
				foreach (RtfElement element in list.Elements)
				{
					RtfTag tag = element as RtfTag;
					RtfGroup child = element as RtfGroup;
					if (tag != null && tag.Name == "listid")
					{
						listId = tag.ValueAsNumber;
					}
					else if (child != null && child.Destination == "listlevel" && style.Levels.Count < ListStyle.ListLevels)
					{
						style.Levels.Add(ReadLevel(child, context));
					}
				}

				// Pads the missing levels: with n levels present, the next gets Indent 48 + 24n
				// and text "{n}.", so the padded level 2 gets 96 and "{2}.".
				while (style.Levels.Count < ListStyle.ListLevels)
				{
					ListLevelStyle level = new ListLevelStyle();
					level.Indent = 48 + style.Levels.Count * 24;
					level.LevelText = "{" + style.Levels.Count + "}.";
					style.Levels.Add(level);
				}

				// A list without \listid is read but not stored.
				if (listId != null)
				{
					this.styles[listId.Value] = style;
				}
			}
		}

		public ListStyle GetListStyle(int listId)
		{
			ListStyle style;
			return this.styles.TryGetValue(listId, out style) ? style : null;
		}

		private static ListLevelStyle ReadLevel(RtfGroup group, RtfImportContext context)
		{
			ListLevelStyle level = new ListLevelStyle();
			string levelText = null;
			List<int> placeholders = new List<int>();
			foreach (RtfElement element in group.Elements)
			{
				RtfTag tag = element as RtfTag;
				RtfGroup child = element as RtfGroup;
				if (tag != null)
				{
					switch (tag.Name)
					{
						case "levelnfc":
						case "levelnfcn":
							level.NumberingFormat = FromRtfNumberFormat(tag.ValueAsNumber);
							break;
						case "levelstartat":
							level.StartingIndex = tag.ValueAsNumber;
							break;
						case "fi":
							// The RTF first-line indent is negated into HangingIndent.
							level.HangingIndent = -Unit.TwipToDip(tag.ValueAsNumber);
							break;
						case "li":
							level.Indent = Unit.TwipToDip(tag.ValueAsNumber);
							break;
						case "f":
							// Level fonts are looked up without raising substitution.
							FontFamily font = context.FontTable.GetFontFamily(tag.FullName, context, false);
							if (font != null)
							{
								level.FontFamily = font;
							}

							break;
					}
				}
				else if (child != null && child.Destination == "leveltext")
				{
					levelText = RtfHelper.GetGroupText(child);
				}
				else if (child != null && child.Destination == "levelnumbers")
				{
					// Each \levelnumbers character's code is a 1-based position in the level text,
					// counting its leading length character; the trailing ';' is removed first.
					placeholders.AddRange(RtfHelper.GetGroupText(child).TrimEnd(';').Select(c => (int)c));
				}
			}

			// Converting needs both the level text and the positions, so it runs after the whole
			// group is read.
			level.LevelText = ToLevelText(levelText, placeholders, level.NumberingFormat);
			return level;
		}

		/// <summary>
		/// RTF level text: its first character is the length, then the text with level numbers as
		/// characters 0..8 at the positions \levelnumbers gives; the model writes them as {0}..{8}.
		/// </summary>
		private static string ToLevelText(string levelText, List<int> placeholders, ListNumberingFormat format)
		{
			if (string.IsNullOrEmpty(levelText))
			{
				// Missing or empty level text falls back to the bullet symbol for bullet levels
				// and to "{0}." for others.
				return format == ListNumberingFormat.Bullet ? DefaultListStyles.FirstLevelBulletSymbol : "{0}.";
			}

			// The declared length is capped at the characters actually present, so a short text
			// cannot make Substring fail.
			int length = Math.Min(levelText[0], levelText.Length - 1);
			string body = levelText.Substring(1, Math.Max(length, 0));
			StringBuilder result = new StringBuilder();
			for (int i = 0; i < body.Length; i++)
			{
				// A character becomes a placeholder only when its position is listed and its code
				// is below 9. For example, text (char)2,(char)0,'.' with positions {1} gives
				// "{0}.". Any other character is copied as it is.
				if (placeholders.Contains(i + 1) && body[i] < 9)
				{
					result.Append('{').Append((int)body[i]).Append('}');
				}
				else
				{
					result.Append(body[i]);
				}
			}

			return result.ToString();
		}

		private static ListNumberingFormat FromRtfNumberFormat(int value)
		{
			switch (value)
			{
				case 0: return ListNumberingFormat.Decimal;
				case 1: return ListNumberingFormat.UpperRoman;
				case 2: return ListNumberingFormat.LowerRoman;
				case 3: return ListNumberingFormat.UpperLetter;
				case 4: return ListNumberingFormat.LowerLetter;
				case 255: return ListNumberingFormat.None;
				case 23: return ListNumberingFormat.Bullet;
				// Codes not listed here fall back to Decimal.
				default: return ListNumberingFormat.Decimal;
			}
		}
	}

	/// <summary>\listoverridetable: \ls numbers to lists of the document (one DocumentList per \ls).</summary>
	public class RtfListOverrideTable
	{
		/// <summary>
		/// Maps the \ls number to \listid. An override lacking either tag is skipped, and a
		/// repeated \ls keeps the last one.
		/// </summary>
		private readonly Dictionary<int, int> listIds = new Dictionary<int, int>();
		/// <summary>
		/// Every paragraph using the same \ls gets the same DocumentList instance.
		/// </summary>
		private readonly Dictionary<int, DocumentList> lists = new Dictionary<int, DocumentList>();
		/// <summary>
		/// Kept from ReadTable because GetDocumentList needs the list table and document. Before
		/// ReadTable, every lookup returns null.
		/// </summary>
		private RtfImportContext context;

		public void ReadTable(RtfGroup group, RtfImportContext context)
		{
			this.context = context;
			foreach (RtfGroup entry in group.Elements.OfType<RtfGroup>().Where(g => g.Destination == "listoverride"))
			{
				int? listId = null, ls = null;
				foreach (RtfTag tag in entry.Elements.OfType<RtfTag>())
				{
					if (tag.Name == "listid")
					{
						listId = tag.ValueAsNumber;
					}
					else if (tag.Name == "ls")
					{
						ls = tag.ValueAsNumber;
					}
				}

				if (listId != null && ls != null)
				{
					this.listIds[ls.Value] = listId.Value;
				}
			}
		}

		public DocumentList GetDocumentList(int ls)
		{
			DocumentList list;
			if (this.lists.TryGetValue(ls, out list))
			{
				return list;
			}

			int listId;
			// Returns null when the \ls or its \listid is unknown; nothing is cached then, so the
			// lookup is retried on the next call.
			ListStyle style = this.context != null && this.listIds.TryGetValue(ls, out listId) ? this.context.ListTable.GetListStyle(listId) : null;
			if (style == null)
			{
				return null;
			}

			// The list is built on a new ListStyle made from the table's style rather than on the
			// table's instance.
			list = new DocumentList(new ListStyle(style), this.context.Document);
			this.lists[ls] = list;
			return list;
		}
	}

	/// <summary>\stylesheet: the document's style definitions by their \s, \cs or \ts number.</summary>
	public class RtfStylesTable
	{
		/// <summary>
		/// Keyed by the style's \s, \cs or \ts number; entries without one are stored under 0.
		/// </summary>
		private readonly Dictionary<int, StyleDefinition> styles = new Dictionary<int, StyleDefinition>();

		public StyleDefinition GetStyleById(int id)
		{
			StyleDefinition style;
			return this.styles.TryGetValue(id, out style) ? style : null;
		}

		public void ReadTable(RtfGroup group, RtfImportContext context)
		{
			List<Tuple<StyleDefinition, RtfStyleDefinitionInfo>> read = new List<Tuple<StyleDefinition, RtfStyleDefinitionInfo>>();
			foreach (RtfGroup entry in group.Elements.OfType<RtfGroup>())
			{
				// Each entry is imported in its own child context with paragraph and span styles
				// reset, so one entry's properties do not leak into the next.
				RtfImportContext entryContext = new RtfImportContext(context);
				entryContext.CurrentStyle.ResetParagraphStyle();
				entryContext.CurrentStyle.ResetSpanStyle();
				new RtfStyleImporter(entryContext).ImportStyleDefinition(entry);

				// The name is the entry's text without its trailing ';'. Nameless entries are
				// skipped.
				string name = RtfHelper.GetGroupText(entry).Trim().TrimEnd(';').Trim();
				if (name.Length == 0)
				{
					continue;
				}

				StyleType type = StyleType.Paragraph;
				string destination = entry.Destination;
				if (destination == "cs")
				{
					type = StyleType.Character;
				}
				else if (destination == "ts")
				{
					type = StyleType.Table;
				}

				// A style already in the repository under that name is reused, and the read
				// properties are copied over it.
				StyleDefinition style = context.Document.StyleRepository.GetValueOrNull(name) ?? new StyleDefinition(name, type);
				style.SpanProperties.CopyPropertiesFrom(entryContext.CurrentStyle.SpanStyle.Properties);
				if (type == StyleType.Paragraph)
				{
					// Only paragraph styles take paragraph properties; character and table styles
					// take only span properties.
					style.ParagraphProperties.CopyPropertiesFrom(entryContext.CurrentStyle.ParagraphStyle.Properties);
				}

				RtfStyleDefinitionInfo info = entryContext.CurrentStyle.StyleDefinitionInfo;
				style.IsPrimary = info.IsPrimary;
				if (info.UIPriority != null)
				{
					style.UIPriority = info.UIPriority.Value;
				}

				this.styles[info.StyleId ?? 0] = style;
				read.Add(Tuple.Create(style, info));
			}

			// This second pass runs after all entries are stored because an entry may refer to one
			// defined later. A style that names itself as based-on or linked is left without that
			// link.
			foreach (Tuple<StyleDefinition, RtfStyleDefinitionInfo> entry in read)
			{
				StyleDefinition style = entry.Item1;
				RtfStyleDefinitionInfo info = entry.Item2;
				StyleDefinition other;
				if (info.BasedOnStyleId != null && (other = this.GetStyleById(info.BasedOnStyleId.Value)) != null && other != style)
				{
					style.BasedOn = other;
				}

				if (info.NextStyleId != null && (other = this.GetStyleById(info.NextStyleId.Value)) != null)
				{
					style.NextStyleName = other.Name;
				}

				if (info.LinkedStyleId != null && (other = this.GetStyleById(info.LinkedStyleId.Value)) != null && other != style)
				{
					style.LinkedStyle = other;
				}

				// Adds the style only when the repository lookup finds none under its name, so
				// reused styles are not added twice.
				if (context.Document.StyleRepository.GetValueOrNull(style.Name, false) == null)
				{
					context.Document.StyleRepository.Add(style);
				}
			}
		}

		/// <summary>\defchp: the character properties every span starts from.</summary>
		public void ImportDefaultSpanStyle(RtfGroup group, RtfImportContext context)
		{
			// Parses \defchp in a child context, then copies the result into the current span
			// style so the following text starts from it.
			RtfImportContext styleContext = new RtfImportContext(context);
			new RtfStyleImporter(styleContext).ImportStyleGroup(group);
			context.DefaultSpanStyle = styleContext.CurrentStyle.SpanStyle;
			context.CurrentStyle.SpanStyle.CopyPropertiesFrom(context.DefaultSpanStyle);
		}

		/// <summary>\defpap: the paragraph properties every paragraph starts from.</summary>
		public void ImportDefaultParagraphStyle(RtfGroup group, RtfImportContext context)
		{
			// Same as the span defaults, applied to \defpap and the current paragraph style.
			RtfImportContext styleContext = new RtfImportContext(context);
			new RtfStyleImporter(styleContext).ImportStyleGroup(group);
			context.DefaultParagraphStyle = styleContext.CurrentStyle.ParagraphStyle;
			context.CurrentStyle.ParagraphStyle.CopyPropertiesFrom(context.DefaultParagraphStyle);
		}
	}

	/// <summary>\info: the document's title, author, subject ... by destination name.</summary>
	public class RtfDocumentInfo
	{
		private readonly Dictionary<string, string> properties = new Dictionary<string, string>();

		public IDictionary<string, string> Properties
		{
			get { return this.properties; }
		}

		public void FillDocumentInfo(RtfGroup group)
		{
			// Stores each child group that has a destination as destination → text. A repeated
			// destination keeps the last text, and tags outside groups are ignored.
			foreach (RtfGroup item in group.Elements.OfType<RtfGroup>())
			{
				if (item.Destination != null)
				{
					this.properties[item.Destination] = RtfHelper.GetGroupText(item);
				}
			}
		}
	}
}
