// PFC pfc_n_ds (compfc.pbl): the multi-table update service switch that n_intdata_contactb2c calls.
using Sybase.PowerBuilder;

internal partial class c__pfc_n_ds
{
    /// <summary>Switches the multi-table update service on (creating it) or off.</summary>
    public virtual PBInt of_SetMultiTable(PBBoolean ab_switch)
    {
        var self = (c__n_ds)this;
        if ((bool)PBSystemFunctions.IsNull(ab_switch)) return new PBInt(-1);
        if ((bool)ab_switch)
        {
            if (!(bool)PBSystemFunctions.IsValid(self.inv_multitable))
            {
                self.inv_multitable = (c__n_cst_dssrv_multitable)CreateInstance(typeof(c__n_cst_dssrv_multitable));
                self.inv_multitable.of_setrequestor(self);
            }
        }
        else if ((bool)PBSystemFunctions.IsValid(self.inv_multitable)) { PBSessionBase.Destroy(self.inv_multitable); self.inv_multitable = null; }
        return new PBInt(1);
    }
}
