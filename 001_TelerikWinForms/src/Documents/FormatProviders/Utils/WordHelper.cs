/*
 * Escapes strings and builds HYPERLINK field instructions for field export.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Utils
{
	using System;
	using System.Text;

	static class WordHelper
	{
		/// <summary>
		/// Prefixes each backslash and double quote with a backslash, so a"b becomes a\"b; null
		/// gives an empty string.
		/// </summary>
		public static string AddSlashes(string source)
		{
			if (source == null)
				return string.Empty;
			StringBuilder ret = new StringBuilder(source.Length);
			for (int i = 0; i < source.Length; i++)
			{
				if ((source[i] == '\\') || (source[i] == '"'))
					ret.Append('\\');
				ret.Append(source[i]);
			}
			return ret.ToString();
		}

		/// <summary>
		/// Anchors use the \l switch; otherwise the target is written after \t as _blank or _self,
		/// and any other target throws.
		/// </summary>
		public static string GetHyperlinkFieldInstruction(HyperlinkInfo hyperlinkInfo)
		{
			if (hyperlinkInfo.IsAnchor)
			{
				return "HYPERLINK " + "\\l \"" + WordHelper.AddSlashes(hyperlinkInfo.NavigateUri) + "\"";
			}
			if (hyperlinkInfo.Target == HyperlinkTargets.Blank)
			{
				return "HYPERLINK " + "\"" + WordHelper.AddSlashes(hyperlinkInfo.NavigateUri) + "\" \\t \"_blank\"";
			}
			if (hyperlinkInfo.Target == HyperlinkTargets.Self)
			{
				return "HYPERLINK " + "\"" + WordHelper.AddSlashes(hyperlinkInfo.NavigateUri) + "\" \\t \"_self\"";
			}

			throw new NotSupportedException("Unsupported hyperlink target");
		}
	}
}
