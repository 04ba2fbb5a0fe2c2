// PFC service pfc_n_cst_trregistration (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_trregistration", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_trregistration : PBNonVisualObject
{
    readonly System.Collections.Generic.List<c__n_tr> registered = new System.Collections.Generic.List<c__n_tr>();

    public virtual PBInt of_register(c__n_tr atr_obj) { if (atr_obj == null || registered.Contains(atr_obj)) return new PBInt(-1); registered.Add(atr_obj); return new PBInt(1); }
    public virtual PBInt of_unregister(c__n_tr atr_obj) { return new PBInt((short)(registered.Remove(atr_obj) ? 1 : -1)); }

    /// <summary>The registered transaction objects; returns their number.</summary>
    public virtual PBInt of_getregistered_1_1438818035(ref PBArray atr_obj)
    {
        atr_obj.AssignFrom(new PBUnboundedArray(typeof(c__n_tr)));
        registered.RemoveAll(t => !(bool)PBSystemFunctions.IsValid(t));
        foreach (var t in registered) atr_obj.Add(t);
        return new PBInt((short)registered.Count);
    }
}
