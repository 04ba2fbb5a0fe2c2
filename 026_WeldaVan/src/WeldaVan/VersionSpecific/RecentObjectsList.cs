// The recent-objects history list that 006's XmlApi.RecentObjectsList asks the object factory for
// (getrecentobjectslist) and that exists nowhere in 026: the user's recently used objects (type and id), newest
// first, kept in dba.recentobjects.
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

/// <summary>
/// This list stores its data in the recentobjects table through the d_list_recentobjects
/// DataWindow; n_comlist_recentobjects below wraps it.
/// </summary>
[PBGroup("n_intlist_recentobjects", PBGroupType.NonVisual, "", "intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_intlist_recentobjects : c__n_internaldataobj_list
{
    /// <summary>Records that the current user used the object now (a repeat moves it to the top).</summary>
    [PBFunction("addtohistory", new string[] { "string", "string" }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt addtohistory(PBString objecttype, PBString objectid)
    {
        // A null type or id, or a blank type, returns -1; a blank id is accepted.
        if ((bool)(PBSystemFunctions.IsNull(objecttype) | PBSystemFunctions.IsNull(objectid) | PBSystemFunctions.Trim(objecttype) == new PBString(""))) return new PBInt(-1);
        PBString ls_user = getappobj().getuserid();
        // The timestamp is the local date and time of the call; preparerecenthistoryquery sorts on
        // it, newest first.
        PBDateTime ldt_now = PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now());
        IPBValue[] values = new IPBValue[] { ls_user, objecttype, objectid, ldt_now };
        // The text fragments interleave with the four values as host variables; "on existing
        // update" turns the insert into an update when a row with the same primary key exists.
        PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string[] { "insert into dba.recentobjects (usercode, objecttype, objectid, lastaccessed) on existing update values (", ", ", ", ", ", ", ")" }, values), values, io_transactionobject);
        // On a non-zero SQLCode, -1 is returned without a commit or rollback.
        if ((bool)(io_transactionobject.SQLCode != new PBLong(0))) return new PBInt(-1);
        // The commit's result is ignored, and it commits everything pending on the shared
        // transaction object.
        io_transactionobject.of_commit();
        return new PBInt(1);
    }

    /// <summary>Limits the list to the current user's history, newest first.</summary>
    [PBFunction("preparerecenthistoryquery", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBInt preparerecenthistoryquery()
    {
        // Criteria are cleared first so they do not pile up across repeated calls.
        clearselectcriteria();
        addselectcriteria(new PBString("recentobjects.usercode"), getappobj().getuserid(), new PBInt(1));
        return (PBInt)setsqlsort(new PBString("recentobjects.lastaccessed DESC"), new PBBoolean(true));
    }

    /// <summary>Retrieves the current user's history; the number of rows.</summary>
    [PBFunction("loadhistory", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual PBLong loadhistory()
    {
        // Each load rebuilds the user filter and sort before retrieving, so the user id is read
        // fresh every time.
        if ((bool)(preparerecenthistoryquery() != new PBInt(1))) return new PBLong(-1);
        return retrieve();
    }

    [PBEvent("constructor")]
    public override PBLong constructor()
    {
        // The base constructor runs first, and the DataWindow object and main table set after it
        // replace whatever the base set.
        base.constructor();
        is_dwlist = new PBString("d_list_recentobjects");
        ids_data.DataObject = is_dwlist;
        is_maintablename = new PBString("recentobjects");
        return new PBLong(0);
    }

    public c__n_intlist_recentobjects() { _init(); }
}

[PBGroup("n_comlist_recentobjects", PBGroupType.NonVisual, "", "prospcom.pbl", null, "dotnetxmlapi")]
internal class c__n_comlist_recentobjects : c__n_comdataobj_list
{
    public override PBString getnewinternalobjectname() { return new PBString("n_intlist_recentobjects"); }

    public virtual c__n_intlist_recentobjects getinternaldescendentlist() { return (c__n_intlist_recentobjects)getbaseinternalobject(); }

    /// <summary>
    /// The internal list is created lazily on first use, or again if the old one is no longer
    /// valid, and registered through setbaseinternalobject; later calls reuse it.
    /// </summary>
    public override c__n_internalobject getbaseinternalobject()
    {
        if (!(bool)PBSystemFunctions.IsValid(io_baseinternalobject))
        {
            io_baseinternalobject = (c__n_intlist_recentobjects)CreateInstance(typeof(c__n_intlist_recentobjects));
            setbaseinternalobject(io_baseinternalobject);
        }
        return io_baseinternalobject;
    }

    /// <summary>
    /// All three calls forward to the internal list, creating it on demand.
    /// </summary>
    public virtual PBInt addtohistory(PBString objecttype, PBString objectid) { return getinternaldescendentlist().addtohistory(objecttype, objectid); }
    public virtual PBInt preparerecenthistoryquery() { return getinternaldescendentlist().preparerecenthistoryquery(); }
    public virtual PBLong loadhistory() { return getinternaldescendentlist().loadhistory(); }

    public c__n_comlist_recentobjects() { _init(); }
}

internal partial class c__n_com_objectfactory
{
    [PBFunction("getrecentobjectslist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_recentobjects getrecentobjectslist()
    {
        // Every call makes a new list that shares the factory's internal application.
        var ret = (c__n_comlist_recentobjects)CreateInstance(typeof(c__n_comlist_recentobjects));
        ret.setinternalapplication(getinternalapplication());
        return ret;
    }
}

namespace WeldaVan.VersionSpecific
{
    /// <summary>
    /// This is the .NET-facing wrapper: each method switches to the wrapped object's PowerBuilder
    /// session, makes the call, then restores the previous session.
    /// </summary>
    public class n_comlist_recentobjects : n_comdataobj_list
    {
        internal n_comlist_recentobjects(c__n_comlist_recentobjects nvo) { base.__nvo__ = nvo; }

        public virtual short addtohistory(string objecttype, string objectid)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            short r = (short)((c__n_comlist_recentobjects)__nvo__).addtohistory(new PBString(objecttype), new PBString(objectid));
            c__dotnetxmlapi.RestoreOldSession();
            return r;
        }

        public virtual short preparerecenthistoryquery()
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            short r = (short)((c__n_comlist_recentobjects)__nvo__).preparerecenthistoryquery();
            c__dotnetxmlapi.RestoreOldSession();
            return r;
        }

        public virtual int loadhistory()
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            int r = (int)((c__n_comlist_recentobjects)__nvo__).loadhistory();
            c__dotnetxmlapi.RestoreOldSession();
            return r;
        }
    }

    public partial class n_com_objectfactory
    {
        public virtual n_comlist_recentobjects getrecentobjectslist()
        {
            // The factory's own session is made current while the PowerBuilder list is created and
            // wrapped.
            c__dotnetxmlapi.InitSession(((PBPowerObject)this.__nvo__).Session);
            var r = new n_comlist_recentobjects(((c__n_com_objectfactory)this.__nvo__).getrecentobjectslist());
            c__dotnetxmlapi.RestoreOldSession();
            return r;
        }
    }
}
