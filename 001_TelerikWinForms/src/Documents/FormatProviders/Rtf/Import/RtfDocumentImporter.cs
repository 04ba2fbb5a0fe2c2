/*
 * Turns an RTF element tree from RtfParser into a RadDocument held by an RtfImportContext.
 * RtfDocumentImporter walks the tree in order: control words go to tag handlers, text goes to the
 * context and groups go to destination handlers. The context's formatting is pushed on entering
 * each group and popped on leaving it. The other classes each read one kind of group for those
 * handlers: style sheet formatting, comment parts and bodies, \pict pictures and \shp shapes, the
 * last handing its picture to the context's image builder. A comment body is read by a second
 * importer over a child context, so its content goes through the same dispatch.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Export;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Import.RtfHandlers;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>
	/// Reads an RTF tree into a RadDocument: each control word goes to its tag handler, each group
	/// to its destination's group handler (which may take the group whole) or is read in order with
	/// its own copy of the formatting. Unknown \* destinations are skipped, as RTF readers must.
	/// </summary>
	public class RtfDocumentImporter
	{
		/// <summary>
		/// Keyed by control word or destination name and filled once, for all instances, by the
		/// static constructor. A group handler's return value says whether the group's children are
		/// still read in order.
		/// </summary>
		private static readonly Dictionary<string, ControlTagHandler> TagHandlers = new Dictionary<string, ControlTagHandler>();
		private static readonly Dictionary<string, ControlGroupHandler> GroupHandlers = new Dictionary<string, ControlGroupHandler>();

		static RtfDocumentImporter()
		{
			RtfTagHandlers.InitializeTagHandlers(TagHandlers);
			RtfGroupHandlers.InitializeGroupHandlers(GroupHandlers);
			// The field handler reads the instruction itself; its text is not document content.
			if (!GroupHandlers.ContainsKey("fldinst"))
			{
				// Returning false makes ImportGroup skip the instruction's elements, so none of
				// them is added as text; an fldinst handler that is already registered is left in
				// place.
				GroupHandlers["fldinst"] = (group, context) => false;
			}
		}

		public RtfDocumentImporter()
		{
		}

		public RtfDocumentImporter(RtfImportContext context)
		{
			this.Context = context;
		}

		public RtfImportContext Context { get; private set; }

		public RadDocument Import(Stream input, RtfImportSettings settings)
		{
			RtfGroup root = RtfParser.Parse(input);
			// The parsed root may be the {\rtf ...} group itself or hold it among its direct
			// children; only the first such child is used, and anything around it is ignored.
			RtfGroup rtf = root.Destination == "rtf" ? root : root.Elements.OfType<RtfGroup>().FirstOrDefault(g => g.Destination == "rtf");
			if (rtf == null)
			{
				throw new Exceptions.RtfUnexpectedElementException("rtf", root.Destination);
			}

			// A fresh context per call replaces any context given to the constructor, so the
			// settings apply and earlier results are not reused.
			this.Context = new RtfImportContext(settings);
			this.ImportRoot(rtf);
			return this.Context.Document;
		}

		/// <summary>Reads the content of a group (its destination aside) and completes the context's document.</summary>
		public void ImportRoot(RtfGroup group)
		{
			this.ImportElements(group);
			// FinishImport runs once, after the whole group has been read.
			this.Context.FinishImport();
		}

		private void ImportElements(RtfGroup group)
		{
			foreach (RtfElement element in group.Elements)
			{
				RtfTag tag = element as RtfTag;
				if (tag != null)
				{
					ControlTagHandler handler;
					// Control words with no handler are dropped.
					if (TagHandlers.TryGetValue(tag.Name, out handler))
					{
						handler(tag, this.Context);
					}

					continue;
				}

				RtfText text = element as RtfText;
				if (text != null)
				{
					this.Context.AddText(text.Text);
					continue;
				}

				// Anything that is not a tag or text is taken as a group; the cast throws for any
				// other element type.
				this.ImportGroup((RtfGroup)element);
			}
		}

		private void ImportGroup(RtfGroup group)
		{
			string destination = group.Destination;
			// PushStyle here and PopStyle in the finally block scope formatting to the group, so
			// {\b bold} stops bold at its closing brace, even when a handler throws.
			this.Context.PushStyle();
			// The field start in effect before the group, used to tell a field opened inside this
			// group from one already open outside it.
			FieldRangeStart outerField = this.Context.CurrentStyle.CurrentFieldStart;
			try
			{
				ControlGroupHandler handler;
				bool readChildren;
				if (destination != null && GroupHandlers.TryGetValue(destination, out handler))
				{
					readChildren = handler(group, this.Context);
				}
				else
				{
					// A destination with no handler is read as a plain group, unless it is marked
					// \*, in which case it is skipped whole.
					readChildren = !group.IsExtensionDestination;
				}

				if (readChildren)
				{
					this.ImportElements(group);
				}

				FieldRangeStart fieldStart = this.Context.CurrentStyle.CurrentFieldStart;
				// Only a field group that left a new field start in the current formatting gets a
				// closing FieldRangeEnd, added before PopStyle restores the outer formatting. If
				// the start is the one already open outside, no end is added, so one field gets
				// one end.
				if (destination == "field" && fieldStart != null && fieldStart != outerField)
				{
					FieldRangeEnd fieldEnd = new FieldRangeEnd();
					fieldEnd.PairWithStart(fieldStart);
					this.Context.AddInline(fieldEnd);
				}
			}
			finally
			{
				this.Context.PopStyle();
			}
		}
	}

	/// <summary>Applies the formatting control words of a group (no content) to a context's current formatting.</summary>
	public class RtfStyleImporter
	{
		/// <summary>
		/// FormattingHandlers covers run, paragraph and table words. DefinitionHandlers holds a
		/// copy of them plus the style-definition words, so ImportStyleGroup never applies the
		/// definition words.
		/// </summary>
		private static readonly Dictionary<string, ControlTagHandler> FormattingHandlers = new Dictionary<string, ControlTagHandler>();
		private static readonly Dictionary<string, ControlTagHandler> DefinitionHandlers = new Dictionary<string, ControlTagHandler>();
		private readonly RtfImportContext context;

		static RtfStyleImporter()
		{
			RtfTagHandlers.InitializeSpanStyleHandlers(FormattingHandlers);
			RtfTagHandlers.InitializeParagraphStyleHandlers(FormattingHandlers);
			RtfTagHandlers.InitializeTableStyleHandlers(FormattingHandlers);
			foreach (KeyValuePair<string, ControlTagHandler> handler in FormattingHandlers)
			{
				DefinitionHandlers[handler.Key] = handler.Value;
			}

			// Added after the copy, so these words go into DefinitionHandlers only.
			RtfTagHandlers.InitializeStyleDefinitionHandlers(DefinitionHandlers);
		}

		public RtfStyleImporter(RtfImportContext context)
		{
			this.context = context;
		}

		public void ImportStyleGroup(RtfGroup group)
		{
			this.Apply(group, FormattingHandlers);
		}

		/// <summary>A style sheet entry: formatting plus the style's id, base, link and next style.</summary>
		public void ImportStyleDefinition(RtfGroup group)
		{
			this.Apply(group, DefinitionHandlers);
		}

		private void Apply(RtfGroup group, Dictionary<string, ControlTagHandler> handlers)
		{
			// Only direct control words count; nested groups and text inside the style group are
			// not read, and unknown words are skipped.
			foreach (RtfTag tag in group.Elements.OfType<RtfTag>())
			{
				ControlTagHandler handler;
				if (handlers.TryGetValue(tag.Name, out handler))
				{
					handler(tag, this.context);
				}
			}
		}
	}

	/// <summary>A comment of the RTF: \atnid (initials), \atnauthor, \atntime and the \annotation body.</summary>
	public class CommentImporter
	{
		private readonly RtfImportContext context;

		public CommentImporter(RtfImportContext context)
		{
			this.context = context;
			this.Comment = new Comment();
		}

		public Comment Comment { get; private set; }
		public string RefID { get; private set; }

		public void ImportCommentId(RtfGroup group)
		{
			this.Comment.Name = RtfHelper.GetGroupText(group);
		}

		public void ImportAuthor(RtfGroup group)
		{
			this.Comment.Author = RtfHelper.GetGroupText(group);
		}

		/// <summary>The time as a Word date-time word (minutes, hours, day, month, year since 1900 in bit fields).</summary>
		public void ImportTime(RtfGroup group)
		{
			long value;
			if (long.TryParse(RtfHelper.GetGroupText(group).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out value))
			{
				// Bit fields from the low end: minute 6 bits, hour 5, day 5, month 4, and year 9
				// bits counted from 1900. A month outside 1 to 12, a day past the month's end, or
				// text that is not an integer leaves Date unset. Hour and minute, which the fields
				// allow up to 31 and 63, are clamped to 23 and 59.
				int minute = (int)(value & 0x3F), hour = (int)((value >> 6) & 0x1F), day = (int)((value >> 11) & 0x1F);
				int month = (int)((value >> 16) & 0xF), year = 1900 + (int)((value >> 20) & 0x1FF);
				if (month >= 1 && month <= 12 && day >= 1 && day <= DateTime.DaysInMonth(year, month))
				{
					this.Comment.Date = new DateTime(year, month, day, Math.Min(hour, 23), Math.Min(minute, 59), 0);
				}
			}
		}

		public void ImportCommentDefinition(RtfGroup group)
		{
			RtfGroup reference = group.Elements.OfType<RtfGroup>().FirstOrDefault(g => g.Destination == "atnref");
			// Without an \atnref group, the id is the number of comments already in the context,
			// as text: "2" when two are there.
			this.RefID = reference != null ? RtfHelper.GetGroupText(reference).Trim() : this.context.Comments.Count.ToString(CultureInfo.InvariantCulture);
			// The body goes into its own document through a child context built from this one and
			// a second importer over the whole group, so its paragraphs do not land in the main
			// document.
			RtfImportContext bodyContext = new RtfImportContext(this.context);
			bodyContext.IsChildDocument = true;
			RtfDocumentImporter importer = new RtfDocumentImporter(bodyContext);
			importer.ImportRoot(group);
			this.Comment.Body = bodyContext.Document;
		}
	}

	/// <summary>\pict: PNG, JPEG, EMF, WMF or DIB data in hex, sized by \picwgoal/\pichgoal and \picscalex/y.</summary>
	public class RtfImageBuilder
	{
		private readonly RtfImportContext context;

		public RtfImageBuilder(RtfImportContext context)
		{
			this.context = context;
		}

		public Inline ReadImage(RtfGroup group)
		{
			string extension = null;
			int width = 0, height = 0, widthGoal = 0, heightGoal = 0, scaleX = 100, scaleY = 100;
			System.Text.StringBuilder hex = new System.Text.StringBuilder();
			// Text pieces are joined as hex, control words set the format and sizes, and nested
			// groups are ignored.
			foreach (RtfElement element in group.Elements)
			{
				RtfTag tag = element as RtfTag;
				RtfText text = element as RtfText;
				if (text != null)
				{
					hex.Append(text.Text);
					continue;
				}

				if (tag == null)
				{
					continue;
				}

				switch (tag.Name)
				{
					case "pngblip": extension = "png"; break;
					case "jpegblip": extension = "jpg"; break;
					case "emfblip": extension = "emf"; break;
					case "wmetafile": extension = "wmf"; break;
					case "dibitmap": extension = "bmp"; break;
					case "picw": width = tag.ValueAsNumber; break;
					case "pich": height = tag.ValueAsNumber; break;
					case "picwgoal": widthGoal = tag.ValueAsNumber; break;
					case "pichgoal": heightGoal = tag.ValueAsNumber; break;
					case "picscalex": scaleX = tag.ValueAsNumber; break;
					case "picscaley": scaleY = tag.ValueAsNumber; break;
				}
			}

			byte[] data = FromHex(hex.ToString());
			// An unknown format or no data gives null rather than an empty image.
			if (extension == null || data.Length == 0)
			{
				return null;
			}

			if (extension == "bmp")
			{
				data = ToBitmapFile(data);
			}

			// Goal sizes are twips converted to DIP; without them, picw and pich are used as DIP
			// unchanged. The scale is in percent, so a width of 200 with \picscalex50 gives 100.
			double dipWidth = widthGoal > 0 ? Unit.TwipToDip(widthGoal) : width;
			double dipHeight = heightGoal > 0 ? Unit.TwipToDip(heightGoal) : height;
			Size size = new Size(dipWidth * scaleX / 100.0, dipHeight * scaleY / 100.0);
			return new ImageInline(new MemoryStream(data), size, extension);
		}

		/// <summary>
		/// Skips every character that is not a hex digit, so line breaks and spaces inside the data
		/// are ignored. Digits pair into bytes, so "4a 0F" gives 0x4A, 0x0F, and a final unpaired
		/// digit is dropped.
		/// </summary>
		private static byte[] FromHex(string text)
		{
			List<byte> bytes = new List<byte>(text.Length / 2);
			int high = -1;
			foreach (char c in text)
			{
				int digit = c >= '0' && c <= '9' ? c - '0' : c >= 'a' && c <= 'f' ? c - 'a' + 10 : c >= 'A' && c <= 'F' ? c - 'A' + 10 : -1;
				if (digit < 0)
				{
					continue;
				}

				if (high < 0)
				{
					high = digit;
				}
				else
				{
					bytes.Add((byte)(high * 16 + digit));
					high = -1;
				}
			}

			return bytes.ToArray();
		}

		/// <summary>A \dibitmap holds a device-independent bitmap without its file header; the header is put in front.</summary>
		private static byte[] ToBitmapFile(byte[] dib)
		{
			// Reads the header size at offset 0, the bit count at offset 14 and the colours-used
			// count at offset 32 of the bitmap info header.
			int headerSize = BitConverter.ToInt32(dib, 0);
			int bitCount = BitConverter.ToInt16(dib, 14);
			int colorsUsed = dib.Length >= 36 ? BitConverter.ToInt32(dib, 32) : 0;
			// The colour table has 4 bytes per entry and exists only up to 8 bits per pixel: 8 bpp
			// with colours-used 0 gives 256 * 4 = 1024 bytes, and 24 bpp gives 0.
			int paletteSize = (bitCount <= 8 ? (colorsUsed > 0 ? colorsUsed : 1 << bitCount) : 0) * 4;
			byte[] file = new byte[14 + dib.Length];
			file[0] = (byte)'B';
			file[1] = (byte)'M';
			BitConverter.GetBytes(file.Length).CopyTo(file, 2);
			// Offset of the pixel data from the start of the file: file header 14 + info header +
			// colour table, e.g. 14 + 40 + 1024 = 1078. Bytes 6 to 9 stay zero.
			BitConverter.GetBytes(14 + headerSize + paletteSize).CopyTo(file, 10);
			dib.CopyTo(file, 14);
			return file;
		}
	}

	/// <summary>
	/// \shp: a drawing object. A picture in it (the pib property or the shape's \pict) becomes an
	/// image; a text effect shape (gtextUNICODE) in a header is the document's text watermark.
	/// </summary>
	public class RtfShapeBuilder
	{
		private readonly RtfImportContext context;

		public RtfShapeBuilder(RtfImportContext context)
		{
			this.context = context;
		}

		public void ReadShape(RtfGroup group, out Inline inline, out DocumentWatermarkSettings watermarkSettings)
		{
			inline = null;
			watermarkSettings = null;
			Dictionary<string, RtfGroup> properties = new Dictionary<string, RtfGroup>();
			RtfGroup picture = null;
			// Collects properties by name, with later ones replacing earlier ones, and the first
			// \pict met depth-first.
			this.Collect(group, properties, ref picture);

			RtfGroup text;
			// A text effect wins over a picture: when gtextUNICODE or gtext is present, the shape
			// gives only watermark settings and no inline, and gtextUNICODE is preferred.
			if (properties.TryGetValue("gtextUNICODE", out text) || properties.TryGetValue("gtext", out text))
			{
				WatermarkTextSettings textSettings = new WatermarkTextSettings(RtfHelper.GetGroupText(text));
				RtfGroup font;
				if (properties.TryGetValue("gtextFont", out font))
				{
					textSettings.FontFamily = new FontFamily(RtfHelper.GetGroupText(font));
				}

				watermarkSettings = new DocumentWatermarkSettings();
				watermarkSettings.Type = WatermarkType.TextWatermark;
				watermarkSettings.TextSettings = textSettings;
				return;
			}

			if (picture != null)
			{
				// inline can still be null when the picture has no known format or no data.
				inline = this.context.ImageBuilder.ReadImage(picture);
			}
		}

		private void Collect(RtfGroup group, Dictionary<string, RtfGroup> properties, ref RtfGroup picture)
		{
			foreach (RtfGroup child in group.Elements.OfType<RtfGroup>())
			{
				switch (child.Destination)
				{
					case "sp":
						RtfGroup name = child.Elements.OfType<RtfGroup>().FirstOrDefault(g => g.Destination == "sn");
						RtfGroup value = child.Elements.OfType<RtfGroup>().FirstOrDefault(g => g.Destination == "sv");
						// An \sp without both \sn and \sv is skipped whole, including any groups
						// inside it.
						if (name != null && value != null)
						{
							properties[RtfHelper.GetGroupText(name).Trim()] = value;
							// Recursing into the value finds a \pict held as a property value,
							// such as pib.
							this.Collect(value, properties, ref picture);
						}

						break;
					case "pict":
						// Only the first picture found is kept.
						picture = picture ?? child;
						break;
					default:
						this.Collect(child, properties, ref picture);
						break;
				}
			}
		}
	}
}
