// PFC service pfc_n_cst_filesrvwin32 (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_filesrvwin32", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_filesrvwin32 : c__n_cst_filesrv
{
}

[PBGroup("n_cst_filesrvwin32", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__n_cst_filesrvwin32 : c__pfc_n_cst_filesrvwin32
{
}
