// Stands in for namespaces of the Telerik WinControls assemblies that the callers import with a using directive
// but take no type from. A namespace exists for a referencing compilation only when it holds a type, so each
// gets one internal marker.
namespace Telerik.WinControls.Commands { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.ComponentModel { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.Design { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.ElementTree { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.Elements { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.Layouts { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.Localization { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.Primitives.PaintParticipant { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.RenderingUI.Shapes { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.Styles.VisualStyleBuilders { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.UI.Core { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.UI.Interfaces { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.UI.Localization { internal static class NamespaceMarker { } }
namespace Telerik.WinControls.UI.ValueTypeConstraints { internal static class NamespaceMarker { } }
