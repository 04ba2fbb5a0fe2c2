/*
 * Wraps the contact_extranet table as a detail data object whose DataObject is
 * d_detail_contact_extranet. No key field is set here. load retrieves by one id through the
 * safe-retrieve helper. setitem sits in front of the inherited setitem. Writes to the
 * contact_extranet_password column first pass the value through the database function
 * dba.e_hash_contact_extranet_password on the system connection, and the returned string is what
 * gets stored. Every other column goes to the base unchanged.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_intdata_contact_extranet", PBGroupType.UserObject, "", g_pbtarget = @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", g_pborca_version = "dotnetxmlapi")]
class c__n_intdata_contact_extranet:c__n_internaldataobj_detail
{
[PBFunctionAttribute("load", new Type[] {typeof(PBLong)}, PBModifier.None, PBFunctionType.Public)]
public virtual PBLong load (PBLong id)
{
// The id is sent as a one-element string array with bounds {1, 1}, and the result is widened to
// PBLong.
return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds (new int[] {1, 1}, false),PBSystemFunctions.String(id)).ToUnbounded(typeof(PBAny)));
}
[PBFunctionAttribute("setprimarykey", new Type[] {typeof(PBBoolean)}, PBModifier.Protected, PBFunctionType.Public)]
public override PBInt setprimarykey (PBBoolean state)
{
// This ignores state and returns 1.
return 1;
}
[PBFunctionAttribute("setitem", new Type[] {typeof(PBLong), typeof(PBString), typeof(PBString)}, PBModifier.None, PBFunctionType.Public)]
public override PBInt setitem (PBLong row, PBString column, PBString value)
{
c__n_tr tr1 = null;
// Only this exact column name takes the database round trip.
if ((bool)(column == "contact_extranet_password") )
{
    tr1 = getappobj().getconnectionmanager().getsystemconnection();
    // The select is reissued as long as f_validateconnection reports the system connection as not
    // valid.
    do
    {
   // outputs is seeded with the incoming value. After the select, outputs[0] holds the function's
   // result and replaces value.
   IPBValue[] outputs = new IPBValue[] {(IPBValue)value};
   // The value is both embedded between the two statement fragments and passed as the input array,
   // and sys.dummy supplies the single row to select from.
   PBSQL.Select(((PBSessionBase)PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string [] {"select dba.e_hash_contact_extranet_password (",") from sys.dummy "}, new IPBValue[] {(IPBValue)value}), new DBOutputVarInfo[] {new DBOutputVarInfo(false)}), new IPBValue[] {(IPBValue)value},outputs, new PBDataType[] {PBDataType.PBString}, tr1);
   value = (PBString)outputs[0];
    }
    while( !c__f_validateconnection.f_validateconnection(tr1));
}
// For the password column this receives the function's result, not the caller's string.
return base.setitem (row, column, value);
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
is_maintablename = "contact_extranet";
ids_data.DataObject = "d_detail_" + is_maintablename;
return 0;
}
/// <summary>
/// This copies args into an unbounded Any array and returns the data store's
/// of_saferetrieve_1_1875022546 result as PBInt.
/// </summary>
public  PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
{
       var sargs = new PBUnboundedAnyArray(); sargs.AssignFrom(args); 
var ret = this__object.of_saferetrieve_1_1875022546(sargs);
        return (PBInt)ret;
}
public c__n_intdata_contact_extranet ()
{
_init();
}
public static explicit operator c__n_intdata_contact_extranet(PBAny v)
{
// An unbounded Any array yields a new instance, or null when FromUnboundedAnyArray does not return
// more than 0. Anything else is cast directly.
if (v.Value is PBUnboundedAnyArray ) { PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value; var rtn = new c__n_intdata_contact_extranet(); if (rtn.FromUnboundedAnyArray(a) > 0) return rtn; return null;}
return (c__n_intdata_contact_extranet)v.Value;}
}
