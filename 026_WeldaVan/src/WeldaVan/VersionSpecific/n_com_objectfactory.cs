/*
 * Wraps a factory object that lives in a PowerBuilder session so .NET callers can get typed
 * wrapper objects from it. The public constructor creates the inner c__n_com_objectfactory through
 * the current PBSession, between InitAssembly and RestoreOldSession. The internal constructor
 * adopts an inner instance that already exists. Every get method follows one sequence: call
 * InitSession with the Session of __nvo__, call the like-named method on __nvo__ cast to
 * c__n_com_objectfactory, pass that result to the constructor of the matching wrapper type, call
 * RestoreOldSession, and return the wrapper. getobject is the only method that takes arguments,
 * and it converts them to PBString and PBInt first.
 */
using Sybase.PowerBuilder;

namespace WeldaVan.VersionSpecific
{
    // Applies to the class declared below; the directive line in between does not change that.
    // With this attribute the debugger steps over these members rather than into them. The next
    // line turns off C# warning 108, raised when a member hides an inherited one without new, for
    // the rest of this file, and no matching restore appears here.
    [System.Diagnostics.DebuggerStepThrough()]
    
    #pragma warning disable 108

    public partial class n_com_objectfactory : n_comobj
    {
        
        #region Declarations 

    	#endregion

    	#region Constructors and Destructors

        
        /// <summary>
        /// The public way to build a factory. Nothing is passed in; the inner object is created
        /// from the session that PBSession.CurrentSession reports at the moment of construction.
        /// </summary>
        public n_com_objectfactory ()
        {
            // InitAssembly has to run before CreateInstance, and RestoreOldSession follows it; the
            // same bracketing shape is used by every method below, with InitSession in place of
            // InitAssembly.
            c__dotnetxmlapi.InitAssembly();
            // The second argument is true only when the runtime type is exactly
            // n_com_objectfactory. For a subclass, GetType().Name yields the subclass name, so
            // false is passed. The result is cast to c__n_com_objectfactory and stored in __nvo__,
            // which each get method later casts back to that type.
            __nvo__ = (c__n_com_objectfactory)((PBSessionBase)(Sybase.PowerBuilder.Win.PBSession.CurrentSession)).CreateInstance(
						typeof(c__n_com_objectfactory),
						(this.GetType().Name == "n_com_objectfactory"));
            // Reached only after CreateInstance returns normally; because there is no try/finally,
            // an exception from CreateInstance leaves this call unmade.
            c__dotnetxmlapi.RestoreOldSession();
            
		}
		
		/// <summary>
		/// Adopts an inner instance built elsewhere, with no InitAssembly, CreateInstance or
		/// RestoreOldSession call. It is internal, so only code in the same assembly can wrap an
		/// existing c__n_com_objectfactory this way.
		/// </summary>
		internal n_com_objectfactory (c__n_com_objectfactory nvo)
		{ 
		    // Stored as given. If nvo is null, the get methods throw NullReferenceException when
		    // they read Session from the null reference.
		    __nvo__ = nvo;
		}

		#endregion

		#region Instance Variables


		#endregion


		#region Methods

		
        
        /// <summary>
        /// Wraps the inner getcontactextranet result in n_comdata_contact_extranet. The wrapper is
        /// constructed before RestoreOldSession runs, and the return follows that call.
        /// </summary>
        public virtual n_comdata_contact_extranet getcontactextranet ()
        {
            // Session is read through a cast to PBPowerObject, so __nvo__ has to be a
            // PBPowerObject. The call on the next line needs a second cast, to
            // c__n_com_objectfactory.
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contact_extranet toReturn = 
				new n_comdata_contact_extranet(((c__n_com_objectfactory)(this.__nvo__)).getcontactextranet());
            // If the inner call or the wrapper constructor throws, this line is skipped, because
            // no try/finally surrounds the sequence; the same holds in every method below.
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comobj_profile, a wrapper outside the n_comdata and n_comlist families. Like
        /// every getter here it is virtual, so an override replaces the whole sequence and must
        /// make its own InitSession and RestoreOldSession calls.
        /// </summary>
        public virtual n_comobj_profile getappprofile ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comobj_profile toReturn = 
				new n_comobj_profile(((c__n_com_objectfactory)(this.__nvo__)).getappprofile());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The one untyped getter: whatever the inner getobject returns is wrapped as the base
        /// n_comobj, not as a specific data or list wrapper.
        /// </summary>
        public virtual n_comobj getobject (string objecttype, short format)
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            
            n_comobj tempReturnValue;
			// Both arguments are converted to PowerBuilder value types because the inner getobject
			// takes PBString and PBInt. For example, getobject("x", 2) passes a PBString built
			// from "x" and a PBInt built from 2.
			PBString tempObjecttype = new PBString(objecttype);
			PBInt tempFormat = new PBInt(format);
            // The converted arguments are used only for this call and are not kept after it.
            tempReturnValue = new n_comobj(((c__n_com_objectfactory)(this.__nvo__)).getobject(tempObjecttype, tempFormat));
			
            // Runs after the n_comobj wrapper exists, matching the order used in the typed
            // getters.
            c__dotnetxmlapi.RestoreOldSession();
            return tempReturnValue;
        }
        
