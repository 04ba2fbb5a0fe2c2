/*
 * Wraps the contcostcspndlmts table as a detail data object. Rows are retrieved by a contact
 * number and a division cost code together. The constructor sets the table name and the DataObject
 * d_detail_contcostcspndlmts, and sets no key field. load passes both values as strings to a
 * safe-retrieve helper, and setprimarykey is a no-op that returns 1.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

[PBGroupAttribute("n_intdata_contcostcspndlmts", PBGroupType.UserObject, "", g_pbtarget = @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\intnlobj.pbl", g_pborca_version = "dotnetxmlapi")]
class c__n_intdata_contcostcspndlmts:c__n_internaldataobj_detail
{
[PBFunctionAttribute("load", new Type[] {typeof(PBLong), typeof(PBString)}, PBModifier.None, PBFunctionType.Public)]
public virtual PBLong load (PBLong contno, PBString divcostcode)
{
// The two arguments go in order as a string array with bounds {1, 2}. For example, contno 1001 and
// code "A1" become {"1001", "A1"}, and the result is widened to PBLong.
return (PBLong)of_saferetrieve_1_1875022546_1583897533(ids_data, new PBBoundedStringArray(new PBArray.ArrayBounds (new int[] {1, 2}, false),PBSystemFunctions.String(contno),PBSystemFunctions.String(divcostcode)).ToUnbounded(typeof(PBAny)));
}
[PBFunctionAttribute("setprimarykey", new Type[] {typeof(PBBoolean)}, PBModifier.Protected, PBFunctionType.Public)]
public override PBInt setprimarykey (PBBoolean state)
{
// This ignores state and returns 1.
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
base.constructor();
is_maintablename = "contcostcspndlmts";
// The table name must be set first, because it forms "d_detail_contcostcspndlmts".
ids_data.DataObject = "d_detail_" + is_maintablename;
return 0;
}
/// <summary>
/// This copies args into an unbounded Any array, calls of_saferetrieve_1_1875022546 on the given
/// data store, and returns its result as PBInt.
/// </summary>
public  PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args)
{
       var sargs = new PBUnboundedAnyArray(); sargs.AssignFrom(args); 
var ret = this__object.of_saferetrieve_1_1875022546(sargs);
        return (PBInt)ret;
}
public c__n_intdata_contcostcspndlmts ()
{
_init();
}
public static explicit operator c__n_intdata_contcostcspndlmts(PBAny v)
{
// An unbounded Any array gives a new instance, or null if FromUnboundedAnyArray does not return
// more than 0. Other values are cast directly.
if (v.Value is PBUnboundedAnyArray ) { PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value; var rtn = new c__n_intdata_contcostcspndlmts(); if (rtn.FromUnboundedAnyArray(a) > 0) return rtn; return null;}
return (c__n_intdata_contcostcspndlmts)v.Value;}
}
