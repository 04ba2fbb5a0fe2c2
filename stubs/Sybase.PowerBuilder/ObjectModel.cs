// Stand-in for the PowerBuilder .NET runtime: the object model (PowerObject, NonVisualObject,
// Application, Message, Error, Structure) and the session that creates and destroys objects.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Sybase.PowerBuilder
{
    /// <summary>
    /// Gives PowerScript objects their lifecycle. A session creates each object by construction,
    /// instance variable setup, the create event and then the constructor event. It destroys an
    /// object at most once, running the destructor first. Events are found by reflection on method
    /// names. Fields marked with PBVariableAttribute, listed base class first, copy an object to
    /// and from an any array.
    /// </summary>
    public class PBPowerObject : PBObject, ICloneable
    {
        internal bool destroyed;
        public IPBSession Session { get; set; }
        protected IPBSession SessionInstance { get { return Session; } }
        protected bool IsSharedObject { get { return false; } }
        public PBPowerObject() { Session = Win.PBSession.CurrentSession; }

        protected void _init() { }
        public virtual void InitUnInitedVariables() { }
        public virtual void create() { }
        public virtual void destroy() { }
        public virtual PBLong constructor() { return new PBLong(0); }
        public virtual PBLong destructor() { return new PBLong(0); }
        public virtual object Clone() { return MemberwiseClone(); }
        public virtual PBString ClassName() { return new PBString(PBSessionBase.PBName(GetType())); }
        public virtual PBPowerObject GetParent() { return null; }
        /// <summary>
        /// Every object reports NonVisualObject here, whatever its class, where PowerScript TypeOf
        /// gives the object's actual type.
        /// </summary>
        public virtual PBObjectTypeValue TypeOf() { return new PBObjectTypeValue(PBObjectType.NonVisualObject); }

        public object CreateInstance(Type t) { return PBSessionBase.Create(t, true); }
        public object CreateInstance(Type t, object[] args) { return PBSessionBase.Create(t, true); }
        public object CreateInstance(Type t, bool mostDerived) { return PBSessionBase.Create(t, mostDerived); }

        /// <summary>Runs the event (or function without arguments) of this name; -1 when there is none.</summary>
        public PBLong TriggerEvent(PBString name) { return TriggerEvent((string)name); }
        public PBLong TriggerEvent(string name)
        {
            foreach (var m in GetType().GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance))
            {
                if (m.GetParameters().Length != 0 || !string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase)) continue;
                var r = m.Invoke(this, null);
                return r is PBLong ? (PBLong)r : new PBLong(1);
            }
            return new PBLong(-1);
        }
        /// <summary>
        /// PostEvent runs the event at once and returns the event's own result. PowerScript instead
        /// queues the event to run after the current script and returns 1 once it is queued.
        /// </summary>
        public PBLong PostEvent(PBString name) { return TriggerEvent(name); }

        /// <summary>Fills the instance variables from an any array (as PowerScript does for structures/objects in an Any).</summary>
        public virtual PBLong FromUnboundedAnyArray(PBUnboundedAnyArray a)
        {
            if (a == null) return new PBLong(-1);
            var fields = PBSessionBase.InstanceFields(GetType());
            int n = 0;
            for (int i = 0; i < fields.Count && i < a.Count; i++)
            {
                var f = fields[i];
                var item = a.GetItem(i + 1);
                var cur = f.GetValue(this) as IPBValue;
                if (cur != null) cur.AssignFrom(item);
                else if (item is PBAny) f.SetValue(this, ((PBAny)item).Value);
                else f.SetValue(this, item);
                n++;
            }
            return new PBLong(n > 0 ? 1 : -1);
        }
        public virtual PBUnboundedAnyArray ToUnboundedAnyArray()
        {
            var r = new PBUnboundedAnyArray();
            foreach (var f in PBSessionBase.InstanceFields(GetType())) r.Add(new PBAny(f.GetValue(this)));
            return r;
        }
    }

    public class PBNonVisualObject : PBPowerObject { }
    public class PBStructure : PBPowerObject { }
    public class PBGraphicObject : PBPowerObject { }
    public class PBFunction_Object : PBNonVisualObject { }

    public class PBMessage : PBNonVisualObject
    {
        public PBLong Handle = new PBLong(0);
        public PBUInt Number = new PBUInt(0);
        public PBLong WordParm = new PBLong(0);
        public PBLong LongParm = new PBLong(0);
        public PBBoolean Processed = new PBBoolean(false);
        public PBLong ReturnValue = new PBLong(0);
        public PBString StringParm = new PBString("");
        public PBDouble DoubleParm = new PBDouble(0);
        public PBPowerObject PowerObjectParm;
    }

    public class PBError : PBNonVisualObject
    {
        public PBInt Number = new PBInt(0);
        public PBString Text = new PBString("");
        public PBString WindowMenu = new PBString("");
        public PBString Object = new PBString("");
        public PBString ObjectEvent = new PBString("");
        public PBLong Line = new PBLong(0);
    }

    public class PBApplication : PBNonVisualObject
    {
        public static string ApplicationName { get; set; }
        public PBString AppName = new PBString("");
        public PBString DisplayName = new PBString("");
        PBError error; PBMessage message;
        public virtual PBError Error { get { return error; } set { error = value; } }
        public virtual PBMessage Message { get { return message; } set { message = value; } }
    }

    public interface IPBSession
    {
        object CreateInstance(Type t, bool mostDerived);
        object CreateInstance(Type t);
        void DestroyObject(object o);
        PBApplication CurrentApplication { get; }
    }

    /// <summary>A runtime session: it owns the application object and creates the objects.</summary>
    public class PBSessionBase : IPBSession
    {
        [ThreadStatic] static PBSessionBase current;
        static PBSessionBase lastCreated;
        public static Assembly MainAssembly { get; set; }
        public static bool HasPBExtensions { get; set; }
        public PBApplication Application;
        public string LibraryList = "";
        public PBApplication CurrentApplication { get { return Application; } }
        public IntPtr RTThis { get { return IntPtr.Zero; } }
        /// <summary>Calls the method later in PowerScript; here it runs at once.</summary>
        public void PostMethod(object target, string name, PBArgument[] args) { PBMethod.InvokeDynamic(target, name, ref args); }

        internal static PBSessionBase Current { get { return current ?? lastCreated; } set { current = value; } }
        public static PBSessionBase GetCurrentSession() { return Current; }

        protected static void Start(PBSessionBase s, Type appType, string libraries)
        {
            s.LibraryList = libraries ?? "";
            var old = current;
            current = s; if (lastCreated == null) lastCreated = s;
            s.Application = (PBApplication)Create(appType, true);
        }

        public object CreateInstance(Type t, bool mostDerived) { return Create(t, mostDerived); }
        public object CreateInstance(Type t) { return Create(t, true); }
        public void DestroyObject(object o) { PBSessionBase.Destroy(o); }

        /// <summary>Creates a PowerScript object: construct, create event (instance variables), constructor event.</summary>
        public static object Create(Type t, bool mostDerived)
        {
            var o = Activator.CreateInstance(t, true);
            var po = o as PBPowerObject;
            if (po != null)
            {
                if (po.Session == null) po.Session = Current;
                po.InitUnInitedVariables();
                po.create();
                po.constructor();
            }
            return o;
        }

        public static void Destroy(object o)
        {
            var po = o as PBPowerObject;
            if (po == null || po.destroyed) return;
            po.destructor();
            po.destroy();
            po.destroyed = true;
        }

        public static bool IsLive(object o) { var po = o as PBPowerObject; return o != null && (po == null || !po.destroyed); }

        internal static string PBName(Type t) { var n = t.Name; return n.StartsWith("c__") ? n.Substring(3) : n; }

        static readonly Dictionary<Type, List<FieldInfo>> fieldCache = new Dictionary<Type, List<FieldInfo>>();
        internal static List<FieldInfo> InstanceFields(Type t)
        {
            lock (fieldCache)
            {
                List<FieldInfo> r;
                if (fieldCache.TryGetValue(t, out r)) return r;
                var chain = new List<Type>();
                for (var x = t; x != null && x != typeof(PBPowerObject); x = x.BaseType) chain.Insert(0, x);
                r = new List<FieldInfo>();
                foreach (var x in chain)
                    foreach (var f in x.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                        if (f.GetCustomAttributes(typeof(PBVariableAttribute), false).Length > 0) r.Add(f);
                fieldCache[t] = r;
                return r;
            }
        }
    }
}

