// Stand-in for the PowerBuilder .NET runtime: external objects and OLE automation. There is no COM on
// Mono: ConnectToNewObject creates the class whose ProgId attribute or full name fits the ProgId, found by
// reflection over the loaded assemblies, and calls go to it late-bound.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Sybase.PowerBuilder
{
    public class PBExtObject : PBNonVisualObject
    {
        public virtual PBAny this[PBString name, PBUInt kind, PBArray rows] { get { return new PBAny(); } set { } }
        public PBAny this[PBString name, PBUInt kind, PBArray rows, PBBoolean flag] { get { return this[name, kind, rows]; } set { this[name, kind, rows] = value; } }
        /// <summary>A property of the object by name (dot notation).</summary>
        public virtual PBAny this[PBString name, PBBoolean flag] { get { return new PBAny(); } set { } }

        protected object target;

        /// <summary>Calls the named method of the connected object with the arguments of the any array.</summary>
        public virtual PBAny __invoke_method(PBString name, PBUInt argc, PBArray args, PBBoolean isEvent)
        {
            if (target == null) throw new PBRuntimeErrorE(new PBRuntimeError { Text = new PBString("Null object reference: " + (string)name) });
            var values = new object[(int)(ushort)argc];
            for (int i = 0; i < values.Length; i++) values[i] = args == null ? null : PBSystemFunctions.Raw(args.GetItem(i + 1));
            var t = target.GetType();
            var methods = t.GetMethods(BindingFlags.Public | BindingFlags.Instance)
                .Where(m => string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase) && m.GetParameters().Length >= values.Length
                         && m.GetParameters().Skip(values.Length).All(p => p.IsOptional)).OrderBy(m => m.GetParameters().Length).ToList();
            if (methods.Count == 0)
            {
                var prop = t.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (prop != null && values.Length == 0) return new PBAny(prop.GetValue(target, null));
                if (prop != null && values.Length == 1) { prop.SetValue(target, Convert.ChangeType(values[0], prop.PropertyType), null); return new PBAny(); }
                throw new PBRuntimeErrorE(new PBRuntimeError { Text = new PBString("Error calling external object function " + (string)name) });
            }
            var mi = methods[0];
            var ps = mi.GetParameters();
            var call = new object[ps.Length];
            for (int i = 0; i < ps.Length; i++)
                call[i] = i < values.Length ? ConvertArg(values[i], ps[i].ParameterType) : ps[i].DefaultValue;
            try { return new PBAny(mi.Invoke(target, call)); }
            catch (TargetInvocationException ex) { throw ex.InnerException ?? ex; }
        }

        static object ConvertArg(object v, Type t)
        {
            if (t.IsByRef) t = t.GetElementType();
            if (v == null) return t.IsValueType ? Activator.CreateInstance(t) : null;
            if (t.IsInstanceOfType(v)) return v;
            if (t.IsEnum) return Enum.ToObject(t, Convert.ToInt64(v));
            try { return Convert.ChangeType(v, t); } catch (Exception) { return v; }
        }
    }

    /// <summary>PowerScript OLEObject.</summary>
    public class PBOleObject : PBOmObject { }

    /// <summary>PowerScript OLEObject / OMObject.</summary>
    public class PBOmObject : PBExtObject
    {
        public object Target { get { return target; } }

        /// <summary>ConnectToNewObject: 0 when created, -2 when the class is not found, -9 on another error.</summary>
        public PBInt connectToNewObject(PBString progId)
        {
            var t = FindType(progId);
            if (t == null) return new PBInt(-2);
            try { target = Activator.CreateInstance(t); return new PBInt(0); }
            catch (Exception) { return new PBInt(-9); }
        }
        public PBInt ConnectToNewObject(PBString progId) { return connectToNewObject(progId); }
        public PBInt DisconnectObject() { target = null; return new PBInt(0); }

        /// <summary>The class whose ProgId attribute, or whose full name, is progId, in any loaded assembly.</summary>
        public static Type FindType(string progId)
        {
            if (string.IsNullOrEmpty(progId)) return null;
            Type byName = null;
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type[] types;
                try { types = a.GetTypes(); } catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(x => x != null).ToArray(); }
                foreach (var t in types)
                {
                    if (!t.IsClass || t.IsAbstract) continue;
                    var p = t.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().FirstOrDefault();
                    if (p != null && string.Equals(p.Value, progId, StringComparison.OrdinalIgnoreCase)) return t;
                    if (byName == null && string.Equals(t.FullName, progId, StringComparison.OrdinalIgnoreCase)) byName = t;
                }
            }
            return byName;
        }
    }

    public static class PBExtObjectExtensions { }
}
