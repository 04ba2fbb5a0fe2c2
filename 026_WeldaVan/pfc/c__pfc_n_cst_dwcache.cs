// PFC service pfc_n_cst_dwcache (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_dwcache", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_dwcache : PBNonVisualObject
{
    sealed class Entry { public c__n_ds Ds; public string DataObject; public c__n_tr Tr; public PBArray Args; }
    readonly System.Collections.Generic.Dictionary<string, Entry> cache = new System.Collections.Generic.Dictionary<string, Entry>(System.StringComparer.OrdinalIgnoreCase);

    public virtual PBInt of_isregistered(PBString as_id) { return new PBInt((short)(!(bool)PBSystemFunctions.IsNull(as_id) && cache.ContainsKey(as_id) ? 1 : 0)); }

    /// <summary>Registers a DataWindow object under an id and retrieves it once; 1, -1 when the id is taken or it fails.</summary>
    public virtual PBInt of_register(PBString as_id, PBString as_dwobjectname, c__n_tr atr_obj) { return of_register_4_1875022546(as_id, as_dwobjectname, atr_obj, new PBUnboundedAnyArray()); }
    public virtual PBInt of_register_4_1875022546(PBString as_id, PBString as_dwobjectname, c__n_tr atr_obj, PBArray aa_args)
    {
        if ((bool)PBSystemFunctions.IsNull(as_id) || cache.ContainsKey(as_id)) return new PBInt(-1);
        var ds = (c__n_ds)CreateInstance(typeof(c__n_ds));
        ds.DataObject = as_dwobjectname;
        if ((short)ds.SetTransObject(atr_obj) != 1) return new PBInt(-1);
        var e = new Entry { Ds = ds, DataObject = as_dwobjectname, Tr = atr_obj, Args = aa_args };
        if ((int)Retrieve(e) < 0) return new PBInt(-1);
        cache[as_id] = e;
        return new PBInt(1);
    }

    static PBLong Retrieve(Entry e)
    {
        var args = new System.Collections.Generic.List<object>();
        if (e.Args != null) foreach (var a in e.Args) if (!(bool)PBSystemFunctions.IsNull(a)) args.Add(a);
        return e.Ds.Retrieve(args.ToArray());
    }

    /// <summary>The cached DataStore of an id; 1, or -1 when the id is not registered.</summary>
    public virtual PBInt of_getregistered_2_1438817508<T>(PBString as_id, ref T ads_cache) where T : c__n_ds
    {
        Entry e;
        if ((bool)PBSystemFunctions.IsNull(as_id) || !cache.TryGetValue(as_id, out e)) return new PBInt(-1);
        ads_cache = (T)e.Ds;
        return new PBInt(1);
    }

    /// <summary>Retrieves a cached DataStore again.</summary>
    public virtual PBInt of_refresh(PBString as_id)
    {
        Entry e;
        if ((bool)PBSystemFunctions.IsNull(as_id) || !cache.TryGetValue(as_id, out e)) return new PBInt(-1);
        return new PBInt((short)((int)Retrieve(e) < 0 ? -1 : 1));
    }
}

[PBGroup("n_cst_dwcache", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__n_cst_dwcache : c__pfc_n_cst_dwcache
{
}
