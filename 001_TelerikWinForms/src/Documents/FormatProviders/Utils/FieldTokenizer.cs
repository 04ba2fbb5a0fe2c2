using System;
using System.Collections.Generic;
using System.Text;

namespace Telerik.WinForms.Documents.FormatProviders.Utils
{
	public abstract class FieldToken
	{
		protected FieldToken()
		{ 
		}
	}

	public class FieldSwitchToken : FieldToken
	{
		string @switch;

		public string Switch
		{
			get
			{
				return this.@switch;
			}
			set
			{
				// Switches are stored lower-cased so comparisons ignore case; a null value throws
				// here.
				this.@switch = value.ToLower();
			}
		}

		public FieldSwitchToken()
		{ 
		}

		public FieldSwitchToken(string @switch)
		{
			this.Switch = @switch;
		}

		public override string ToString()
		{
			return "Switch: " + Switch;
		}
	}

	public class FieldTextToken : FieldToken
	{
		public string Text { get; set; }

		public FieldTextToken()
		{ 
		}

		public FieldTextToken(string text)
		{
			this.Text = text;
		}

		public override string ToString()
		{
			return "Text: " + Text;
		}
	}

	public class FieldTokenizer
	{
		[Flags]
		enum State
		{
			/// <summary>
			/// Flags so SeenBackslash can be combined with Start or InEscapedTextToken; the switch
			/// matches exact combinations only.
			/// </summary>
			Start = 0x1, SeenBackslash = 0x2, InUnescapedTextToken = 0x4, InEscapedTextToken = 0x8, InSwitchToken = 0x10, AfterToken = 0x20
		}

		// tokenize a field's instruction string according to word's command-line syntax
		public static FieldToken[] Tokenize(string source)
		{
			// trim whitespace from outside
			source = source.Trim();

			// machine state
			State state = State.Start;
			List<FieldToken> tokens = new List<FieldToken>();
			StringBuilder temp = new StringBuilder();
			foreach (char c in source)
			{
				switch (state)
				{
					case State.Start:
						{
							// interpret character based on type
							// ************* token separator **************  
							if (char.IsWhiteSpace(c))
							{
								// add a field text token for the last token list (can be empty, consecutive tokens without whitespace or separated by multiple whitespace)
								tokens.Add(new FieldTextToken(""));
								break;
							}
							// ************* escape character **************  
							else if (c == '\\')
							{
								// Combines with Start; the next character decides between a switch
								// and an empty switch.
								state |= State.SeenBackslash;
								break;
							}
							// ************* quote character **************  
							else if (c == '"')
							{
								state = State.InEscapedTextToken;
								break;
							}
							// ************* unescaped text character **************  
							else
							{
								state = State.InUnescapedTextToken;
								temp.Append(c);
								break;
							}
						}
					case (State.Start | State.SeenBackslash):
						{
							// interpret character based on type
							// ************* token separator **************  
							if (char.IsWhiteSpace(c))
							{
								// A lone backslash followed by whitespace becomes an empty switch
								// token.
								state = State.Start;
								tokens.Add(new FieldSwitchToken(""));
								break;
							}
							// ************* switch character **************  
							else
							{
								state = State.InSwitchToken;
								temp.Append(c);
								break;
							}
						}
					case State.InSwitchToken:
						{
							// interpret character based on type
							// ************* token separator **************  
							if (char.IsWhiteSpace(c))
							{
								tokens.Add(new FieldSwitchToken(temp.ToString()));
								temp.Clear();
								state = State.Start;
								break;
							}
								// ************* unescaped text character **************  
							else
							{
								temp.Append(c);
								break;
							}
						}
					case State.InUnescapedTextToken:
						{
							// interpret character based on type
							// ************* token separator **************  
							if (char.IsWhiteSpace(c))
							{
								tokens.Add(new FieldTextToken(temp.ToString()));
								temp.Clear();
								state = State.Start;
								break;
							}
							// ************* unescaped text character **************  
							else
							{
								temp.Append(c);
								break;
							}
						}
					// Inside quotes a backslash escapes the next character, so \" and \\ add a
					// literal quote or backslash.
					case (State.InEscapedTextToken | State.SeenBackslash):
						{
							// ************* escaped text character **************  
							temp.Append(c);
							state = State.InEscapedTextToken;
							break;
						}
					case State.InEscapedTextToken:
						{
							// interpret character based on type
							// ************* escape character **************  
							if (c == '\\')
							{
								state = State.InEscapedTextToken | State.SeenBackslash;
								break;
							}
							// ************* quote character **************  
							else if (c == '"')
							{
								tokens.Add(new FieldTextToken(temp.ToString()));
								temp.Clear();
								// A closing quote must be followed by whitespace or the end of
								// input.
								state = State.AfterToken;
								break;
							}
							// ************* escaped text character **************  
							else
							{
								temp.Append(c);
								break;
							}
						}
					case State.AfterToken:
						{
							// interpret character based on type
							// ************* token separator **************  
							if (char.IsWhiteSpace(c))
							{
								state = State.Start;
								break;
							}
							// ************* error **************  
							else
							{
								// Text directly after a closing quote, as in "a"b, is rejected.
								throw new FormatException();
							}
						}
					default:
						{
							throw new InvalidOperationException();
						}
				}
			}
			// remainder
			switch (state)
			{
				case State.Start:
				case State.AfterToken:
					break;
				case State.InSwitchToken:
					// add last switch
					tokens.Add(new FieldSwitchToken(temp.ToString()));
					temp.Clear();
					break;
				case State.InUnescapedTextToken:
					// add last text token
					tokens.Add(new FieldTextToken(temp.ToString()));
					temp.Clear();
					break;
				// Ending inside quotes or just after a backslash leaves an incomplete token, so
				// the input is rejected.
				default:
					throw new FormatException();
			}
			// convert the list to an array.
			return tokens.ToArray();
		}
	}
}