        /// <summary>
        /// Single-item counterpart of getaddphonelist; returns a new n_comdata_addphone around the
        /// inner getaddphone result.
        /// </summary>
        public virtual n_comdata_addphone getaddphone ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_addphone toReturn = 
				new n_comdata_addphone(((c__n_com_objectfactory)(this.__nvo__)).getaddphone());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form paired with getaddphone; the inner result goes into an n_comlist_addphone.
        /// </summary>
        public virtual n_comlist_addphone getaddphonelist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_addphone toReturn = 
				new n_comlist_addphone(((c__n_com_objectfactory)(this.__nvo__)).getaddphonelist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcampaign result as n_comdata_campaign. getcampaignxtra and
        /// getcampaignlist are the related getters further down.
        /// </summary>
        public virtual n_comdata_campaign getcampaign ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_campaign toReturn = 
				new n_comdata_campaign(((c__n_com_objectfactory)(this.__nvo__)).getcampaign());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns the n_comlist_campaign wrapper; the single record comes from getcampaign.
        /// </summary>
        public virtual n_comlist_campaign getcampaignlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_campaign toReturn = 
				new n_comlist_campaign(((c__n_com_objectfactory)(this.__nvo__)).getcampaignlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives an n_comdata_address. No address list getter exists in this class.
        /// </summary>
        public virtual n_comdata_address getaddress ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_address toReturn = 
				new n_comdata_address(((c__n_com_objectfactory)(this.__nvo__)).getaddress());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives an n_comdata_company; getcompanyxtra and getcompanylist return the related extra
        /// and list wrappers.
        /// </summary>
        public virtual n_comdata_company getcompany ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_company toReturn = 
				new n_comdata_company(((c__n_com_objectfactory)(this.__nvo__)).getcompany());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives an n_comdata_contact. Separate getters cover the b2c, extranet, xtra, e_sessions
        /// and list variants.
        /// </summary>
        public virtual n_comdata_contact getcontact ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contact toReturn = 
				new n_comdata_contact(((c__n_com_objectfactory)(this.__nvo__)).getcontact());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcontactb2c result in n_comdata_contactb2c; there is no list form for
        /// it here.
        /// </summary>
        public virtual n_comdata_contactb2c getcontactb2c ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contactb2c toReturn = 
				new n_comdata_contactb2c(((c__n_com_objectfactory)(this.__nvo__)).getcontactb2c());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_division. getdivisionxtra and getdivisionlist are the matching extra and
        /// list getters.
        /// </summary>
        public virtual n_comdata_division getdivision ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_division toReturn = 
				new n_comdata_division(((c__n_com_objectfactory)(this.__nvo__)).getdivision());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_division_xtra; the type name has an underscore before xtra while the
        /// method name does not.
        /// </summary>
        public virtual n_comdata_division_xtra getdivisionxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_division_xtra toReturn = 
				new n_comdata_division_xtra(((c__n_com_objectfactory)(this.__nvo__)).getdivisionxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getlead result as n_comdata_lead.
        /// </summary>
        public virtual n_comdata_lead getlead ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_lead toReturn = 
				new n_comdata_lead(((c__n_com_objectfactory)(this.__nvo__)).getlead());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Extra-data companion of getlead, returning n_comdata_lead_xtra.
        /// </summary>
        public virtual n_comdata_lead_xtra getleadxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_lead_xtra toReturn = 
				new n_comdata_lead_xtra(((c__n_com_objectfactory)(this.__nvo__)).getleadxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_problem; the related xtra, list, product and action log getters are
        /// separate methods.
        /// </summary>
        public virtual n_comdata_problem getproblem ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_problem toReturn = 
				new n_comdata_problem(((c__n_com_objectfactory)(this.__nvo__)).getproblem());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_problem_xtra from the inner getproblemxtra.
        /// </summary>
        public virtual n_comdata_problem_xtra getproblemxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_problem_xtra toReturn = 
				new n_comdata_problem_xtra(((c__n_com_objectfactory)(this.__nvo__)).getproblemxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_proditem. Its extra-data getter, getproditemxtra, returns a type with
        /// offline in its name.
        /// </summary>
        public virtual n_comdata_proditem getproditem ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_proditem toReturn = 
				new n_comdata_proditem(((c__n_com_objectfactory)(this.__nvo__)).getproditem());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getquote result as n_comdata_quote.
        /// </summary>
        public virtual n_comdata_quote getquote ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_quote toReturn = 
				new n_comdata_quote(((c__n_com_objectfactory)(this.__nvo__)).getquote());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_quoteline for one quote line; getquotelinelist returns the list form.
        /// </summary>
        public virtual n_comdata_quoteline getquoteline ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_quoteline toReturn = 
				new n_comdata_quoteline(((c__n_com_objectfactory)(this.__nvo__)).getquoteline());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form of getcompany, wrapped as n_comlist_company.
        /// </summary>
        public virtual n_comlist_company getcompanylist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_company toReturn = 
				new n_comlist_company(((c__n_com_objectfactory)(this.__nvo__)).getcompanylist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_contact, the list counterpart of getcontact.
        /// </summary>
        public virtual n_comlist_contact getcontactlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_contact toReturn = 
				new n_comlist_contact(((c__n_com_objectfactory)(this.__nvo__)).getcontactlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_division from the inner getdivisionlist.
        /// </summary>
        public virtual n_comlist_division getdivisionlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_division toReturn = 
				new n_comlist_division(((c__n_com_objectfactory)(this.__nvo__)).getdivisionlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Lead list getter, returning n_comlist_lead.
        /// </summary>
        public virtual n_comlist_lead getleadlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_lead toReturn = 
				new n_comlist_lead(((c__n_com_objectfactory)(this.__nvo__)).getleadlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Problem list getter, returning n_comlist_problem.
        /// </summary>
        public virtual n_comlist_problem getproblemlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_problem toReturn = 
				new n_comlist_problem(((c__n_com_objectfactory)(this.__nvo__)).getproblemlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_proditem, the list counterpart of getproditem.
        /// </summary>
        public virtual n_comlist_proditem getproditemlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_proditem toReturn = 
				new n_comlist_proditem(((c__n_com_objectfactory)(this.__nvo__)).getproditemlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_quoteline from the inner getquotelinelist.
        /// </summary>
        public virtual n_comlist_quoteline getquotelinelist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_quoteline toReturn = 
				new n_comlist_quoteline(((c__n_com_objectfactory)(this.__nvo__)).getquotelinelist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_quote, the list counterpart of getquote.
        /// </summary>
        public virtual n_comlist_quote getquotelist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_quote toReturn = 
				new n_comlist_quote(((c__n_com_objectfactory)(this.__nvo__)).getquotelist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The name has no list suffix, yet the result is wrapped as n_comlist_report, a list type.
        /// </summary>
        public virtual n_comlist_report getreport ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_report toReturn = 
				new n_comlist_report(((c__n_com_objectfactory)(this.__nvo__)).getreport());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_sqlsyntax; no single-item sqlsyntax getter exists in this class.
        /// </summary>
        public virtual n_comlist_sqlsyntax getsqlsyntaxlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_sqlsyntax toReturn = 
				new n_comlist_sqlsyntax(((c__n_com_objectfactory)(this.__nvo__)).getsqlsyntaxlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcampaignactivity result in n_comdata_campaignactivity.
        /// </summary>
        public virtual n_comdata_campaignactivity getcampaignactivity ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_campaignactivity toReturn = 
				new n_comdata_campaignactivity(((c__n_com_objectfactory)(this.__nvo__)).getcampaignactivity());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_campaignactivityxtra, which has no underscore before xtra, unlike most
        /// xtra types here.
        /// </summary>
        public virtual n_comdata_campaignactivityxtra getcampaignactivityxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_campaignactivityxtra toReturn = 
				new n_comdata_campaignactivityxtra(((c__n_com_objectfactory)(this.__nvo__)).getcampaignactivityxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form of getcampaignactivity, returned as n_comlist_campaignactivity.
        /// </summary>
        public virtual n_comlist_campaignactivity getcampaignactivitylist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_campaignactivity toReturn = 
				new n_comlist_campaignactivity(((c__n_com_objectfactory)(this.__nvo__)).getcampaignactivitylist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_company_xtra, the extra-data companion of getcompany.
        /// </summary>
        public virtual n_comdata_company_xtra getcompanyxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_company_xtra toReturn = 
				new n_comdata_company_xtra(((c__n_com_objectfactory)(this.__nvo__)).getcompanyxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_contact_xtra, the extra-data companion of getcontact.
        /// </summary>
        public virtual n_comdata_contact_xtra getcontactxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contact_xtra toReturn = 
				new n_comdata_contact_xtra(((c__n_com_objectfactory)(this.__nvo__)).getcontactxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getdocument result as n_comdata_document; the blob getter comes later
        /// and returns a different family.
        /// </summary>
        public virtual n_comdata_document getdocument ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_document toReturn = 
				new n_comdata_document(((c__n_com_objectfactory)(this.__nvo__)).getdocument());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_document_xtra for the document extra data.
        /// </summary>
        public virtual n_comdata_document_xtra getdocumentxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_document_xtra toReturn = 
				new n_comdata_document_xtra(((c__n_com_objectfactory)(this.__nvo__)).getdocumentxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_document, the list counterpart of getdocument.
        /// </summary>
        public virtual n_comlist_document getdocumentlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_document toReturn = 
				new n_comlist_document(((c__n_com_objectfactory)(this.__nvo__)).getdocumentlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_inventory from the inner getinventory.
        /// </summary>
        public virtual n_comdata_inventory getinventory ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_inventory toReturn = 
				new n_comdata_inventory(((c__n_com_objectfactory)(this.__nvo__)).getinventory());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_inventory_xtra, paired with getinventory.
        /// </summary>
        public virtual n_comdata_inventory_xtra getinventoryxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_inventory_xtra toReturn = 
				new n_comdata_inventory_xtra(((c__n_com_objectfactory)(this.__nvo__)).getinventoryxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form of getinventory, wrapped as n_comlist_inventory.
        /// </summary>
        public virtual n_comlist_inventory getinventorylist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_inventory toReturn = 
				new n_comlist_inventory(((c__n_com_objectfactory)(this.__nvo__)).getinventorylist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The method name says leadactionlog but the wrapper type is n_comdata_lactnlog;
        /// getleadactionloglist uses the matching n_comlist_lactnlog.
        /// </summary>
        public virtual n_comdata_lactnlog getleadactionlog ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_lactnlog toReturn = 
				new n_comdata_lactnlog(((c__n_com_objectfactory)(this.__nvo__)).getleadactionlog());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_mailmerge from the inner getmailmerge.
        /// </summary>
        public virtual n_comdata_mailmerge getmailmerge ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_mailmerge toReturn = 
				new n_comdata_mailmerge(((c__n_com_objectfactory)(this.__nvo__)).getmailmerge());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_mailmerge_xtra, paired with getmailmerge.
        /// </summary>
        public virtual n_comdata_mailmerge_xtra getmailmergextra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_mailmerge_xtra toReturn = 
				new n_comdata_mailmerge_xtra(((c__n_com_objectfactory)(this.__nvo__)).getmailmergextra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_mailmerge, the list counterpart of getmailmerge.
        /// </summary>
        public virtual n_comlist_mailmerge getmailmergelist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_mailmerge toReturn = 
				new n_comlist_mailmerge(((c__n_com_objectfactory)(this.__nvo__)).getmailmergelist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The wrapper type here is n_comdata_pactnlog; its list form comes from
        /// getproblemactionloglist as n_comlist_pactnlog.
        /// </summary>
        public virtual n_comdata_pactnlog getproblemactionlog ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_pactnlog toReturn = 
				new n_comdata_pactnlog(((c__n_com_objectfactory)(this.__nvo__)).getproblemactionlog());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The method name has no offline part, but the result is wrapped as
        /// n_comdata_prodcatg_offline.
        /// </summary>
        public virtual n_comdata_prodcatg_offline getprodcatg ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_prodcatg_offline toReturn = 
				new n_comdata_prodcatg_offline(((c__n_com_objectfactory)(this.__nvo__)).getprodcatg());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_prodcatg_offline_xtra; the wrapper type carries offline while the
        /// method name does not.
        /// </summary>
        public virtual n_comdata_prodcatg_offline_xtra getprodcatgxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_prodcatg_offline_xtra toReturn = 
				new n_comdata_prodcatg_offline_xtra(((c__n_com_objectfactory)(this.__nvo__)).getprodcatgxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List getter for the same family, returning n_comlist_prodcatg_offline.
        /// </summary>
        public virtual n_comlist_prodcatg_offline getprodcatglist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_prodcatg_offline toReturn = 
				new n_comlist_prodcatg_offline(((c__n_com_objectfactory)(this.__nvo__)).getprodcatglist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The extra-data partner of getproditem, yet the wrapper is
        /// n_comdata_proditem_offline_xtra, not a plain proditem_xtra type.
        /// </summary>
        public virtual n_comdata_proditem_offline_xtra getproditemxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_proditem_offline_xtra toReturn = 
				new n_comdata_proditem_offline_xtra(((c__n_com_objectfactory)(this.__nvo__)).getproditemxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_quote_xtra, the extra-data companion of getquote.
        /// </summary>
        public virtual n_comdata_quote_xtra getquotextra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_quote_xtra toReturn = 
				new n_comdata_quote_xtra(((c__n_com_objectfactory)(this.__nvo__)).getquotextra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_quoteline_xtra, paired with getquoteline.
        /// </summary>
        public virtual n_comdata_quoteline_xtra getquotelinextra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_quoteline_xtra toReturn = 
				new n_comdata_quoteline_xtra(((c__n_com_objectfactory)(this.__nvo__)).getquotelinextra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_relationship; no relationship list getter exists in this class.
        /// </summary>
        public virtual n_comdata_relationship getrelationship ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_relationship toReturn = 
				new n_comdata_relationship(((c__n_com_objectfactory)(this.__nvo__)).getrelationship());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_sledger, the list counterpart of getsledger.
        /// </summary>
        public virtual n_comlist_sledger getsledgerlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_sledger toReturn = 
				new n_comlist_sledger(((c__n_com_objectfactory)(this.__nvo__)).getsledgerlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getsledger result as n_comdata_sledger.
        /// </summary>
        public virtual n_comdata_sledger getsledger ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_sledger toReturn = 
				new n_comdata_sledger(((c__n_com_objectfactory)(this.__nvo__)).getsledger());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Named as an xtra getter, but the wrapper is n_comdata_sledger_offline, with no xtra in
        /// the type name.
        /// </summary>
        public virtual n_comdata_sledger_offline getsledgerxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_sledger_offline toReturn = 
				new n_comdata_sledger_offline(((c__n_com_objectfactory)(this.__nvo__)).getsledgerxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comerror, a wrapper that sits outside the data and list families. It is built
        /// like every other result: a new wrapper around the inner object.
        /// </summary>
        public virtual n_comerror geterror ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comerror toReturn = 
				new n_comerror(((c__n_com_objectfactory)(this.__nvo__)).geterror());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_stockbywarehouse, the list form of getstockbywarehouse.
        /// </summary>
        public virtual n_comlist_stockbywarehouse getstockbywarehouselist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_stockbywarehouse toReturn = 
				new n_comlist_stockbywarehouse(((c__n_com_objectfactory)(this.__nvo__)).getstockbywarehouselist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getstockbywarehouse result as n_comdata_stockbywarehouse.
        /// </summary>
        public virtual n_comdata_stockbywarehouse getstockbywarehouse ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_stockbywarehouse toReturn = 
				new n_comdata_stockbywarehouse(((c__n_com_objectfactory)(this.__nvo__)).getstockbywarehouse());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_user; getuser further down gives the single n_comdata_user.
        /// </summary>
        public virtual n_comlist_user getuserlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_user toReturn = 
				new n_comlist_user(((c__n_com_objectfactory)(this.__nvo__)).getuserlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form for the n_comdata_pactnlog records, wrapped as n_comlist_pactnlog.
        /// </summary>
        public virtual n_comlist_pactnlog getproblemactionloglist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_pactnlog toReturn = 
				new n_comlist_pactnlog(((c__n_com_objectfactory)(this.__nvo__)).getproblemactionloglist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form for the n_comdata_lactnlog records, wrapped as n_comlist_lactnlog.
        /// </summary>
        public virtual n_comlist_lactnlog getleadactionloglist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_lactnlog toReturn = 
				new n_comlist_lactnlog(((c__n_com_objectfactory)(this.__nvo__)).getleadactionloglist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// First of the admin getters; this one returns n_comadmin_customiser.
        /// </summary>
        public virtual n_comadmin_customiser getcustomiseradmin ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comadmin_customiser toReturn = 
				new n_comadmin_customiser(((c__n_com_objectfactory)(this.__nvo__)).getcustomiseradmin());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comadmindata_xmlapioptions, which belongs to the admindata family, not the
        /// admin one.
        /// </summary>
        public virtual n_comadmindata_xmlapioptions getxmlapioptionsadmin ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comadmindata_xmlapioptions toReturn = 
				new n_comadmindata_xmlapioptions(((c__n_com_objectfactory)(this.__nvo__)).getxmlapioptionsadmin());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The method name says systemoptions, while the wrapper type is n_comadmin_options.
        /// </summary>
        public virtual n_comadmin_options getsystemoptionsadmin ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comadmin_options toReturn = 
				new n_comadmin_options(((c__n_com_objectfactory)(this.__nvo__)).getsystemoptionsadmin());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comadmin_reportdefs; getreportdefsadmindetail returns the
        /// n_comadmindata_reportdefs counterpart.
        /// </summary>
        public virtual n_comadmin_reportdefs getreportdefsadmin ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comadmin_reportdefs toReturn = 
				new n_comadmin_reportdefs(((c__n_com_objectfactory)(this.__nvo__)).getreportdefsadmin());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_problemproduct; no list getter exists for it here.
        /// </summary>
        public virtual n_comdata_problemproduct getproblemproduct ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_problemproduct toReturn = 
				new n_comdata_problemproduct(((c__n_com_objectfactory)(this.__nvo__)).getproblemproduct());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcampaignactivitycontact result in n_comdata_campaignactivitycontact.
        /// </summary>
        public virtual n_comdata_campaignactivitycontact getcampaignactivitycontact ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_campaignactivitycontact toReturn = 
				new n_comdata_campaignactivitycontact(((c__n_com_objectfactory)(this.__nvo__)).getcampaignactivitycontact());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_campaign_xtra, the extra-data companion of getcampaign.
        /// </summary>
        public virtual n_comdata_campaign_xtra getcampaignxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_campaign_xtra toReturn = 
				new n_comdata_campaign_xtra(((c__n_com_objectfactory)(this.__nvo__)).getcampaignxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_com_cmssession, which is built like the other wrappers despite its different
        /// name prefix.
        /// </summary>
        public virtual n_com_cmssession getcmssession ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_com_cmssession toReturn = 
				new n_com_cmssession(((c__n_com_objectfactory)(this.__nvo__)).getcmssession());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comeventmessage from the inner geteventmessage.
        /// </summary>
        public virtual n_comeventmessage geteventmessage ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comeventmessage toReturn = 
				new n_comeventmessage(((c__n_com_objectfactory)(this.__nvo__)).geteventmessage());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comobj_documentblob, an n_comobj-family wrapper, while getdocument returns an
        /// n_comdata type.
        /// </summary>
        public virtual n_comobj_documentblob getdocumentblob ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comobj_documentblob toReturn = 
				new n_comobj_documentblob(((c__n_com_objectfactory)(this.__nvo__)).getdocumentblob());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// List form of getcampaignactivitycontact, returned as n_comlist_campaignactivitycontact.
        /// </summary>
        public virtual n_comlist_campaignactivitycontact getcampaignactivitycontactlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_campaignactivitycontact toReturn = 
				new n_comlist_campaignactivitycontact(((c__n_com_objectfactory)(this.__nvo__)).getcampaignactivitycontactlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_probtypematrix; no single-item probtypematrix getter exists in this
        /// class.
        /// </summary>
        public virtual n_comlist_probtypematrix getprobtypematrixlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_probtypematrix toReturn = 
				new n_comlist_probtypematrix(((c__n_com_objectfactory)(this.__nvo__)).getprobtypematrixlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The method name reads contactesessions, while the wrapper type is
        /// n_comdata_contact_e_sessions, with extra underscores.
        /// </summary>
        public virtual n_comdata_contact_e_sessions getcontactesessions ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contact_e_sessions toReturn = 
				new n_comdata_contact_e_sessions(((c__n_com_objectfactory)(this.__nvo__)).getcontactesessions());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_com_currencyvalue, one of several n_com-prefixed helper wrappers grouped here.
        /// </summary>
        public virtual n_com_currencyvalue getcurrencyvalue ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_com_currencyvalue toReturn = 
				new n_com_currencyvalue(((c__n_com_objectfactory)(this.__nvo__)).getcurrencyvalue());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_com_proditemquantity from the inner getproditemquantity.
        /// </summary>
        public virtual n_com_proditemquantity getproditemquantity ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_com_proditemquantity toReturn = 
				new n_com_proditemquantity(((c__n_com_objectfactory)(this.__nvo__)).getproditemquantity());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_com_accsysdisctype; the name is used as it stands.
        /// </summary>
        public virtual n_com_accsysdisctype getaccsysdisctype ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_com_accsysdisctype toReturn = 
				new n_com_accsysdisctype(((c__n_com_objectfactory)(this.__nvo__)).getaccsysdisctype());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_com_system from the inner getsystem.
        /// </summary>
        public virtual n_com_system getsystem ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_com_system toReturn = 
				new n_com_system(((c__n_com_objectfactory)(this.__nvo__)).getsystem());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcustom result in n_comdata_custom; there is no list form for it here.
        /// </summary>
        public virtual n_comdata_custom getcustom ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_custom toReturn = 
				new n_comdata_custom(((c__n_com_objectfactory)(this.__nvo__)).getcustom());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_contract, with getcontractlist and getcontractxtra as its list and extra
        /// companions.
        /// </summary>
        public virtual n_comdata_contract getcontract ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contract toReturn = 
				new n_comdata_contract(((c__n_com_objectfactory)(this.__nvo__)).getcontract());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_contract, the list counterpart of getcontract.
        /// </summary>
        public virtual n_comlist_contract getcontractlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_contract toReturn = 
				new n_comlist_contract(((c__n_com_objectfactory)(this.__nvo__)).getcontractlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_contract_xtra, paired with getcontract.
        /// </summary>
        public virtual n_comdata_contract_xtra getcontractxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contract_xtra toReturn = 
				new n_comdata_contract_xtra(((c__n_com_objectfactory)(this.__nvo__)).getcontractxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_contractschedule, the list form of getcontractschedule.
        /// </summary>
        public virtual n_comlist_contractschedule getcontractschedulelist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_contractschedule toReturn = 
				new n_comlist_contractschedule(((c__n_com_objectfactory)(this.__nvo__)).getcontractschedulelist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcontractschedule result as n_comdata_contractschedule.
        /// </summary>
        public virtual n_comdata_contractschedule getcontractschedule ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contractschedule toReturn = 
				new n_comdata_contractschedule(((c__n_com_objectfactory)(this.__nvo__)).getcontractschedule());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_contractschedule_xtra, the extra-data companion of
        /// getcontractschedule.
        /// </summary>
        public virtual n_comdata_contractschedule_xtra getcontractschedulextra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contractschedule_xtra toReturn = 
				new n_comdata_contractschedule_xtra(((c__n_com_objectfactory)(this.__nvo__)).getcontractschedulextra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Detail counterpart of getreportdefsadmin, wrapped in the admindata family as
        /// n_comadmindata_reportdefs.
        /// </summary>
        public virtual n_comadmindata_reportdefs getreportdefsadmindetail ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comadmindata_reportdefs toReturn = 
				new n_comadmindata_reportdefs(((c__n_com_objectfactory)(this.__nvo__)).getreportdefsadmindetail());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_integrationschedule; the run record has its own getter next.
        /// </summary>
        public virtual n_comdata_integrationschedule getintegrationschedule ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_integrationschedule toReturn = 
				new n_comdata_integrationschedule(((c__n_com_objectfactory)(this.__nvo__)).getintegrationschedule());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_integrationschedulerun from the inner getintegrationschedulerun.
        /// </summary>
        public virtual n_comdata_integrationschedulerun getintegrationschedulerun ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_integrationschedulerun toReturn = 
				new n_comdata_integrationschedulerun(((c__n_com_objectfactory)(this.__nvo__)).getintegrationschedulerun());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives the single n_comdata_user; getuserlist is its list counterpart.
        /// </summary>
        public virtual n_comdata_user getuser ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_user toReturn = 
				new n_comdata_user(((c__n_com_objectfactory)(this.__nvo__)).getuser());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_pledger, the list form of getpledger.
        /// </summary>
        public virtual n_comlist_pledger getpledgerlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_pledger toReturn = 
				new n_comlist_pledger(((c__n_com_objectfactory)(this.__nvo__)).getpledgerlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getpledger result as n_comdata_pledger.
        /// </summary>
        public virtual n_comdata_pledger getpledger ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_pledger toReturn = 
				new n_comdata_pledger(((c__n_com_objectfactory)(this.__nvo__)).getpledger());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_notepad from the inner getnotepad.
        /// </summary>
        public virtual n_comdata_notepad getnotepad ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_notepad toReturn = 
				new n_comdata_notepad(((c__n_com_objectfactory)(this.__nvo__)).getnotepad());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_notepad, the list counterpart of getnotepad.
        /// </summary>
        public virtual n_comlist_notepad getnotepadlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_notepad toReturn = 
				new n_comlist_notepad(((c__n_com_objectfactory)(this.__nvo__)).getnotepadlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The wrapper type is spelled n_comdataa_divproditemgroup, with a double a, while its list
        /// partner is n_comlist_divproditemgroup.
        /// </summary>
        public virtual n_comdataa_divproditemgroup getdivproditemgroup ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdataa_divproditemgroup toReturn = 
				new n_comdataa_divproditemgroup(((c__n_com_objectfactory)(this.__nvo__)).getdivproditemgroup());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_divproditemgroup, the list form of getdivproditemgroup.
        /// </summary>
        public virtual n_comlist_divproditemgroup getdivproditemgrouplist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_divproditemgroup toReturn = 
				new n_comlist_divproditemgroup(((c__n_com_objectfactory)(this.__nvo__)).getdivproditemgrouplist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_divproditemgrouping; the single grouping comes from
        /// getdivproditemgrouping.
        /// </summary>
        public virtual n_comlist_divproditemgrouping getdivproditemgroupinglist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_divproditemgrouping toReturn = 
				new n_comlist_divproditemgrouping(((c__n_com_objectfactory)(this.__nvo__)).getdivproditemgroupinglist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_proditemgroup; it is distinct from the div-prefixed group getter above.
        /// </summary>
        public virtual n_comdata_proditemgroup getproditemgroup ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_proditemgroup toReturn = 
				new n_comdata_proditemgroup(((c__n_com_objectfactory)(this.__nvo__)).getproditemgroup());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getdivproditemgrouping result as n_comdata_divproditemgrouping.
        /// </summary>
        public virtual n_comdata_divproditemgrouping getdivproditemgrouping ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_divproditemgrouping toReturn = 
				new n_comdata_divproditemgrouping(((c__n_com_objectfactory)(this.__nvo__)).getdivproditemgrouping());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_proditemgrouping, without the div prefix.
        /// </summary>
        public virtual n_comdata_proditemgrouping getproditemgrouping ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_proditemgrouping toReturn = 
				new n_comdata_proditemgrouping(((c__n_com_objectfactory)(this.__nvo__)).getproditemgrouping());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_proditemgrouping, paired with getproditemgrouping.
        /// </summary>
        public virtual n_comlist_proditemgrouping getproditemgroupinglist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_proditemgrouping toReturn = 
				new n_comlist_proditemgrouping(((c__n_com_objectfactory)(this.__nvo__)).getproditemgroupinglist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_proditemgroup, paired with getproditemgroup.
        /// </summary>
        public virtual n_comlist_proditemgroup getproditemgrouplist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_proditemgroup toReturn = 
				new n_comlist_proditemgroup(((c__n_com_objectfactory)(this.__nvo__)).getproditemgrouplist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The only result wrapped in an nv-prefixed type, nv_compression; the session bracketing
        /// is the same as in the other getters.
        /// </summary>
        public virtual nv_compression getcompression ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            nv_compression toReturn = 
				new nv_compression(((c__n_com_objectfactory)(this.__nvo__)).getcompression());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_job, with getjoblist and getjobxtra as its list and extra companions.
        /// </summary>
        public virtual n_comdata_job getjob ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_job toReturn = 
				new n_comdata_job(((c__n_com_objectfactory)(this.__nvo__)).getjob());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_job, the list counterpart of getjob.
        /// </summary>
        public virtual n_comlist_job getjoblist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_job toReturn = 
				new n_comlist_job(((c__n_com_objectfactory)(this.__nvo__)).getjoblist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comdata_job_xtra from the inner getjobxtra.
        /// </summary>
        public virtual n_comdata_job_xtra getjobxtra ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_job_xtra toReturn = 
				new n_comdata_job_xtra(((c__n_com_objectfactory)(this.__nvo__)).getjobxtra());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Wraps the inner getcontactauthorisation result in n_comdata_contactauthorisation; the
        /// list form is near the end.
        /// </summary>
        public virtual n_comdata_contactauthorisation getcontactauthorisation ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contactauthorisation toReturn = 
				new n_comdata_contactauthorisation(((c__n_com_objectfactory)(this.__nvo__)).getcontactauthorisation());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_contactspendlimit; getcontactspendlimitlist returns its list form.
        /// </summary>
        public virtual n_comdata_contactspendlimit getcontactspendlimit ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_contactspendlimit toReturn = 
				new n_comdata_contactspendlimit(((c__n_com_objectfactory)(this.__nvo__)).getcontactspendlimit());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// The method name is singular, while the wrapper type n_comdata_deliverylocations is
        /// plural.
        /// </summary>
        public virtual n_comdata_deliverylocations getdeliverylocation ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_deliverylocations toReturn = 
				new n_comdata_deliverylocations(((c__n_com_objectfactory)(this.__nvo__)).getdeliverylocation());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_divcostcentre; getdivcostcentrelist returns the list form.
        /// </summary>
        public virtual n_comdata_divcostcentre getdivcostcentre ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_divcostcentre toReturn = 
				new n_comdata_divcostcentre(((c__n_com_objectfactory)(this.__nvo__)).getdivcostcentre());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Gives n_comdata_divisionbudget from the inner getdivisionbudget.
        /// </summary>
        public virtual n_comdata_divisionbudget getdivisionbudget ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comdata_divisionbudget toReturn = 
				new n_comdata_divisionbudget(((c__n_com_objectfactory)(this.__nvo__)).getdivisionbudget());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_divisionbudget, the list form of getdivisionbudget.
        /// </summary>
        public virtual n_comlist_divisionbudget getdivisionbudgetlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_divisionbudget toReturn = 
				new n_comlist_divisionbudget(((c__n_com_objectfactory)(this.__nvo__)).getdivisionbudgetlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_divcostcentre, paired with getdivcostcentre.
        /// </summary>
        public virtual n_comlist_divcostcentre getdivcostcentrelist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_divcostcentre toReturn = 
				new n_comlist_divcostcentre(((c__n_com_objectfactory)(this.__nvo__)).getdivcostcentrelist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_contactauthorisation, paired with getcontactauthorisation.
        /// </summary>
        public virtual n_comlist_contactauthorisation getcontactauthorisationlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_contactauthorisation toReturn = 
				new n_comlist_contactauthorisation(((c__n_com_objectfactory)(this.__nvo__)).getcontactauthorisationlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Returns n_comlist_contactspendlimit, paired with getcontactspendlimit.
        /// </summary>
        public virtual n_comlist_contactspendlimit getcontactspendlimitlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_contactspendlimit toReturn = 
				new n_comlist_contactspendlimit(((c__n_com_objectfactory)(this.__nvo__)).getcontactspendlimitlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
        
        /// <summary>
        /// Last getter. It returns n_comlist_deliverylocations; both it and getdeliverylocation use
        /// the plural type name.
        /// </summary>
        public virtual n_comlist_deliverylocations getdeliverylocationlist ()
        {
            c__dotnetxmlapi.InitSession(((PBPowerObject)(this.__nvo__)).Session);
            n_comlist_deliverylocations toReturn = 
				new n_comlist_deliverylocations(((c__n_com_objectfactory)(this.__nvo__)).getdeliverylocationlist());
            c__dotnetxmlapi.RestoreOldSession();
            return toReturn;
        }
    
		#endregion 
		
	}
}
