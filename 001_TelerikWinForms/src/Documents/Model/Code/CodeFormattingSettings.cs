/*
 * Options for one formatting call: the language selects tagger and styles, and the flags enable
 * line numbering and alternating line styles.
 */
namespace Telerik.WinForms.Documents.Model.Code
{
	public class CodeFormattingSettings
	{
		public CodeFormattingSettings(CodeLanguage codeLanguage)
		{
			this.CodeLanguage = codeLanguage;
		}

		public CodeLanguage CodeLanguage { get; set; }

		public bool IsLineNumberingEnabled { get; set; }

		public bool IsAlternatingLinesEnabled { get; set; }
	}
}
