// Stand-in for the PowerBuilder .NET runtime: the metadata attributes the generated code carries
// (their arguments come in several shapes, so each takes its arguments as a list) and PBEnumValue.
using System;

namespace Sybase.PowerBuilder
{
    public abstract class PBAttributeBase : Attribute
    {
        public object[] Arguments { get; private set; }
        protected PBAttributeBase(object[] args) { Arguments = args ?? new object[0]; }
        /// <summary>The PowerScript name (first argument when it is a string).</summary>
        public string Name { get { return Arguments.Length > 0 ? Arguments[0] as string : null; } }
        // Named arguments some of the generated attributes carry.
        public object Modifier { get; set; }
        public object FuncType { get; set; }
        public object ArgTypes { get; set; }
        public object g_pbtarget { get; set; }
        public object g_pborca_version { get; set; }
        public object tokenNumber { get; set; }
    }

    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBFunctionAttribute : PBAttributeBase { public PBFunctionAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBEventAttribute : PBAttributeBase { public PBEventAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBVariableAttribute : PBAttributeBase { public PBVariableAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBGroupAttribute : PBAttributeBase { public PBGroupAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBEventTokenAttribute : PBAttributeBase { public PBEventTokenAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBArrayAttribute : PBAttributeBase { public PBArrayAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBConstantAttribute : PBAttributeBase { public PBConstantAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBFieldInfoCollectionAttribute : PBAttributeBase { public PBFieldInfoCollectionAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBNoImplementAttribute : PBAttributeBase { public PBNoImplementAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBAutoInstantiateAttribute : PBAttributeBase { public PBAutoInstantiateAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBStructureLayoutAttribute : PBAttributeBase { public PBStructureLayoutAttribute(params object[] args) : base(args) { } }
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class PBReadOnlyAttribute : PBAttributeBase { public PBReadOnlyAttribute(params object[] args) : base(args) { } }

    /// <summary>A value of a PowerScript enumerated type.</summary>
    public class PBEnumValue<T> : PBValue where T : struct
    {
        internal T v;
        public PBEnumValue() { }
        public PBEnumValue(T value) { v = value; isNull = false; }
        public T Value { get { return v; } set { v = value; isNull = false; } }
        public override object ObjectValue { get { return isNull ? null : (object)v; } }
        protected override object DefaultObject() { return default(T); }
        public override void SetValue(object o) { v = o is T ? (T)o : (T)Enum.ToObject(typeof(T), Convert.ToInt64(ToNumeric(o))); }
        public override IPBValue Clone() { var r = (PBEnumValue<T>)MemberwiseClone(); return r; }
        public static implicit operator T(PBEnumValue<T> e) { return (object)e == null ? default(T) : e.v; }
        public override string ToString() { return v.ToString(); }
    }
}
