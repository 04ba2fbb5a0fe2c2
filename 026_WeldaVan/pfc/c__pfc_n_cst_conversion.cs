// PFC service pfc_n_cst_conversion (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_conversion", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_conversion : PBNonVisualObject
{
}
