/*
 * Tracks one field's start during export and whether output is still inside its instruction, which
 * begins as true.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Utils
{
	class FieldExportInfo
	{
		public FieldRangeStart FieldStart { get; private set; }

		public bool IsInInstruciton { get; set; }

		public FieldExportInfo(FieldRangeStart fieldStart)
		{
			this.FieldStart = fieldStart;
			this.IsInInstruciton = true;
		}
	}
}
