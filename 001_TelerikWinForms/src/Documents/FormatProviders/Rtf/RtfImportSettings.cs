/*
 * Lets callers handle font substitution during RTF import; the event is raised only when a handler
 * is attached.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Rtf
{
	using System;

	public class RtfImportSettings
	{
		public event EventHandler<FontSubstitutingEventArgs> FontSubstituting;

		internal void OnFontSubstituting(FontSubstitutingEventArgs e)
		{
			if (this.FontSubstituting != null)
			{
				this.FontSubstituting(this, e);
			}
		}
	}
}
