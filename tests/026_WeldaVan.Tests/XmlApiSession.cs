using System;
using System.Data.Odbc;
using System.Reflection;
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>
    /// The shared App (profile 1, user dba) initialised through 026. The add-in register check stays in force:
    /// the tests register their own add-in as an administrator would (a row of dba.system_comaddinregister) and
    /// log in with the ids that 026's own register object encrypts for it.
    /// </summary>
    public static class XmlApiSession
    {
        public const string DeveloperId = "TESTDEVELOPER026";
        public const string AddinId = "TESTADDIN026";
        static App app;
        static readonly object sync = new object();

        public static void Sql(string sql, params object[] args)
        {
            using (var c = new OdbcConnection(ProfileService.ConnectionString))
            {
                c.Open();
                using (var cmd = c.CreateCommand())
                {
                    cmd.CommandText = sql;
                    foreach (var a in args) cmd.Parameters.Add(new OdbcParameter { Value = a ?? DBNull.Value });
                    cmd.ExecuteNonQuery();
                }
            }
        }

        public static object Scalar(string sql, params object[] args)
        {
            using (var c = new OdbcConnection(ProfileService.ConnectionString))
            {
                c.Open();
                using (var cmd = c.CreateCommand())
                {
                    cmd.CommandText = sql;
                    foreach (var a in args) cmd.Parameters.Add(new OdbcParameter { Value = a ?? DBNull.Value });
                    return cmd.ExecuteScalar();
                }
            }
        }

        /// <summary>Calls a function of an internal 026 object (in 026's own session), as the wrappers do.</summary>
        public static object CallInternal(string className, string method, params object[] args)
        {
            var asm = VersionSpecificAssembly();
            var appType = asm.GetType("c__dotnetxmlapi");
            appType.GetMethod("InitAssembly").Invoke(null, null);
            try
            {
                var o = PBSessionBase.GetCurrentSession().CreateInstance(asm.GetType(className), true);
                return o.GetType().GetMethod(method, Array.ConvertAll(args, a => a.GetType())).Invoke(o, args);
            }
            finally { appType.GetMethod("RestoreOldSession").Invoke(null, null); }
        }

        public static Assembly VersionSpecificAssembly()
        {
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies()) if (a.GetName().Name == "WeldaVan.VersionSpecific") return a;
            return Assembly.LoadFrom(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WeldaVan Shared", "XML API", "Version Specific", "Current", "WeldaVan.VersionSpecific.dll"));
        }

        /// <summary>
        /// Calls a function of the licence object of an initialised App's runtime application (the object the
        /// application creates in its constructor; nothing in the API calls the check, so the test reaches it there).
        /// </summary>
        public static object CallLicensing(App app, string method, params object[] args)
        {
            var asm = VersionSpecificAssembly();
            var appType = asm.GetType("c__dotnetxmlapi");
            object wrapper = typeof(App).GetProperty("InternalObject", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(app, null);
            object comapp = wrapper.GetType().GetField("__nvo__", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(wrapper);
            appType.GetMethod("InitAssembly").Invoke(null, null);
            try
            {
                object internalApp = comapp.GetType().GetMethod("getinternalapplication", Type.EmptyTypes).Invoke(comapp, null);
                object licensing = internalApp.GetType().GetMethod("getlicensing").Invoke(internalApp, null);
                return licensing.GetType().GetMethod(method, Array.ConvertAll(args, a => a.GetType())).Invoke(licensing, args);
            }
            finally { appType.GetMethod("RestoreOldSession").Invoke(null, null); }
        }

        public static string Encrypted(string method, string id) { return (string)(PBString)CallInternal("c__n_internal_addinregister", method, new PBString(id)); }

        public static App NewApp(string password)
        {
            ProfileService.EnsureStarted();
            var a = new App(false);
            a.SetProfile("1");
            a.SetUserID("dba");
            a.SetPassword(password);
            a.SetDeveloperID(Encrypted("encryptdeveloperid", DeveloperId));
            a.SetApplicationID(Encrypted("encryptaddinid", AddinId));
            return a;
        }

        /// <summary>The initialised App shared by the tests.</summary>
        public static App Get()
        {
            lock (sync)
            {
                if (app != null) return app;
                Sql("insert into dba.system_comaddinregister (developerid, addinid, description) values (?, ?, 'tests of 026') on conflict do nothing", DeveloperId, AddinId);
                // An option the tests read: 006 caches the options per session, so it is there before the session loads them.
                Sql("insert into dba.options (\"option\", \"value\") values ('test026 option', 'forty-two') on conflict (\"option\") do update set \"value\" = excluded.\"value\"");
                var a = NewApp("sql");
                int rc = a.Initialise();
                if (rc != 1) throw new InvalidOperationException("Initialise returned " + rc + ": " + a.GetLastException());
                app = a;
                return app;
            }
        }
    }
}