namespace Sybase.PowerBuilder
{
    /// <summary>ContextKeyword service: reads the process environment.</summary>
    public class PBContextKeyword : PBNonVisualObject
    {
        public PBInt GetContextKeywords(PBString name, ref PBArray values)
        {
            if (values == null) values = new PBUnboundedStringArray();
            values.Clear();
            var v = Environment.GetEnvironmentVariable((string)name ?? "");
            if (v == null) return new PBInt(-1);
            foreach (var part in v.Split(';')) values.Add(new PBString(part));
            return new PBInt((short)values.Count);
        }
    }

    /// <summary>Timing object: timer() runs every interval seconds once started.</summary>
    public class PBTiming : PBNonVisualObject
    {
        System.Threading.Timer t;
        public PBDouble Interval = new PBDouble(0);
        public PBBoolean Running = new PBBoolean(false);
        public virtual void timer() { }
        public PBInt Start(PBDouble seconds)
        {
            Stop();
            double s = (double)seconds;
            if (s <= 0) return new PBInt(-1);
            Interval = seconds; Running = new PBBoolean(true);
            var session = Session;
            t = new System.Threading.Timer(_ => { var old = PBSessionBase.Current; PBSessionBase.Current = (PBSessionBase)session; try { timer(); } catch (Exception) { } finally { PBSessionBase.Current = old; } }, null, TimeSpan.FromSeconds(s), TimeSpan.FromSeconds(s));
            return new PBInt(1);
        }
        public PBInt Stop() { if (t != null) { t.Dispose(); t = null; } Running = new PBBoolean(false); return new PBInt(1); }
        public override void destroy() { Stop(); base.destroy(); }
    }

    /// <summary>Runtime helpers imported with using static.</summary>
    public static class PBRTL { }
}

namespace Sybase.PowerBuilder.Win
{
    public class PBSession : PBSessionBase
    {
        public static PBSession CurrentSession { get { return (PBSession)Current; } set { Current = value; } }
        public static new PBSession GetCurrentSession() { return CurrentSession; }
        /// <summary>GetContextService: only the Keyword service (environment variables) is offered.</summary>
        public PBInt GetContextService(PBString name, ref PBContextKeyword service)
        {
            if (!string.Equals((string)name, "Keyword", StringComparison.OrdinalIgnoreCase)) return new PBInt(-1);
            service = (PBContextKeyword)Create(typeof(PBContextKeyword), true);
            return new PBInt(1);
        }
        public static PBSession CreateSession(Type applicationType, string libraries)
        {
            var s = new PBSession();
            Start(s, applicationType, libraries);
            return s;
        }
    }
}
