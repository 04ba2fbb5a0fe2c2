// Gap: the licensing code calls these two counts by their PowerScript names with a transaction by reference;
// the generated class holds them only in their mangled generic form. Thin forwarders join the two.
using Sybase.PowerBuilder;

internal partial class c__n_internal_dbuserinfo
{
    public virtual PBLong of_getnumdistinctpscrmconnections(ref c__n_tr an_dbconn) { return of_getnumdistinctpscrmconnections_1_1438818035(ref an_dbconn); }
    public virtual PBLong of_getnumconfiguredmobileusers(ref c__n_tr an_dbconn) { return of_getnumconfiguredmobileusers_1_1438818035(ref an_dbconn); }
}
