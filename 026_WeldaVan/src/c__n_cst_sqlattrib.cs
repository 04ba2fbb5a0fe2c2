/*
 * Wraps its base class with create and destroy events that raise the constructor and destructor
 * events by name. It also adds a typed Clone and an explicit cast from PBAny, which either builds
 * a new instance from an unbounded any array or casts the held value directly.
 */
using System;
using Sybase.PowerBuilder;
[PBGroup("n_cst_sqlattrib", PBGroupType.NONVISUALOBJECT, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\combase.pbl", null, "dotnetxmlapi")]
[PBAutoInstantiateAttribute()]
partial class c__n_cst_sqlattrib: c__pfc_n_cst_sqlattrib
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

    //-------------- Clone -----------------     
    public override System.Object Clone()
    {
        c__n_cst_sqlattrib TypedClone = (c__n_cst_sqlattrib)base.Clone();
        return TypedClone;
    }

//--------- constructor ------------
    public c__n_cst_sqlattrib()
    {
        _init();
	}

    //---------------------------------- cast from --------------------------------
	public static explicit operator c__n_cst_sqlattrib(PBAny v)
	{
        if( v.Value is PBUnboundedAnyArray )
        {
            PBUnboundedAnyArray s = (PBUnboundedAnyArray)v.Value;
            c__n_cst_sqlattrib obj = new c__n_cst_sqlattrib();
            // A result above zero counts as success; any other result makes the cast yield null.
            if (obj.FromUnboundedAnyArray(s)>0) 
                return obj;
            else 
                return null; 
        }
        // A value of another type throws InvalidCastException here.
        return (c__n_cst_sqlattrib)v.Value;
	}

	
}
