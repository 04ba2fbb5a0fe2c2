/*
 * Exposes four shared CodeLanguage instances created once by the static constructor. The formatter
 * registers its built-in taggers under these, so any new CodeLanguage named C#, PHP, JavaScript or
 * XML matches one of them as a key.
 */
namespace Telerik.WinForms.Documents.Model.Code
{
	public static class CodeLanguages
	{
		private static readonly CodeLanguage cSharp;
		private static readonly CodeLanguage php;
		private static readonly CodeLanguage javaScript;
		private static readonly CodeLanguage xml;

		public static CodeLanguage CSharp
		{
			get
			{
				return cSharp;
			}
		}

		public static CodeLanguage Php
		{
			get
			{
				return php;
			}
		}

		public static CodeLanguage JavaScript
		{
			get
			{
				return javaScript;
			}
		}

		public static CodeLanguage Xml
		{
			get
			{
				return xml;
			}
		}

		static CodeLanguages()
		{
			cSharp = new CodeLanguage("C#");
			php = new CodeLanguage("PHP");
			javaScript = new CodeLanguage("JavaScript");
			xml = new CodeLanguage("XML");
		}
	}
}
