// Stands in for the Telerik WinControls assembly attributes: the rich-text editor assembly overrides the core's
// protected internal members, as the real assemblies allow each other.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Telerik.WinControls.RichTextEditor")]
