/*
 * Declares two auto-instantiated classes that extend their base classes without adding behaviour
 * of their own. Each class fires its constructor or destructor event from the create and destroy
 * hooks, and runs _init when constructed. Each also returns a copy typed as itself from Clone, and
 * can be cast explicitly from a PBAny.
 */
using Sybase.PowerBuilder;

[PBGroup("n_cst_conversion", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\combase.pbl", null, "dotnetxmlapi")]
[PBAutoInstantiate]
internal partial class c__n_cst_conversion : c__pfc_n_cst_conversion
{
    [PBEvent("create")]
    public override void create()
    {
        // Raising the event by name runs whatever constructor handler is attached when the object
        // is created.
        this.TriggerEvent(new PBString("constructor"));
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        this.TriggerEvent(new PBString("destructor"));
    }

    public override object Clone()
    {
        c__n_cst_conversion conversion = (c__n_cst_conversion) base.Clone();
        return conversion;
    }

    public c__n_cst_conversion()
    {
        this._init();
    }

    public static explicit operator c__n_cst_conversion(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray any = (PBUnboundedAnyArray) v.Value;
            c__n_cst_conversion conversion = new c__n_cst_conversion();
            // A result above zero from FromUnboundedAnyArray means the array filled the new
            // instance; zero or less makes the cast return null.
            if (conversion.FromUnboundedAnyArray(any) > 0)
            {
                return conversion;
            }
            return null;
        }
        // Other values are cast directly, so a null value yields null and a value of another type
        // throws InvalidCastException.
        return (c__n_cst_conversion) v.Value;
    }
}

[PBGroup("n_cst_dirattrib", (PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\combase.pbl", null, "dotnetxmlapi")]
[PBAutoInstantiate]
internal partial class c__n_cst_dirattrib : c__pfc_n_cst_dirattrib
{
    [PBEvent("create")]
    public override void create()
    {
        this.TriggerEvent(new PBString("constructor"));
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        this.TriggerEvent(new PBString("destructor"));
    }

    public override object Clone()
    {
        c__n_cst_dirattrib dirattrib = (c__n_cst_dirattrib) base.Clone();
        return dirattrib;
    }

    public c__n_cst_dirattrib()
    {
        this._init();
    }

    public static explicit operator c__n_cst_dirattrib(PBAny v)
    {
        // Follows the same array-then-direct-cast rule as the conversion class's operator.
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray any = (PBUnboundedAnyArray) v.Value;
            c__n_cst_dirattrib dirattrib = new c__n_cst_dirattrib();
            if (dirattrib.FromUnboundedAnyArray(any) > 0)
            {
                return dirattrib;
            }
            return null;
        }
        return (c__n_cst_dirattrib) v.Value;
    }
}
