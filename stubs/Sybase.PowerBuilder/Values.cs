// Stand-in for the PowerBuilder .NET runtime: the PowerScript value model (IPBValue, null-aware values,
// string, boolean, char, any, date/time and blob types with their conversions and operators).
using System;
using System.Globalization;
using System.Text;

namespace Sybase.PowerBuilder
{
    /// <summary>Any PowerScript value: it can be null and can take another value.</summary>
    public interface IPBValue
    {
        object ObjectValue { get; }
        bool IsNullValue { get; }
        void SetNull();
        void AssignFrom(object value);
        IPBValue Clone();
    }

    /// <summary>Base of everything the runtime holds (values and objects).</summary>
    public abstract class PBObject { }

    public abstract class PBValue : PBObject, IPBValue
    {
        internal bool isNull = true;
        public abstract object ObjectValue { get; }
        public bool IsNullValue { get { return isNull; } }
        public PBBoolean IsNull() { return new PBBoolean(isNull); }
        public void SetNull() { isNull = true; SetValue(DefaultObject()); isNull = true; }
        protected virtual object DefaultObject() { return 0; }
        public abstract void SetValue(object o);
        public abstract IPBValue Clone();
        public static T Declare<T>(T initial) where T : IPBValue { return initial; }

        /// <summary>Takes the value of o (a PB value, a .NET value, or null for a null value).</summary>
        public virtual void AssignFrom(object o)
        {
            var pv = o as IPBValue;
            if (pv != null) { if (pv.IsNullValue) { SetNull(); return; } o = pv.ObjectValue; }
            if (o == null || o is DBNull) { SetNull(); return; }
            SetValue(o);
            isNull = false;
        }
        public PBAny ToAny() { return new PBAny(this); }
        public PBDecimal ToPBDecimal(int precision) { return new PBDecimal(this); }
        public PBBlob ToPBBlob(int length) { return new PBBlob(this); }
        public PBBoolean ToBoolean() { return new PBBoolean(this); }
        public PBDecimal ToPBDecimal() { return new PBDecimal(this); }
        public PBBlob ToPBBlob() { return new PBBlob(this); }
        public PBDouble AsNumber() { return new PBDouble(this); }

        // The generated code also names PBBoolean's truth test by its method name (PBBoolean.op_True(x)).
        public static bool op_True(PBBoolean b) { return (object)b != null && !b.isNull && b.v; }
        public static bool op_False(PBBoolean b) { return (object)b == null || b.isNull || !b.v; }

        internal static bool N(PBValue a, PBValue b) { return (object)a == null || (object)b == null || a.isNull || b.isNull; }

        internal static object ToNumeric(object o)
        {
            var pv = o as IPBValue;
            if (pv != null) o = pv.ObjectValue;
            if (o == null) return 0;
            if (o is bool) return (bool)o ? 1 : 0;
            if (o is char) return (int)(char)o;
            if (o is string)
            {
                decimal d;
                return decimal.TryParse(((string)o).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0m;
            }
            if (o is DateTime || o is TimeSpan) return 0;
            return o;
        }
    }

    /// <summary>Common base of the numeric values.</summary>
    public abstract class PBNumber : PBValue
    {
        public abstract decimal DecimalValue { get; }
        public abstract double DoubleValue { get; }
    }

    public sealed class PBBoolean : PBValue
    {
        internal bool v;
        public PBBoolean() { }
        public PBBoolean(bool value) { v = value; isNull = false; }
        public PBBoolean(PBBoolean value) { AssignFrom(value); }
        public PBBoolean(IPBValue value) { AssignFrom(value); }
        public PBBoolean(object value) { AssignFrom(value); }
        public bool Value { get { return v; } set { v = value; isNull = false; } }
        public override object ObjectValue { get { return isNull ? null : (object)v; } }
        protected override object DefaultObject() { return false; }
        public override void SetValue(object o)
        {
            if (o is bool) v = (bool)o;
            else if (o is string) v = string.Equals(((string)o).Trim(), "true", StringComparison.OrdinalIgnoreCase) || ((string)o).Trim() == "1";
            else v = Convert.ToDecimal(ToNumeric(o), CultureInfo.InvariantCulture) != 0;
        }
        public override IPBValue Clone() { var r = new PBBoolean(); r.v = v; r.isNull = isNull; return r; }
        public static PBBoolean True { get { return new PBBoolean(true); } }
        public static PBBoolean False { get { return new PBBoolean(false); } }
        public static PBBoolean DefaultValue { get { return new PBBoolean(false); } }
        public static PBBoolean NullValue { get { return new PBBoolean(); } }
        public static PBBoolean Null { get { return new PBBoolean(); } }
        public override string ToString() { return isNull ? null : (v ? "true" : "false"); }
        public override bool Equals(object o) { var b = o as PBBoolean; return b != null ? b.isNull == isNull && b.v == v : (o is bool && !isNull && (bool)o == v); }
        public override int GetHashCode() { return isNull ? 2 : (v ? 1 : 0); }

