using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Exceptions;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>
	/// One node of a parsed RTF file: a control word (RtfTag), a run of text (RtfText) or a
	/// braced group (RtfGroup).
	/// </summary>
	public abstract class RtfElement
	{
		public RtfGroup Parent { get; internal set; }
	}

	/// <summary>
	/// A control word with its optional numeric parameter, e.g. \fs24 (Name "fs", value 24).
	/// </summary>
	public class RtfTag : RtfElement
	{
		public RtfTag(string name, string value)
		{
			this.Name = name;
			this.ValueAsText = value;
			int number;
			if (value != null && int.TryParse(value, out number))
			{
				this.ValueAsNumber = number;
			}
		}

		public string Name { get; private set; }

		/// <summary>
		/// The name followed by the parameter, as written: "f3" for \f3.
		/// </summary>
		public string FullName
		{
			get { return this.HasValue ? this.Name + this.ValueAsText : this.Name; }
		}

		public bool HasValue
		{
			get { return this.ValueAsText != null; }
		}

		public string ValueAsText { get; private set; }

		/// <summary>
		/// The parameter as a number; 0 when the word has none.
		/// </summary>
		public int ValueAsNumber { get; private set; }

		public override string ToString()
		{
			return "\\" + this.FullName;
		}
	}

	/// <summary>
	/// Decoded text between control words.
	/// </summary>
	public class RtfText : RtfElement
	{
		public RtfText(string text)
		{
			this.Text = text;
		}

		public string Text { get; internal set; }

		public override string ToString()
		{
			return this.Text;
		}
	}

	/// <summary>
	/// A {...} group. Its destination is the name of the control word it starts with (after \*).
	/// </summary>
	public class RtfGroup : RtfElement
	{
		private readonly List<RtfElement> elements = new List<RtfElement>();

		public List<RtfElement> Elements
		{
			get { return this.elements; }
		}

		/// <summary>
		/// True for a group that starts with \*: readers that do not know its destination skip it.
		/// </summary>
		public bool IsExtensionDestination { get; internal set; }

		public string Destination
		{
			get
			{
				foreach (RtfElement element in this.elements)
				{
					RtfTag tag = element as RtfTag;
					return tag != null ? tag.Name : null;
				}

				return null;
			}
		}

		internal void Add(RtfElement element)
		{
			element.Parent = this;
			this.elements.Add(element);
		}
	}

	internal static class Util
	{
		public static void EnsureTagName(RtfTag tag, params string[] names)
		{
			if (Array.IndexOf(names, tag.Name) < 0)
			{
				throw new RtfUnexpectedElementException(string.Join("|", names), tag.Name);
			}
		}

		public static void EnsureGroupDestination(RtfGroup group, string destination)
		{
			if (group.Destination != destination)
			{
				throw new RtfUnexpectedElementException(destination, group.Destination);
			}
		}
	}

	/// <summary>
	/// Reads RTF text into a tree of groups, control words and decoded text. \'hh is decoded with
	/// the code page of \ansicpg (1252 by default), \uN gives the character and skips the \ucN
	/// fallback characters that follow it; \bin data is kept as hex text like a \pict's data.
	/// </summary>
	internal class RtfParser
	{
		private readonly TextReader reader;
		private readonly StringBuilder text = new StringBuilder();
		private readonly List<byte> pendingBytes = new List<byte>();
		private Encoding encoding = GetEncoding(1252);
		private readonly Stack<int> unicodeSkipCounts = new Stack<int>();
		private int unicodeSkipCount = 1;
		private int charactersToSkip;

		private RtfParser(TextReader reader)
		{
			this.reader = reader;
		}

		public static RtfGroup Parse(Stream input)
		{
			// RTF is 7-bit text; Latin-1 keeps every byte as one char so \bin data survives.
			using (StreamReader streamReader = new StreamReader(input, Encoding.GetEncoding(28591)))
			{
				return new RtfParser(streamReader).ParseRoot();
			}
		}

		public static RtfGroup Parse(string rtf)
		{
			return new RtfParser(new StringReader(rtf)).ParseRoot();
		}

		private static Encoding GetEncoding(int codePage)
		{
			try
			{
				return Encoding.GetEncoding(codePage);
			}
			catch (Exception)
			{
				return Encoding.GetEncoding(28591);
			}
		}

		private RtfGroup ParseRoot()
		{
			int c;
			do
			{
				c = this.reader.Read();
			}
			while (c != -1 && c != '{');

			if (c == -1)
			{
				throw new RtfEmptyDocumentException("The RTF document contains no group.");
			}

			RtfGroup root = new RtfGroup();
			Stack<RtfGroup> groups = new Stack<RtfGroup>();
			RtfGroup current = root;
			this.unicodeSkipCounts.Push(this.unicodeSkipCount);

			while ((c = this.reader.Read()) != -1)
			{
				switch (c)
				{
					case '{':
						this.FlushText(current);
						RtfGroup group = new RtfGroup();
						current.Add(group);
						groups.Push(current);
						this.unicodeSkipCounts.Push(this.unicodeSkipCount);
						current = group;
						break;
					case '}':
						this.FlushText(current);
						if (groups.Count == 0)
						{
							return root;
						}

						current = groups.Pop();
						this.unicodeSkipCount = this.unicodeSkipCounts.Pop();
						this.charactersToSkip = 0;
						break;
					case '\\':
						this.ReadControl(current);
						break;
					case '\r':
					case '\n':
						break;
					default:
						this.AddChar((char)c);
						break;
				}
			}

			throw new RtfBraceNestingException("The RTF document ends inside a group.");
		}

		private void ReadControl(RtfGroup current)
		{
			int c = this.reader.Read();
			if (c == -1)
			{
				throw new RtfStructureException("The RTF document ends after a backslash.");
			}

			if (IsLetter(c))
			{
				StringBuilder name = new StringBuilder();
				name.Append((char)c);
				while (IsLetter(this.reader.Peek()))
				{
					name.Append((char)this.reader.Read());
				}

				string value = null;
				if (this.reader.Peek() == '-' || IsDigit(this.reader.Peek()))
				{
					StringBuilder number = new StringBuilder();
					number.Append((char)this.reader.Read());
					while (IsDigit(this.reader.Peek()))
					{
						number.Append((char)this.reader.Read());
					}

					value = number.ToString();
				}

				// One space after a control word is its delimiter.
				if (this.reader.Peek() == ' ')
				{
					this.reader.Read();
				}

				this.HandleControlWord(current, name.ToString(), value);
				return;
			}

			switch (c)
			{
				case '\\':
				case '{':
				case '}':
					this.AddChar((char)c);
					break;
				case '~':
					this.AddChar('\u00A0');
					break;
				case '-':
					this.AddChar('\u00AD');
					break;
				case '*':
					current.IsExtensionDestination = true;
					break;
				case '\'':
					this.ReadHexByte();
					break;
				case '\r':
				case '\n':
					this.AddTag(current, new RtfTag("par", null));
					break;
				case '_':
					this.AddTag(current, new RtfTag("_", null));
					break;
			}
		}

		private void HandleControlWord(RtfGroup current, string name, string value)
		{
			RtfTag tag = new RtfTag(name, value);
			switch (name)
			{
				case "ansicpg":
					this.encoding = GetEncoding(tag.ValueAsNumber);
					break;
				case "uc":
					this.unicodeSkipCount = tag.ValueAsNumber;
					return;
				case "u":
					if (this.charactersToSkip > 0)
					{
						this.charactersToSkip--;
						return;
					}

					this.FlushBytes();
					int code = tag.ValueAsNumber;
					this.text.Append((char)(code < 0 ? code + 65536 : code));
					this.charactersToSkip = this.unicodeSkipCount;
					return;
				case "bin":
					this.FlushText(current);
					StringBuilder hex = new StringBuilder();
					for (int i = 0; i < tag.ValueAsNumber; i++)
					{
						int b = this.reader.Read();
						if (b == -1)
						{
							break;
						}

						hex.Append(((byte)b).ToString("x2"));
					}

					current.Add(new RtfText(hex.ToString()));
					return;
			}

			this.AddTag(current, tag);
		}

		private void AddTag(RtfGroup current, RtfTag tag)
		{
			this.FlushText(current);
			this.charactersToSkip = 0;
			current.Add(tag);
		}

		private void ReadHexByte()
		{
			int high = HexValue(this.reader.Read());
			int low = HexValue(this.reader.Read());
			if (high < 0 || low < 0)
			{
				throw new RtfHexEncodingException("Invalid \\' hex escape.");
			}

			if (this.charactersToSkip > 0)
			{
				this.charactersToSkip--;
				return;
			}

			this.pendingBytes.Add((byte)(high * 16 + low));
		}

		private void AddChar(char c)
		{
			if (this.charactersToSkip > 0)
			{
				this.charactersToSkip--;
				return;
			}

			this.FlushBytes();
			this.text.Append(c);
		}

		private void FlushBytes()
		{
			if (this.pendingBytes.Count > 0)
			{
				this.text.Append(this.encoding.GetString(this.pendingBytes.ToArray()));
				this.pendingBytes.Clear();
			}
		}

		private void FlushText(RtfGroup current)
		{
			this.FlushBytes();
			if (this.text.Length > 0)
			{
				current.Add(new RtfText(this.text.ToString()));
				this.text.Length = 0;
			}
		}

		private static bool IsLetter(int c)
		{
			return (c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z');
		}

		private static bool IsDigit(int c)
		{
			return c >= '0' && c <= '9';
		}

		private static int HexValue(int c)
		{
			if (c >= '0' && c <= '9')
			{
				return c - '0';
			}

			if (c >= 'a' && c <= 'f')
			{
				return c - 'a' + 10;
			}

			if (c >= 'A' && c <= 'F')
			{
				return c - 'A' + 10;
			}

			return -1;
		}
	}
}
