// Stand-in for the PowerBuilder .NET runtime: namespaces of the runtime that the generated code imports
// without using a member of them (a namespace of a referenced assembly exists only through a type in it).
namespace Sybase.PowerBuilder.WinWebDataWindow { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.RichTextEdit { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.PowerScript { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Platform { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.InteropServices { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Interop { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Inet { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Xlib { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Runtime { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Databinding { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Data { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Controls { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Common { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.InstantObjects { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.PowerObjects { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.Xlib.Win { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.WinWeb.DW { internal static class NamespaceMarker { } }
namespace Sybase.PowerBuilder.WinWeb.Control { internal static class NamespaceMarker { } }
// The PowerBuilder .NET code generator's namespaces and the DataWindow engine's type libraries.
namespace Sybase.CodeGen.APIWrapper { internal static class NamespaceMarker { } }
namespace Sybase.CodeGen.PowerScript { internal static class NamespaceMarker { } }
namespace Sybase.CodeGen.PowerScript.ExternalFunctionAppendix { internal static class NamespaceMarker { } }
namespace Sybase.CodeGen.PowerScript.NumericLiterals { internal static class NamespaceMarker { } }
namespace Sybase.CodeGen.PowerScript.StringLiterals { internal static class NamespaceMarker { } }
namespace pbdwe160_tlb { internal static class NamespaceMarker { } }
namespace pbdwe165_tlb { internal static class NamespaceMarker { } }
