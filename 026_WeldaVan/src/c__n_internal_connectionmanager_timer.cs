/*
 * Timing object that drives the connection manager's idle check. setconnectionmanager stores the
 * manager and starts the timer with an interval of 1220; on each timer event checkidle is called
 * on the stored manager if it is still valid. create and destroy fire the constructor and
 * destructor events around the base calls.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_internal_connectionmanager_timer", PBGroupType.Standard, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_internal_connectionmanager_timer : PBTiming
{
    [PBVariable(VariableTypeKind.Instance, "ln_connectmanager", null, "n_internal_connectionmanager_timer", null, null, PBModifier.Public, "")]
    public c__n_internal_connectionmanager ln_connectmanager;

    [PBFunction("setconnectionmanager", new string[] {"n_internal_connectionmanager"}, (PBModifier)PBModifier.Public, (PBFunctionType)PBFunctionType.User)]
    public virtual PBInt setconnectionmanager(c__n_internal_connectionmanager connectionmanager)
    {

        ln_connectmanager = connectionmanager;
        // Timer events fire only after this Start call; the interval is passed unchanged.
        this.Start(new PBDouble(1220));
        return new PBInt(1);
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
        this.TriggerEvent(new PBString("constructor"));
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        // Destructor fires before base cleanup so handlers still see a live object.
        this.TriggerEvent(new PBString("destructor"));
        base.destroy();
    }

    [PBEvent("timer")]
    public override void timer()
    {

        // Checked each tick because the manager may have been destroyed after being stored.
        if ((bool) PBSystemFunctions.IsValid(ln_connectmanager))
        {
            ln_connectmanager.checkidle();
        }
    }

    public c__n_internal_connectionmanager_timer()
    {
        _init();
    }

    /// <summary>
    /// Same PBAny conversion as the manager: arrays fill a new instance or give null, other values
    /// are cast directly.
    /// </summary>
    public static explicit operator c__n_internal_connectionmanager_timer(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray pbv = (PBUnboundedAnyArray)v.Value;
            c__n_internal_connectionmanager_timer vPBPowerObject = new c__n_internal_connectionmanager_timer();
            if (vPBPowerObject.FromUnboundedAnyArray(pbv) > 0)
            {
                return vPBPowerObject;
            }
            else
            {
                return null;
            }
        }
        else
        {
            return (c__n_internal_connectionmanager_timer)v.Value;
        }
    }
}
