/*
 * Handles the contact_xtra side table for a contact, using the transaction object of ids_data
 * throughout. load retrieves by contno. When nothing is found but the contact exists in
 * dba.contact, load creates a row in memory holding only the contact number and reports one row.
 * overrideinsert writes such a row to dba.contact_xtra by contno alone. It reports database errors
 * through dberror and then marks the key column NotModified.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

[PBFieldInfoCollectionAttribute("is_maintablename", "quote_xtra", typeof(PBString))]
[PBGroupAttribute("n_intdata_contact_xtra", PBGroupType.UserObject, "", g_pbtarget = @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", g_pborca_version = "dotnetxmlapi")]
class c__n_intdata_contact_xtra:c__n_internaldataobj_detail_xtra
{
[PBFunctionAttribute("load", new Type[] {typeof(PBLong)}, PBModifier.None, PBFunctionType.Public)]
public override PBLong load (PBLong id)
{
PBLong ret = PBLong.DefaultValue;
PBInt numrows = PBInt.DefaultValue;
// Criteria are cleared first so that an earlier load's contno filter does not remain alongside the
// new one.
clearselectcriteria();
addselectcriteria(("contno"),PBSystemFunctions.String(id), 1);
ret = (PBLong)ids_data.of_saferetrieve();
// Only a result of 0 leads to the fallback. Any other value, including negatives, is returned as
// it is.
if ((bool)(ret == 0) )
{
    do
    {
   IPBValue[] outputs = new IPBValue[] {(IPBValue)numrows};
   // This counts contacts with this contno. The count comes back through outputs as a PBInt.
   PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string [] {"select count (*) from dba.contact where contno = ","    "}, new IPBValue[] {(IPBValue)id}), new DBOutputVarInfo[] {new DBOutputVarInfo(false)}), new IPBValue[] {(IPBValue)id},outputs, new PBDataType[] {PBDataType.PBInt}, ids_data.itr_object);
   numrows = (PBInt)outputs[0];
    }
    while( !c__f_validateconnection.f_validateconnection(ids_data.itr_object));
    // Suppose id is 42, with a contact row but no contact_xtra row: numrows is 1, so a row is
    // prefilled with contno 42 and 1 is returned. With no contact row, ret stays 0.
    if ((bool)(numrows > 0) )
    {
        @new();
        // The code writes into row 1, so it relies on @new() leaving a row there.
        ids_data.Object[("contact_xtra_contno"), new PBUInt((ushort)1), new PBUnboundedLongArray(new PBLong[] {1})] = (PBAny)(id);
        // Column 0 addresses the whole row. Its primary-buffer status is reset to NotModified
        // after contno was filled in.
        ids_data.SetItemStatus(1, 0, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
        ret = 1;
    }
}
return ret;
}
[PBFunctionAttribute("overrideinsert", new Type[] {}, PBModifier.None, PBFunctionType.Public)]
public override PBLong overrideinsert ()
{
PBLong rtn = PBLong.DefaultValue;
PBLong custid = PBLong.DefaultValue;
PBString key = PBString.DefaultValue;
key = ("contact_xtra_contno");
// The key column name is kept in key because the same column's status is reset after the insert.
custid = (PBLong)ids_data.GetItemNumber(1, key);
do
    {
   // The inserted row has only contno. The loop repeats the insert while f_validateconnection
   // reports the connection as not valid.
   PBSQL.Insert(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new string [] {"insert INTO \"dba\".\"contact_xtra\" (\"contno\")VALUES (",")"}, new IPBValue[] {(IPBValue)custid}), new IPBValue[] {(IPBValue)custid}, ids_data.itr_object);
    }
    while( !c__f_validateconnection.f_validateconnection(ids_data.itr_object));
// SQLCode comes from the last attempt of the loop.
rtn = ids_data.itr_object.SQLCode;
if ((bool)(rtn != 0) )
{
    // A nonzero code and its error text go to dberror for primary-buffer row 1, and the method
    // returns -1.
    ids_data.dberror(ids_data.itr_object.SQLCode, ids_data.itr_object.SQLErrText, "", new PBDWBufferValue(PBDWBuffer.Primary), 1);
    return -1;
}
// On success, the return value is whatever SetItemStatus returns.
rtn = (PBLong)ids_data.SetItemStatus(1, key, new PBDWBufferValue(PBDWBuffer.Primary), new PBDWItemStatusValue(PBDWItemStatus.NotModified));
return rtn;
}
[PBEventAttribute("constructor")]
[PBEventTokenAttribute(PBEventTokens.PBR_CONSTRUCTOR)]
public override PBLong constructor ()
{
PBLong constructor = PBLong.DefaultValue;
base.constructor();
// This sets the table name after the base constructor. No DataObject is assigned here.
is_maintablename = "contact_xtra";
return 0;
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
public c__n_intdata_contact_xtra ()
{
_init();
}
public static explicit operator c__n_intdata_contact_xtra(PBAny v)
{
if (v.Value is PBUnboundedAnyArray ) { PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value; var rtn = new c__n_intdata_contact_xtra(); if (rtn.FromUnboundedAnyArray(a) > 0) return rtn; return null;}
return (c__n_intdata_contact_xtra)v.Value;}
}
