/*
 * Loads and reads records of the contact_e_sessions table through the inherited data store
 * ids_data. The constructor sets the table name and key field, and builds the DataObject name from
 * them, so it must run before load. load passes the id to a safe-retrieve helper as a single
 * string argument. getsessionxml does not use ids_data: it reads a row's contact number and
 * queries SessionXML directly over the system connection.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_intdata_contact_e_sessions", PBGroupType.UserObject, "", g_pbtarget = @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", g_pborca_version = "dotnetxmlapi")]
class c__n_intdata_contact_e_sessions:c__n_internaldataobj_detail
{
[PBFunctionAttribute("load", new Type[] {typeof(PBLong)}, PBModifier.None, PBFunctionType.Public)]
public virtual PBLong load (PBLong id)
{
// The id becomes a one-element string array with bounds {1, 1}, so 7 is sent as "7". The helper's
// PBInt result is widened back to PBLong.
return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds (new int[] {1, 1}, false),PBSystemFunctions.String(id)).ToUnbounded(typeof(PBAny)));
}
[PBFunctionAttribute("getsessionxml", new Type[] {typeof(PBLong)}, PBModifier.None, PBFunctionType.Public)]
public virtual PBString getsessionxml (PBLong row)
{
c__n_tr tr1 = null;
PBString sessionxml = PBString.DefaultValue;
// The session XML is that of the contact held in the given row.
PBLong contno = PBSystemFunctions.Long(getitem(row, "contact_e_sessions_contno").ToAny());
// This query uses the application's system connection rather than the transaction object of
// ids_data.
tr1 = getappobj().getconnectionmanager().getsystemconnection();
    // The select runs at least once. It is reissued for as long as f_validateconnection reports
    // tr1 as not valid.
    do
    {
   // outputs starts with the current sessionxml as the slot the select fills. The result is read
   // back from outputs[0] afterwards.
   IPBValue[] outputs = new IPBValue[] {(IPBValue)sessionxml};
   // The statement text is split around contno, and contno is also passed as the input value
   // array.
   PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string [] {"select SessionXML  from dba.contact_e_sessions where dba.contact_e_sessions.contno = ", " "}, new IPBValue[] {contno}), new DBOutputVarInfo[] {new DBOutputVarInfo(false)}), new IPBValue[] {contno},outputs, new PBDataType[] {PBDataType.PBString}, tr1);
   sessionxml = (PBString)outputs[0];
    }
    while( !c__f_validateconnection.f_validateconnection(tr1));
return sessionxml;
}
[PBFunctionAttribute("setprimarykey", new Type[] {typeof(PBBoolean)}, PBModifier.Protected, PBFunctionType.Public)]
public override PBInt setprimarykey (PBBoolean state)
{
// This ignores state and reports 1 without touching any key field.
return 1;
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
// The base constructor runs first. The table name must be set before the DataObject line, which
// builds "d_detail_contact_e_sessions" from it.
base.constructor();
is_maintablename = "contact_e_sessions";
is_primarykeyfield = "contno";
ids_data.DataObject = "d_detail_" + is_maintablename;
return 0;
}
/// <summary>
/// This copies args into an unbounded Any array, calls of_saferetrieve_1_1875022546 on the given
/// data store, and narrows the result to PBInt.
/// </summary>
public  PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
{
       var sargs = new PBUnboundedAnyArray(); sargs.AssignFrom(args); 
var ret = this__object.of_saferetrieve_1_1875022546(sargs);
        return (PBInt)ret;
}
public c__n_intdata_contact_e_sessions ()
{
_init();
}
public static explicit operator c__n_intdata_contact_e_sessions(PBAny v)
{
// An unbounded Any array is turned into a fresh instance, or null unless FromUnboundedAnyArray
// returns more than 0. Any other value is cast directly, and a value of another type makes that
// cast throw.
if (v.Value is PBUnboundedAnyArray ) { PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value; var rtn = new c__n_intdata_contact_e_sessions(); if (rtn.FromUnboundedAnyArray(a) > 0) return rtn; return null;}
return (c__n_intdata_contact_e_sessions)v.Value;}
}
