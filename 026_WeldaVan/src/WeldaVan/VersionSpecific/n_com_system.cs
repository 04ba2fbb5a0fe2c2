/*
 * Forwards .NET calls to a wrapped PowerBuilder object of type c__n_com_system, which is held in
 * __nvo__ and is either created by the session or handed to the internal constructor. Every method
 * follows one pattern: switch to the wrapped object's session, wrap each string argument in a
 * PBString, call the method of the same name on the wrapped object, cast its result back to a .NET
 * string or int, then restore the previous session before returning.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_com_system : n_comobj
    {
        public n_com_system()
        {
            c__dotnetxmlapi.InitAssembly();
            // Passes true only when the runtime type is exactly n_com_system, so a subclass passes
            // false.
            __nvo__ =
                (c__n_com_system)Sybase.PowerBuilder.Win.PBSession.CurrentSession.CreateInstance(typeof(c__n_com_system),
                                                       this.GetType().Name ==
                                                       "n_com_system");
            c__dotnetxmlapi.RestoreOldSession();
        }
        /// <summary>
        /// Adopts an instance that already exists and makes no session calls, unlike the public
        /// constructor.
        /// </summary>
        internal n_com_system(c__n_com_system nvo)
        {
            __nvo__ = nvo;
        }   
        public virtual string getsystemoption(string optionname, string opco)
        {
            // The call on __nvo__ runs under the wrapped object's own session, and
            // RestoreOldSession switches back afterwards, so the two calls must stay paired around
            // the work.
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            string ret;
            PBString con_optionname = new PBString(optionname);
            PBString con_opco = new PBString(opco);
            ret = (string)((c__n_com_system)__nvo__).getsystemoption(con_optionname, con_opco);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }

        /// <summary>
        /// Same as the two-argument overload but also passes usercode; each of the three overloads
        /// reaches getsystemoption on the wrapped object with as many PBString arguments as it
        /// receives.
        /// </summary>
        public virtual string getsystemoption(string optionname, string opco, string usercode)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            string ret;
            PBString con_optionname = new PBString(optionname);
            PBString con_opco = new PBString(opco);
            PBString con_usercode = new PBString(usercode);
            ret = (string)((c__n_com_system)__nvo__).getsystemoption(con_optionname, con_opco, con_usercode);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }

        public virtual string getsystemoption(string optionname)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            string ret;
            PBString con_optionname = new PBString(optionname);
            ret = (string)((c__n_com_system)__nvo__).getsystemoption(con_optionname);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }


        /// <summary>
        /// Returns whatever number the wrapped getnextprimary yields for incrementname, cast to
        /// int.
        /// </summary>
        public virtual int getnextprimary(string incrementname)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            int ret;
            PBString con_incrementname = new PBString(incrementname);
            ret = (int)((c__n_com_system)__nvo__).getnextprimary(con_incrementname);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }


        public virtual string getconnectionparameters(string connectionname)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            string ret;
            PBString con_connectionname = new PBString(connectionname);
            ret = (string)((c__n_com_system)__nvo__).getconnectionparameters(con_connectionname);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }

        /// <summary>
        /// All three strings are converted to PBString before the call, and the int result comes
        /// straight from the wrapped setsystemoption.
        /// </summary>
        public virtual int setsystemoption(string optionname, string opco, string value)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            int ret;
            PBString con_optionname = new PBString(optionname);
            PBString con_opco = new PBString(opco);
            PBString con_value = new PBString(value);
            ret = (int)((c__n_com_system)__nvo__).setsystemoption(con_optionname, con_opco, con_value);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }

        public virtual string getextensionid(string connectionname)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            string ret;
            PBString con_connectionname = new PBString(connectionname);
            ret = (string)((c__n_com_system)__nvo__).getextensionid(con_connectionname);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }

        public virtual string getconnectionname(string opco, string modulename)
        {
            c__dotnetxmlapi.InitSession(__nvo__.Session);
            string ret;
            PBString con_opco = new PBString(opco);
            PBString con_modulename = new PBString(modulename);
            ret = (string)((c__n_com_system)__nvo__).getconnectionname(con_opco, con_modulename);
            c__dotnetxmlapi.RestoreOldSession();
            return ret;
        }

    }
}
