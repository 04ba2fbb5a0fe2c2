/*
 * Wraps the contactspendlimit table as a detail data object keyed on limitid, with the DataObject
 * d_detail_contactspendlimit. The constructor must run before load because it sets that
 * DataObject.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_intdata_contactspendlimit", PBGroupType.UserObject, "", g_pbtarget = @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", g_pborca_version = "dotnetxmlapi")]
class c__n_intdata_contactspendlimit:c__n_internaldataobj_detail
{
[PBFunctionAttribute("load", new Type[] {typeof(PBLong)}, PBModifier.None, PBFunctionType.Public)]
public virtual PBInt load (PBLong limitid)
{
// This calls Retrieve on ids_data directly rather than of_saferetrieve. The limit id is passed as
// a string, and the result is narrowed to PBInt.
return (PBInt)ids_data.Retrieve((PBAny)PBSystemFunctions.String(limitid));
}
[PBEventAttribute("create")]
public override void create ()
{
base.create();
}
[PBEventAttribute("destroy")]
public override void destroy ()
{
base.destroy();
}
[PBEventAttribute("constructor")]
[PBEventTokenAttribute(PBEventTokens.PBR_CONSTRUCTOR)]
public override PBLong constructor ()
{
PBLong constructor = PBLong.DefaultValue;
base.constructor();
is_maintablename = "contactspendlimit";
is_primarykeyfield = "limitid";
// The name is built from the table name above, giving "d_detail_contactspendlimit".
ids_data.DataObject = "d_detail_" + is_maintablename;
return 0;
}
public c__n_intdata_contactspendlimit ()
{
_init();
}
public static explicit operator c__n_intdata_contactspendlimit(PBAny v)
{
if (v.Value is PBUnboundedAnyArray ) { PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value; var rtn = new c__n_intdata_contactspendlimit(); if (rtn.FromUnboundedAnyArray(a) > 0) return rtn; return null;}
return (c__n_intdata_contactspendlimit)v.Value;}
}
