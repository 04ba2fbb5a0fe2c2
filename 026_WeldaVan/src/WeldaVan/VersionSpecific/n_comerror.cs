/*
 * Exposes an inner c__n_comerror object's error details and log settings to .NET. There are
 * getters for source, text, code, mode, log location and the multi-file flag, setters for mode and
 * log options, and locksettings. Every member enters the inner object's session, calls the
 * matching inner method with PowerBuilder-typed arguments, casts the result to the .NET type and
 * restores the previous session. The class derives from n_comobj rather than a data object base.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comerror : n_comobj
    {

        public n_comerror()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comerror)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comerror),  GetType().Name == "n_comerror");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comerror(c__n_comerror nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual string geterrorsource()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            result = (string)((c__n_comerror)__nvo__).geterrorsource();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual string geterrortext()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            result = (string)((c__n_comerror)__nvo__).geterrortext();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual int geterrorcode()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            // Code and mode come back as int, while setlogoptions, setmode and locksettings return
            // short.
            result = (int)((c__n_comerror)__nvo__).geterrorcode();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual int getmode()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            result = (int)((c__n_comerror)__nvo__).getmode();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        /// <summary>
        /// loglocation becomes a PBString and multifiles a PBBoolean, and both go to the inner
        /// setlogoptions in that order.
        /// </summary>
        public virtual short setlogoptions(string loglocation, bool multifiles)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBString l_loglocation = new PBString( loglocation);
            PBBoolean l_multifiles = new PBBoolean( multifiles);
            result = (short)((c__n_comerror)__nvo__).setlogoptions( l_loglocation, l_multifiles);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        /// <summary>
        /// The int mode is wrapped as a PBLong with no range check in this method.
        /// </summary>
        public virtual short setmode(int mode)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBLong l_mode = new PBLong( mode);
            result = (short)((c__n_comerror)__nvo__).setmode( l_mode);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short locksettings()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            // locksettings takes no arguments and returns the inner result cast to short.
            result = (short)((c__n_comerror)__nvo__).locksettings();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual string getloglocation()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            result = (string)((c__n_comerror)__nvo__).getloglocation();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual bool getlogmultifiles()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            bool result;
            // The inner value is cast to the .NET bool handed back to the caller.
            result = (bool)((c__n_comerror)__nvo__).getlogmultifiles();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comerror

}