        public static implicit operator PBBoolean(bool b) { return new PBBoolean(b); }
        public static implicit operator bool(PBBoolean b) { return (object)b != null && !b.isNull && b.v; }
        public static explicit operator PBBoolean(PBAny a) { return (object)a == null ? null : new PBBoolean(a.Value); }
        public static bool operator true(PBBoolean b) { return (object)b != null && !b.isNull && b.v; }
        public static bool operator false(PBBoolean b) { return (object)b == null || b.isNull || !b.v; }
        public static explicit operator PBBoolean(int i) { return new PBBoolean(i != 0); }
        public static PBBoolean operator !(PBBoolean b) { return N(b, b) ? new PBBoolean() : new PBBoolean(!b.v); }
        // PowerScript AND/OR: a false (AND) or true (OR) side decides even when the other side is null.
        public static PBBoolean operator &(PBBoolean a, PBBoolean b)
        {
            if (((object)a != null && !a.isNull && !a.v) || ((object)b != null && !b.isNull && !b.v)) return new PBBoolean(false);
            return N(a, b) ? new PBBoolean() : new PBBoolean(true);
        }
        public static PBBoolean operator |(PBBoolean a, PBBoolean b)
        {
            if (((object)a != null && !a.isNull && a.v) || ((object)b != null && !b.isNull && b.v)) return new PBBoolean(true);
            return N(a, b) ? new PBBoolean() : new PBBoolean(false);
        }
        public static PBBoolean operator ==(PBBoolean a, PBBoolean b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v == b.v); }
        public static PBBoolean operator !=(PBBoolean a, PBBoolean b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a != (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v != b.v); }
    }

    public sealed class PBString : PBValue, IComparable
    {
        internal string v = "";
        public PBString() { }
        public PBString(string value) { if (value != null) { v = value; isNull = false; } }
        public PBString(char value) { v = value.ToString(); isNull = false; }
        public PBString(PBString value) { AssignFrom(value); }
        public PBString(IPBValue value) { AssignFrom(value); }
        public PBString(object value) { AssignFrom(value); }
        public string Value { get { return isNull ? null : v; } set { if (value == null) SetNull(); else { v = value; isNull = false; } } }
        public override object ObjectValue { get { return isNull ? null : v; } }
        protected override object DefaultObject() { return ""; }
        public override void SetValue(object o) { v = PBSystemFunctions.ToText(o); }
        public override IPBValue Clone() { var r = new PBString(); r.v = v; r.isNull = isNull; return r; }
        public static PBString DefaultValue { get { return new PBString(""); } }
        public static PBString NullValue { get { return new PBString(); } }
        /// <summary>Whether this value is null.</summary>
        public bool Null { get { return isNull; } }
        public static PBString Empty { get { return new PBString(""); } }
        public int Length { get { return isNull ? 0 : v.Length; } }
        public override string ToString() { return isNull ? null : v; }
        public int CompareTo(object o) { return string.CompareOrdinal(v, PBSystemFunctions.ToText(o)); }
        public override bool Equals(object o) { var s = o as PBString; return s != null ? s.isNull == isNull && s.v == v : (o is string && !isNull && (string)o == v); }
        public override int GetHashCode() { return isNull ? 0 : v.GetHashCode(); }

