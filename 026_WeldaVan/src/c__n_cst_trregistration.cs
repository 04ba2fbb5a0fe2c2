/*
 * Cycles the connection of every transaction object held by the registration service. of_reconnect
 * and of_reconnect_immediate both fetch the registered list through
 * of_getregistered_1_1438818035_1557882658, which forwards to the base class getter, then walk
 * that array from 1 to its upper bound. The first posts of_disconnect and of_connect through the
 * current session so they run later. The second calls them directly, one after the other. Both
 * return 1 once the loop ends.
 */
using System.ComponentModel;
using Sybase.PowerBuilder;
using Win = Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_cst_trregistration", PBGroupType.Subclass, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\combase.pbl", null, "dotnetxmlapi")]
class c__n_cst_trregistration : c__pfc_n_cst_trregistration {
    
    [PBFunctionAttribute("of_reconnect", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt of_reconnect() {
        c__n_tr ln_tr = null;
        PBArray lnv_tr = new PBUnboundedArray(typeof(c__n_tr));
        PBInt li_count = PBInt.DefaultValue;
        // The array is passed by reference, so the wrapper fills lnv_tr with the registered
        // transaction objects.
        of_getregistered_1_1438818035_1557882658(this, ref lnv_tr);
        li_count = new PBInt(1);
        // PowerBuilder arrays start at 1, and UpperBound is re-read on each pass. An empty array
        // has upper bound 0, so the loop body never runs and the method still returns 1.
        while (li_count <= (PBInt)Sybase.PowerBuilder.PBSystemFunctions.UpperBound((PBAny)lnv_tr)) {
            // The two posted calls below are queued on the session rather than run here,
            // disconnect first and connect second. Both run only after the current script returns.
            ln_tr = (c__n_tr)lnv_tr[(PBLong)li_count];
            ((PBSessionBase)Win.PBSession.CurrentSession).PostMethod(ln_tr, "of_disconnect", new PBArgument[0]);
            ((PBSessionBase)Win.PBSession.CurrentSession).PostMethod(ln_tr, "of_connect", new PBArgument[0]);
            li_count = li_count + (PBInt)(short)1;
        }
        return new PBInt(1);
    }
    
    [PBFunctionAttribute("of_reconnect_immediate", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt of_reconnect_immediate() {
        c__n_tr ln_tr = null;
        PBArray lnv_tr = new PBUnboundedArray(typeof(c__n_tr));
        PBInt li_count = PBInt.DefaultValue;
        of_getregistered_1_1438818035_1557882658(this, ref lnv_tr);
        li_count = new PBInt(1);
        while (li_count <= (PBInt)Sybase.PowerBuilder.PBSystemFunctions.UpperBound((PBAny)lnv_tr)) {
            ln_tr = (c__n_tr)lnv_tr[(PBLong)li_count];
            // The direct calls finish the disconnect before the connect starts, all within this
            // call.
            ln_tr.of_disconnect();
            ln_tr.of_connect();
            li_count = li_count + (PBInt)(short)1;
        }
        return new PBInt(1);
    }
    
    [PBEventAttribute("create")]
    public override void create() {
        base.create();
    }
    
    [PBEventAttribute("destroy")]
    public override void destroy() {
        base.destroy();
    }
    
    /// <summary>
    /// Passes atr_obj by reference to this__object's of_getregistered_1_1438818035 so that method
    /// fills the caller's array, and hands back whatever integer it returns.
    /// </summary>
    public PBInt of_getregistered_1_1438818035_1557882658(c__pfc_n_cst_trregistration this__object, ref PBArray atr_obj) {
        PBInt returnValue = new PBInt();
        returnValue = this__object.of_getregistered_1_1438818035(ref atr_obj);
        return returnValue;
    }
    
    public c__n_cst_trregistration() {
        _init();
    }
    
    /// <summary>
    /// A PBAny holding an unbounded any array becomes a new instance filled by
    /// FromUnboundedAnyArray, or null when that call returns 0 or less. Any other value is cast
    /// directly, which throws if it holds an unrelated type.
    /// </summary>
    public static explicit operator c__n_cst_trregistration(Sybase.PowerBuilder.PBAny v) {
        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
            Sybase.PowerBuilder.PBUnboundedAnyArray array = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
            c__n_cst_trregistration ret = new c__n_cst_trregistration();
            if (ret.FromUnboundedAnyArray(array) > 0) {
                return ret;
            } else {
                return null;
            }
        } else {
            return (c__n_cst_trregistration)v.Value;
        }
    }
}
