// Stand-in for the PowerBuilder .NET runtime: dynamic calls (PBArgument, PBMethod), PowerScript casts (PBCAST,
// PBBool) and the migrated embedded SELECT helpers (ProxySQL / SQL.MigrationSelect).
using System;
using System.Linq;
using System.Reflection;

namespace Sybase.PowerBuilder
{
    /// <summary>
    /// Runs PowerScript dynamic calls through reflection, reads PowerScript booleans as .NET
    /// conditions, and turns a migrated SELECT ... INTO into one database call that returns its
    /// result and SQLCode through out parameters.
    /// </summary>
    public enum ParameterStyle { Value, Reference, ReadOnly, ByValue = Value, ByReference = Reference }

    /// <summary>An argument of a dynamic call.</summary>
    public class PBArgument
    {
        public object Value;
        public ParameterStyle Style;
        public Type Type;
        public PBArgument(object value, ParameterStyle style, Type type) { Value = value; Style = style; Type = type; }
    }

    public static class PBMethod
    {
        /// <summary>DYNAMIC call: the public method of that name whose parameter count fits; by-reference values come back in args.</summary>
        public static PBAny InvokeDynamic(object target, string name, PBArgument[] args, int flags) { return InvokeDynamic(target, name, ref args); }
        public static PBAny InvokeDynamic(object target, string name, ref PBArgument[] args)
        {
            if (target == null) throw new PBRuntimeErrorE(new PBRuntimeError { Text = new PBString("Null object reference") });
            var a = args ?? new PBArgument[0];
            // The method is chosen by name and argument count only, never by argument types, so of
            // two public overloads with equal counts the first one reflection lists is called.
            var mi = target.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .FirstOrDefault(m => string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase) && m.GetParameters().Length == a.Length && !m.IsGenericMethodDefinition);
            if (mi == null) throw new PBRuntimeErrorE(new PBRuntimeError { Text = new PBString("Error calling function " + name) });
            var values = a.Select(x => x.Value).ToArray();
            var r = mi.Invoke(target, values);
            for (int i = 0; i < a.Length; i++) if (a[i].Style == ParameterStyle.Reference) a[i].Value = values[i];
            return new PBAny(r);
        }
    }

    public static class PBCAST
    {
        public static bool CBOOL(PBBoolean b) { return (bool)b; }
    }

    /// <summary>A PowerScript boolean read as a .NET condition.</summary>
    public struct PBBool
    {
        readonly bool v;
        PBBool(bool b) { v = b; }
        public static explicit operator PBBool(PBBoolean b) { return new PBBool((bool)b); }
        public static implicit operator bool(PBBool b) { return b.v; }
    }

    /// <summary>SELECT ... INTO written as one call: the statement text around the host variables, then the output.</summary>
    public static class ProxySQL
    {
        public static void MigrationSelect<T>(object self, PBTransaction tr, out PBLong status, string sql, out T result) where T : IPBValue, new()
        { Select(tr, out status, new[] { sql }, new IPBValue[0], out result); }
        public static void MigrationSelect<T>(object self, PBTransaction tr, out PBLong status, string before, IPBValue value, string after, out T result) where T : IPBValue, new()
        { Select(tr, out status, new[] { before, after }, new[] { value }, out result); }

        static void Select<T>(PBTransaction tr, out PBLong status, string[] parts, IPBValue[] inputs, out T result) where T : IPBValue, new()
        {
            var outputs = new IPBValue[] { new T() };
            DB.PBSQL.Select(IntPtr.Zero, new DB.DBStatement(parts, inputs), inputs, outputs, tr);
            result = (T)outputs[0];
            status = tr != null ? tr.SQLCode : new PBLong(-1);
        }
    }

    public static class SQL
    {
        public static void MigrationSelect<T>(object self, PBTransaction tr, out PBLong status, string sql, out T result) where T : IPBValue, new()
        { ProxySQL.MigrationSelect(self, tr, out status, sql, out result); }
        public static void MigrationSelect<T>(object self, PBTransaction tr, out PBLong status, string before, IPBValue value, string after, out T result) where T : IPBValue, new()
        { ProxySQL.MigrationSelect(self, tr, out status, before, value, after, out result); }
    }
}