        public static implicit operator PBString(string s) { return new PBString(s); }
        public static implicit operator string(PBString s) { return (object)s == null || s.isNull ? null : s.v; }
        public static implicit operator PBString(char c) { return new PBString(c); }
        public static implicit operator PBString(PBChar c) { return (object)c == null ? null : new PBString((IPBValue)c); }
        public static explicit operator PBString(PBAny a) { return (object)a == null ? null : new PBString(a.Value); }
        public static explicit operator PBString(PBBlob b) { return (object)b == null ? null : new PBString(b.isNull ? null : Encoding.Unicode.GetString(b.v)); }
        public static PBString operator +(PBString a, PBString b) { return N(a, b) ? new PBString() : new PBString(a.v + b.v); }
        static int Cmp(PBString a, PBString b) { return string.CompareOrdinal(a.v, b.v); }
        // PowerScript compares strings exactly (case-sensitive); trailing blanks count.
        public static PBBoolean operator ==(PBString a, PBString b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v == b.v); }
        public static PBBoolean operator !=(PBString a, PBString b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a != (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v != b.v); }
        public static PBBoolean operator <(PBString a, PBString b) { return N(a, b) ? new PBBoolean() : new PBBoolean(Cmp(a, b) < 0); }
        public static PBBoolean operator >(PBString a, PBString b) { return N(a, b) ? new PBBoolean() : new PBBoolean(Cmp(a, b) > 0); }
        public static PBBoolean operator <=(PBString a, PBString b) { return N(a, b) ? new PBBoolean() : new PBBoolean(Cmp(a, b) <= 0); }
        public static PBBoolean operator >=(PBString a, PBString b) { return N(a, b) ? new PBBoolean() : new PBBoolean(Cmp(a, b) >= 0); }
    }

    public sealed class PBChar : PBValue
    {
        internal char v;
        public PBChar() { }
        public PBChar(char value) { v = value; isNull = false; }
        public PBChar(IPBValue value) { AssignFrom(value); }
        public PBChar(object value) { AssignFrom(value); }
        public char Value { get { return v; } set { v = value; isNull = false; } }
        public override object ObjectValue { get { return isNull ? null : (object)v; } }
        protected override object DefaultObject() { return '\0'; }
        public override void SetValue(object o) { var s = o as string; v = s != null ? (s.Length > 0 ? s[0] : '\0') : Convert.ToChar(Convert.ToInt32(ToNumeric(o), CultureInfo.InvariantCulture)); }
        public override IPBValue Clone() { var r = new PBChar(); r.v = v; r.isNull = isNull; return r; }
        public static PBChar DefaultValue { get { return new PBChar('\0'); } }
        public override string ToString() { return isNull ? null : v.ToString(); }
        public static implicit operator PBChar(char c) { return new PBChar(c); }
        public static implicit operator char(PBChar c) { return (object)c == null ? '\0' : c.v; }
        public static explicit operator PBChar(PBString s) { return (object)s == null ? null : new PBChar((IPBValue)s); }
        public static explicit operator PBChar(PBAny a) { return (object)a == null ? null : new PBChar(a.Value); }
        public static PBBoolean operator ==(PBChar a, PBChar b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v == b.v); }
        public static PBBoolean operator !=(PBChar a, PBChar b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a != (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v != b.v); }
        public override bool Equals(object o) { var c = o as PBChar; return (object)c != null && c.v == v && c.isNull == isNull; }
        public override int GetHashCode() { return v.GetHashCode(); }
    }

    /// <summary>PowerScript Any: holds any value (a PB value, an object or an array).</summary>
    public sealed class PBAny : PBValue
    {
        object val;
        public PBAny() { }
        public PBAny(object value) { Set(value); }
        void Set(object value)
        {
            var a = value as PBAny;
            if (a != null) value = a.val;
            var pv = value as PBValue;
            val = pv != null ? pv.Clone() : value;
            isNull = val == null || (pv != null && pv.isNull);
        }
        /// <summary>The held value: a PB value (PBString, PBLong ...), an object or an array.</summary>
        public object Value { get { return val; } set { Set(value); } }
        public override object ObjectValue { get { var pv = val as IPBValue; return pv != null ? (pv.IsNullValue ? null : pv.ObjectValue) : val; } }
        public override void SetValue(object o) { Set(o); }
        public override void AssignFrom(object o) { Set(o); }
        protected override object DefaultObject() { return null; }
        public override IPBValue Clone() { return new PBAny(val); }
        public static PBAny DefaultValue { get { return new PBAny(); } }
        public static PBAny NullValue { get { return new PBAny(); } }
        public override string ToString() { return val == null ? null : val.ToString(); }
        public override bool Equals(object o) { var a = o as PBAny; return Equals(ObjectValue, a != null ? a.ObjectValue : o); }
        public override int GetHashCode() { return ObjectValue == null ? 0 : ObjectValue.GetHashCode(); }
        public static implicit operator PBAny(string s) { return new PBAny(new PBString(s)); }
        public static implicit operator PBAny(int i) { return new PBAny(new PBLong(i)); }
        public static implicit operator PBAny(short i) { return new PBAny(new PBInt(i)); }
        public static implicit operator PBAny(double d) { return new PBAny(new PBDouble(d)); }
        public static implicit operator PBAny(decimal d) { return new PBAny(new PBDecimal(d)); }
        public static implicit operator PBAny(bool b) { return new PBAny(new PBBoolean(b)); }
        public static implicit operator PBAny(PBString v) { return new PBAny(v); }
        public static implicit operator PBAny(PBBoolean v) { return new PBAny(v); }
        public static implicit operator PBAny(PBChar v) { return new PBAny(v); }
        public static implicit operator PBAny(PBByte v) { return new PBAny(v); }
        public static implicit operator PBAny(PBInt v) { return new PBAny(v); }
        public static implicit operator PBAny(PBUInt v) { return new PBAny(v); }
        public static implicit operator PBAny(PBLong v) { return new PBAny(v); }
        public static implicit operator PBAny(PBULong v) { return new PBAny(v); }
        public static implicit operator PBAny(PBLongLong v) { return new PBAny(v); }
        public static implicit operator PBAny(PBDecimal v) { return new PBAny(v); }
        public static implicit operator PBAny(PBReal v) { return new PBAny(v); }
        public static implicit operator PBAny(PBDouble v) { return new PBAny(v); }
        public static implicit operator PBAny(PBDate v) { return new PBAny(v); }
        public static implicit operator PBAny(PBTime v) { return new PBAny(v); }
        public static implicit operator PBAny(PBDateTime v) { return new PBAny(v); }
        public static implicit operator PBAny(PBBlob v) { return new PBAny(v); }
        public static implicit operator PBAny(PBArray v) { return new PBAny(v); }
        public static implicit operator PBAny(PBPowerObject v) { return new PBAny(v); }
        public static implicit operator PBAny(PBIconValue v) { return new PBAny(v); }
        public static explicit operator PBPowerObject(PBAny a) { return (object)a == null ? null : (PBPowerObject)a.val; }
        public static explicit operator PBArray(PBAny a) { return (object)a == null ? null : (PBArray)a.val; }
        public static explicit operator string(PBAny a) { return (object)a == null ? null : (string)new PBString(a.val); }
        public static explicit operator int(PBAny a) { return (int)new PBLong(a.val); }
        public static explicit operator bool(PBAny a) { return (bool)new PBBoolean(a.val); }
        public static PBBoolean operator ==(PBAny a, PBAny b)
        {
            if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b);
            if (a.isNull || b.isNull) return new PBBoolean();
            object x = a.ObjectValue, y = b.ObjectValue;
            if (x is string || y is string) return new PBBoolean(PBSystemFunctions.ToText(x) == PBSystemFunctions.ToText(y));
            if (x is IConvertible && y is IConvertible && !(x is DateTime) && !(y is DateTime))
                try { return new PBBoolean(Convert.ToDecimal(x, CultureInfo.InvariantCulture) == Convert.ToDecimal(y, CultureInfo.InvariantCulture)); } catch (Exception) { }
            return new PBBoolean(Equals(x, y));
        }
        public static PBBoolean operator !=(PBAny a, PBAny b) { return !(a == b); }
    }

    public sealed class PBDate : PBValue
    {
        internal DateTime v = new DateTime(1900, 1, 1);
        public PBDate() { }
        public PBDate(DateTime d) { v = d.Date; isNull = false; }
        public PBDate(int y, int m, int d) { v = new DateTime(y, m, d); isNull = false; }
        public PBDate(IPBValue value) { AssignFrom(value); }
        public PBDate(object value) { AssignFrom(value); }
        public DateTime Value { get { return v; } set { v = value.Date; isNull = false; } }
        public override object ObjectValue { get { return isNull ? null : (object)v; } }
        protected override object DefaultObject() { return new DateTime(1900, 1, 1); }
        public override void SetValue(object o) { v = PBSystemFunctions.ToDateTime(o).Date; }
        public override IPBValue Clone() { var r = new PBDate(); r.v = v; r.isNull = isNull; return r; }
        public static PBDate DefaultValue { get { return new PBDate(new DateTime(1900, 1, 1)); } }
        public static PBDate NullValue { get { return new PBDate(); } }
        public override string ToString() { return isNull ? null : v.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture); }
        public override bool Equals(object o) { var d = o as PBDate; return (object)d != null && d.v == v && d.isNull == isNull; }
        public override int GetHashCode() { return v.GetHashCode(); }
        public static implicit operator PBDate(DateTime d) { return new PBDate(d); }
        public static implicit operator DateTime(PBDate d) { return (object)d == null ? DateTime.MinValue : d.v; }
        public static explicit operator PBDate(PBAny a) { return (object)a == null ? null : new PBDate(a.Value); }
        public static explicit operator PBDate(PBDateTime a) { return (object)a == null ? null : new PBDate((IPBValue)a); }
        public static PBBoolean operator ==(PBDate a, PBDate b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v == b.v); }
        public static PBBoolean operator !=(PBDate a, PBDate b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a != (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v != b.v); }
        public static PBBoolean operator <(PBDate a, PBDate b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v < b.v); }
        public static PBBoolean operator >(PBDate a, PBDate b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v > b.v); }
        public static PBBoolean operator <=(PBDate a, PBDate b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v <= b.v); }
        public static PBBoolean operator >=(PBDate a, PBDate b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v >= b.v); }
    }

    public sealed class PBTime : PBValue
    {
        internal TimeSpan v;
        public PBTime() { }
        public PBTime(TimeSpan t) { v = t; isNull = false; }
        public PBTime(DateTime t) { v = t.TimeOfDay; isNull = false; }
        public PBTime(int h, int m, int s) { v = new TimeSpan(h, m, s); isNull = false; }
        public PBTime(IPBValue value) { AssignFrom(value); }
        public PBTime(object value) { AssignFrom(value); }
        public TimeSpan Value { get { return v; } set { v = value; isNull = false; } }
        public override object ObjectValue { get { return isNull ? null : (object)v; } }
        protected override object DefaultObject() { return TimeSpan.Zero; }
        public override void SetValue(object o) { v = o is TimeSpan ? (TimeSpan)o : PBSystemFunctions.ToDateTime(o).TimeOfDay; }
        public override IPBValue Clone() { var r = new PBTime(); r.v = v; r.isNull = isNull; return r; }
        public static PBTime DefaultValue { get { return new PBTime(TimeSpan.Zero); } }
        public override string ToString() { return isNull ? null : new DateTime(1900, 1, 1).Add(v).ToString("HH:mm:ss", CultureInfo.InvariantCulture); }
        public override bool Equals(object o) { var d = o as PBTime; return (object)d != null && d.v == v && d.isNull == isNull; }
        public override int GetHashCode() { return v.GetHashCode(); }
        public static implicit operator PBTime(TimeSpan t) { return new PBTime(t); }
        public static implicit operator PBTime(DateTime t) { return new PBTime(t); }
        public static implicit operator DateTime(PBTime t) { return (object)t == null ? DateTime.MinValue : new DateTime(1900, 1, 1).Add(t.v); }
        public static explicit operator PBTime(PBAny a) { return (object)a == null ? null : new PBTime(a.Value); }
        public static PBBoolean operator ==(PBTime a, PBTime b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v == b.v); }
        public static PBBoolean operator !=(PBTime a, PBTime b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a != (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v != b.v); }
        public static PBBoolean operator <(PBTime a, PBTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v < b.v); }
        public static PBBoolean operator >(PBTime a, PBTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v > b.v); }
        public static PBBoolean operator <=(PBTime a, PBTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v <= b.v); }
        public static PBBoolean operator >=(PBTime a, PBTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v >= b.v); }
    }

    public sealed class PBDateTime : PBValue
    {
        internal DateTime v = new DateTime(1900, 1, 1);
        public PBDateTime() { }
        public PBDateTime(DateTime d) { v = d; isNull = false; }
        public PBDateTime(PBDate d, PBTime t) { if (!N(d, t)) { v = d.v.Date.Add(t.v); isNull = false; } }
        public PBDateTime(IPBValue value) { AssignFrom(value); }
        public PBDateTime(object value) { AssignFrom(value); }
        public DateTime Value { get { return v; } set { v = value; isNull = false; } }
        public override object ObjectValue { get { return isNull ? null : (object)v; } }
        protected override object DefaultObject() { return new DateTime(1900, 1, 1); }
        public override void SetValue(object o) { v = PBSystemFunctions.ToDateTime(o); }
        public override IPBValue Clone() { var r = new PBDateTime(); r.v = v; r.isNull = isNull; return r; }
        public static PBDateTime DefaultValue { get { return new PBDateTime(new DateTime(1900, 1, 1)); } }
        public static PBDateTime NullValue { get { return new PBDateTime(); } }
        public override string ToString() { return isNull ? null : v.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture); }
        public override bool Equals(object o) { var d = o as PBDateTime; return (object)d != null && d.v == v && d.isNull == isNull; }
        public override int GetHashCode() { return v.GetHashCode(); }
        public static implicit operator PBDateTime(DateTime d) { return new PBDateTime(d); }
        public static implicit operator DateTime(PBDateTime d) { return (object)d == null ? DateTime.MinValue : d.v; }
        public static implicit operator PBDateTime(PBDate d) { return (object)d == null ? null : new PBDateTime((IPBValue)d); }
        public static explicit operator PBDateTime(PBAny a) { return (object)a == null ? null : new PBDateTime(a.Value); }
        public static PBBoolean operator ==(PBDateTime a, PBDateTime b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a == (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v == b.v); }
        public static PBBoolean operator !=(PBDateTime a, PBDateTime b) { if ((object)a == null || (object)b == null) return new PBBoolean((object)a != (object)b); return N(a, b) ? new PBBoolean() : new PBBoolean(a.v != b.v); }
        public static PBBoolean operator <(PBDateTime a, PBDateTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v < b.v); }
        public static PBBoolean operator >(PBDateTime a, PBDateTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v > b.v); }
        public static PBBoolean operator <=(PBDateTime a, PBDateTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v <= b.v); }
        public static PBBoolean operator >=(PBDateTime a, PBDateTime b) { return N(a, b) ? new PBBoolean() : new PBBoolean(a.v >= b.v); }
    }

    public sealed class PBBlob : PBValue
    {
        internal byte[] v = new byte[0];
        public PBBlob() { }
        public PBBlob(byte[] b) { if (b != null) { v = b; isNull = false; } }
        /// <summary>A blob of the given length (zero bytes).</summary>
        public PBBlob(int length) { v = new byte[length]; isNull = false; }
        public PBBlob(IPBValue value) { AssignFrom(value); }
        public PBBlob(object value) { AssignFrom(value); }
        public byte[] Value { get { return isNull ? null : v; } set { v = value ?? new byte[0]; isNull = value == null; } }
        public override object ObjectValue { get { return isNull ? null : v; } }
        protected override object DefaultObject() { return new byte[0]; }
        public override void SetValue(object o)
        {
            if (o is byte[]) v = (byte[])((byte[])o).Clone();
            else if (o is string) v = Encoding.Unicode.GetBytes((string)o);
            else v = new byte[0];
        }
        public override IPBValue Clone() { var r = new PBBlob(); r.v = (byte[])v.Clone(); r.isNull = isNull; return r; }
        public static PBBlob DefaultValue { get { return new PBBlob(new byte[0]); } }
        public int Length { get { return v.Length; } }
        public static implicit operator PBBlob(byte[] b) { return new PBBlob(b); }
        public static implicit operator byte[](PBBlob b) { return (object)b == null ? null : b.Value; }
        public static explicit operator PBBlob(PBAny a) { return (object)a == null ? null : new PBBlob(a.Value); }
        public static PBBlob operator +(PBBlob a, PBBlob b)
        {
            if (N(a, b)) return new PBBlob();
            var r = new byte[a.v.Length + b.v.Length];
            Buffer.BlockCopy(a.v, 0, r, 0, a.v.Length); Buffer.BlockCopy(b.v, 0, r, a.v.Length, b.v.Length);
            return new PBBlob(r);
        }
    }
}
