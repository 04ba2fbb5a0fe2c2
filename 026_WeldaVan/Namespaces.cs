// Namespaces that files of 026 import from the PowerBuilder libraries they came from (pfc, the
// framework and product libraries) although no member of them is used; declared here so the imports resolve.
namespace pfc { }
namespace pbl7020000 { }
namespace NVOCS { }
namespace WeldaVan.DotNetXmlApi { }
namespace WeldaVan.Framework { }
