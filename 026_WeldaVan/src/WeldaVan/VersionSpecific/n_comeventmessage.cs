/*
 * Forwards an event id through seteventid and geteventid, and named string values through
 * setdatastring, getdatavaluestring, getdatacount, getdataname and cleardata, to an inner
 * c__n_comeventmessage object. Each member switches into that object's session, wraps its
 * arguments in PowerBuilder types, calls the matching inner method and restores the prior session.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comeventmessage : n_comobj
    {

        public n_comeventmessage()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comeventmessage)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comeventmessage),  GetType().Name == "n_comeventmessage");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comeventmessage(c__n_comeventmessage nvo)
        {
            this.__nvo__ = nvo;
        }

        /// <summary>
        /// seteventid is the only member here with no result: the id is passed as a PBString and
        /// nothing is returned.
        /// </summary>
        public virtual void seteventid(string eventid)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            PBString l_eventid = new PBString( eventid);
            ((c__n_comeventmessage)__nvo__).seteventid(l_eventid);
            c__dotnetxmlapi.RestoreOldSession();
        }

        public virtual short getdatacount()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            result = (short)((c__n_comeventmessage)__nvo__).getdatacount();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual string getdataname(short dataitemid)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            // dataitemid is a short, the same .NET type getdatacount returns, and it is wrapped as
            // a PBInt for the inner call.
            PBInt l_dataitemid = new PBInt( dataitemid);
            result = (string)((c__n_comeventmessage)__nvo__).getdataname( l_dataitemid);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual string getdatavaluestring(string name)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            PBString l_name = new PBString( name);
            // Takes a name, not a numeric id; getdataname returns a string, so its result can be
            // passed in here.
            result = (string)((c__n_comeventmessage)__nvo__).getdatavaluestring( l_name);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short setdatastring(string name, string value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBString l_name = new PBString( name);
            PBString l_value = new PBString( value);
            // name and value are wrapped separately and sent in that order, and the inner result
            // is returned as short.
            result = (short)((c__n_comeventmessage)__nvo__).setdatastring( l_name, l_value);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short cleardata()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            // cleardata passes no arguments and returns the inner result cast to short.
            result = (short)((c__n_comeventmessage)__nvo__).cleardata();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual string geteventid()
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            result = (string)((c__n_comeventmessage)__nvo__).geteventid();
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comeventmessage

}
