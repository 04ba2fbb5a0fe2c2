/*
 * Defines the s_keyvalue structure in three shapes: c__s_keyvalue, a managed PowerBuilder
 * structure with eleven fields, and two sequential, byte-packed structs that mirror its field
 * order for native marshaling, one with ANSI strings and one with Unicode strings. c__s_keyvalue
 * converts from a PBAny that holds either the structure itself or a positional unbounded array,
 * and it converts back to such an array. The implicit conversions between the managed structure
 * and either native struct carry only createnew, the five strings and handle; the three object
 * fields and parentkey are left at their defaults in both directions.
 */
using Sybase.PowerBuilder;

[PBGroup("s_keyvalue", PBGroupType.Structure, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 dev 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__s_keyvalue : PBStructure
{
    /// <summary>
    /// These three object fields have no initializer, unlike the value fields at the end of the
    /// class, and the native struct conversions skip them.
    /// </summary>
    public PBNonVisualObject ole_actionstore;
    public PBPowerObject powerobject;
    public PBOleObject detailobject;

    public override object Clone()
    {
        // base.Clone supplies the new instance, and each of the eleven fields is then assigned
        // from this one.
        c__s_keyvalue clone = (c__s_keyvalue)base.Clone();

        clone.createnew = this.createnew;
        clone.freestringparm = this.freestringparm;
        clone.ole_actionstore = this.ole_actionstore;
        clone.freestringparm2 = this.freestringparm2;
        clone.powerobject = this.powerobject;
        clone.objecttype = this.objecttype;
        clone.objectid = this.objectid;
        clone.detailobject = this.detailobject;
        clone.opco = this.opco;
        clone.parentkey = this.parentkey;
        clone.handle = this.handle;

        return clone;
    }

    public static explicit operator c__s_keyvalue(PBAny v)
    {
        // A PBAny may carry the structure as an unbounded array, with element 1 holding createnew
        // through element 11 holding handle. This is the same 1-based order that
        // ToUnboundedAnyArray writes, so the two must change together.
        if (v.Value is PBUnboundedArray)
        {
            PBUnboundedArray arr = (PBUnboundedArray)(PBArray)v;
            c__s_keyvalue ret = new c__s_keyvalue();

            ret.createnew = (PBBoolean)(PBAny)(PBArray)arr[1];
            ret.freestringparm = (PBString)(PBAny)(PBArray)arr[2];
            ret.ole_actionstore = (PBNonVisualObject)(PBPowerObject)(PBAny)(PBArray)arr[3];
            ret.freestringparm2 = (PBString)(PBAny)(PBArray)arr[4];
            ret.powerobject = (PBPowerObject)(PBAny)(PBArray)arr[5];
            ret.objecttype = (PBString)(PBAny)(PBArray)arr[6];
            ret.objectid = (PBString)(PBAny)(PBArray)arr[7];
            ret.detailobject = (PBOleObject)(PBPowerObject)(PBAny)(PBArray)arr[8];
            ret.opco = (PBString)(PBAny)(PBArray)arr[9];
            ret.parentkey = (PBAny)(PBAny)(PBArray)arr[10];
            ret.handle = (PBLong)(PBAny)(PBArray)arr[11];                
            return ret;
        }

        // Otherwise the value is expected to be the structure itself and is cast directly.
        return (c__s_keyvalue)v.Value;
    }

    public override PBUnboundedAnyArray ToUnboundedAnyArray()
    {
        // The order of the Add calls defines the array layout that the PBAny conversion reads
        // back; for example, freestringparm2 goes to position 4.
        PBUnboundedAnyArray ret = new PBUnboundedAnyArray();
        ret.Add(new PBAny(this.createnew));
        ret.Add(new PBAny(this.freestringparm));
        ret.Add(new PBAny((PBPowerObject)this.ole_actionstore));
        ret.Add(new PBAny(this.freestringparm2));
        ret.Add(new PBAny(this.powerobject));
        ret.Add(new PBAny(this.objecttype));
        ret.Add(new PBAny(this.objectid));
        ret.Add(new PBAny((PBPowerObject)this.detailobject));
        ret.Add(new PBAny(this.opco));
        ret.Add(new PBAny((IPBValue)this.parentkey));
        ret.Add(new PBAny(this.handle));
        return ret;
    }

    public PBBoolean createnew = PBBoolean.DefaultValue;
    public PBString freestringparm = PBString.DefaultValue; 
    public PBString freestringparm2 = PBString.DefaultValue; 
    public PBString objecttype = PBString.DefaultValue; 
    public PBString objectid = PBString.DefaultValue;
    public PBString opco = PBString.DefaultValue; 
    public PBAny parentkey = PBAny.DefaultValue; 
    public PBLong handle = PBLong.DefaultValue;
}

/// <summary>
/// Sequential layout with Pack = 1 keeps the fields in declaration order with no padding, matching
/// c__s_keyvalue_unicode and the managed structure. Strings marshal with the default ANSI character
/// set.
/// </summary>
[System.Runtime.InteropServices.StructLayout(
    System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 1)]
[PBStructureLayout("s_keyvalue")]
internal struct c__s_keyvalue_ansi
{
    public short createnew;
    public string freestringparm;
    /// <summary>
    /// The conversions below never fill these pointer-sized slots for the object fields, so they
    /// stay zero.
    /// </summary>
    public nint ole_actionstore;
    public string freestringparm2;
    public nint powerobject;
    public string objecttype;
    public string objectid;
    public nint detailobject;
    public string opco;
    /// <summary>
    /// The conversions never fill parentkey, so it is 0 going out and becomes PBAny.DefaultValue
    /// coming back.
    /// </summary>
    public int parentkey;
    public int handle;

    public static implicit operator c__s_keyvalue_ansi(
        c__s_keyvalue other)
    {
        return new c__s_keyvalue_ansi()
        {
            createnew = (short)((bool)(other.createnew == PBBoolean.True) ?
                PBInt.One : PBInt.Zero),
            freestringparm =
                (string)other.freestringparm,
            freestringparm2 =
                (string)other.freestringparm2,
            objecttype =
                (string)other.objecttype,
            objectid =
                (string)other.objectid,
            opco =
                (string)other.opco,
            handle =
                (int)other.handle
        };
    }

    public static implicit operator c__s_keyvalue(
        c__s_keyvalue_ansi other)
    {
        c__s_keyvalue ret = new c__s_keyvalue();
        // Any non-zero createnew, such as 1 or -1, becomes True; only 0 becomes False.
        ret.createnew = other.createnew == 0 ? 
            PBBoolean.False : PBBoolean.True;
        ret.freestringparm = 
            (PBString)other.freestringparm;
        ret.freestringparm2 = 
            (PBString)other.freestringparm2;
        ret.objecttype = 
            (PBString)other.objecttype;
        ret.objectid = 
            (PBString)other.objectid;
        ret.opco = 
            (PBString)other.opco;
        ret.handle = 
            (PBLong)other.handle;
        return ret;
    }
}

/// <summary>
/// Same layout as the ANSI struct, but CharSet.Unicode marshals each string field as UTF-16.
/// </summary>
[System.Runtime.InteropServices.StructLayout(
    System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 1,
    CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
[PBStructureLayout("s_keyvalue")]
internal struct c__s_keyvalue_unicode
{
    public short createnew;
    public string freestringparm;
    public nint ole_actionstore;
    public string freestringparm2;
    public nint powerobject;
    public string objecttype;
    public string objectid;
    public nint detailobject;
    public string opco;
    public int parentkey;
    public int handle;

    public static implicit operator c__s_keyvalue_unicode(
        c__s_keyvalue other)
    {
        return new c__s_keyvalue_unicode()
        {
            createnew = (short)((bool)(other.createnew == PBBoolean.True) ?
                PBInt.One : PBInt.Zero),
            freestringparm =
                (string)other.freestringparm,
            freestringparm2 =
                (string)other.freestringparm2,
            objecttype =
                (string)other.objecttype,
            objectid =
                (string)other.objectid,
            opco =
                (string)other.opco,
            handle =
                (int)other.handle
        };
    }

    /// <summary>
    /// Mirrors the ANSI conversion: a createnew of 0 maps to False and any other value to True,
    /// while the object fields and parentkey keep their defaults.
    /// </summary>
    public static implicit operator c__s_keyvalue(
        c__s_keyvalue_unicode other)
    {
        c__s_keyvalue ret = new c__s_keyvalue();
        ret.createnew = other.createnew == 0 ?
            PBBoolean.False : PBBoolean.True;
        ret.freestringparm =
            (PBString)other.freestringparm;
        ret.freestringparm2 =
            (PBString)other.freestringparm2;
        ret.objecttype =
            (PBString)other.objecttype;
        ret.objectid =
            (PBString)other.objectid;
        ret.opco =
            (PBString)other.opco;
        ret.handle =
            (PBLong)other.handle;
        return ret;
    }
}
