/*
 * Hands out typed business objects, each built on request by the internal application's
 * getcomobject from a string type key and a numeric format. Every typed getter except
 * getappprofile and getcompression calls getobject, which passes both arguments on unchanged. The
 * getter then casts the generic c__n_comobj result to the concrete class it returns. One key with
 * different formats yields different classes. Across this class, format 1 goes with every list
 * class and a few single objects, 2 mostly with single data records, 3 with every _xtra class, and
 * 4 with three c__n_comadmin classes. No getter caches its result, and each call goes back to
 * getinternalapplication, so that application must be available first.
 */
using Sybase.PowerBuilder;

[Sybase.PowerBuilder.PBGroupAttribute("n_com_objectfactory", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 usr 2. full build\prospcom.pbl", null
, @"dotnetxmlapi")]
internal partial class c__n_com_objectfactory : c__n_comobj {
    /// <summary>
    /// Asks for key "contact_extranet" with format 1, although it returns a single c__n_comdata
    /// class where most such getters pass 2. The explicit cast throws InvalidCastException if
    /// getcomobject hands back any other class, while a null result passes through as null; every
    /// getter below behaves the same way.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactextranet", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contact_extranet getcontactextranet() {
        return (c__n_comdata_contact_extranet)getobject(new PBString("contact_extranet"), new PBInt(1));
    }

    /// <summary>
    /// Returns a newly created profile on each call instead of going through getobject and
    /// getcomobject.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getappprofile", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comobj_profile getappprofile() {
        c__n_comobj_profile appprofile__local = null;
        // Creation comes first because the local reference stays null until CreateInstance
        // returns, and the next line needs an object to call on.
        appprofile__local = (c__n_comobj_profile)CreateInstance(typeof(c__n_comobj_profile));
        // Hands the profile this factory's internal application, so it works against the same
        // application that getobject asks for objects. Without this line, nothing in this method
        // links the two.
        appprofile__local.setinternalapplication(getinternalapplication());
        return appprofile__local;
    }

    /// <summary>
    /// Every getter except getappprofile and getcompression comes through here. The key and format
    /// go unchanged to getcomobject on the internal application, which alone decides the class
    /// returned. The method is public virtual, and the getters call it on this, so an override in a
    /// descendant reroutes all of them at once.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getobject", new string[] { "string", "integer" }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comobj getobject(PBString objecttype, PBInt format) {
        // If getinternalapplication returns null, this call throws NullReferenceException, and so
        // does every getter built on it.
        return getinternalapplication().getcomobject(objecttype, format);
    }

    /// <summary>
    /// Key "addphone" with format 2 gives the single record. getaddphonelist passes the same key
    /// with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getaddphone", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_addphone getaddphone() {
        return (c__n_comdata_addphone)this.getobject(new PBString("addphone"), new PBInt(2));
    }

    /// <summary>
    /// Same "addphone" key as getaddphone, but with format 1, which yields the list class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getaddphonelist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_addphone getaddphonelist() {
        return (c__n_comlist_addphone)this.getobject(new PBString("addphone"), new PBInt(1));
    }

    /// <summary>
    /// For example, ("campaign", 2) here, ("campaign", 1) in getcampaignlist and ("campaign", 3) in
    /// getcampaignxtra reach getcomobject with one key and three formats, and come back as three
    /// different classes.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaign", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_campaign getcampaign() {
        return (c__n_comdata_campaign)this.getobject(new PBString("campaign"), new PBInt(2));
    }

    /// <summary>
    /// List form of "campaign". Only the format separates it from getcampaign.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_campaign getcampaignlist() {
        return (c__n_comlist_campaign)this.getobject(new PBString("campaign"), new PBInt(1));
    }

    /// <summary>
    /// Single address record, requested through key "address" and format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getaddress", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_address getaddress() {
        return (c__n_comdata_address)this.getobject(new PBString("address"), new PBInt(2));
    }

    /// <summary>
    /// Company record. The "company" key also serves getcompanylist with format 1 and
    /// getcompanyxtra with format 3.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcompany", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_company getcompany() {
        return (c__n_comdata_company)this.getobject(new PBString("company"), new PBInt(2));
    }

    /// <summary>
    /// Contact record with format 2. getcontactlist and getcontactxtra reuse the "contact" key with
    /// 1 and 3.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontact", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contact getcontact() {
        return (c__n_comdata_contact)this.getobject(new PBString("contact"), new PBInt(2));
    }

    /// <summary>
    /// Key "contactb2c" is distinct from "contact", so this class is requested apart from the
    /// contact getters.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactb2c", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contactb2c getcontactb2c() {
        return (c__n_comdata_contactb2c)this.getobject(new PBString("contactb2c"), new PBInt(2));
    }

    /// <summary>
    /// Division record. The "division" key serves three getters, told apart only by format 2, 1 or
    /// 3.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivision", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_division getdivision() {
        return (c__n_comdata_division)this.getobject(new PBString("division"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "division". The format, not the key, separates this call from getdivision, since
    /// both pass "division".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivisionxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_division_xtra getdivisionxtra() {
        return (c__n_comdata_division_xtra)this.getobject(new PBString("division"), new PBInt(3));
    }

    /// <summary>
    /// Lead record. It shares the "lead" key with getleadlist (format 1) and getleadxtra (format
    /// 3).
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getlead", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_lead getlead() {
        return (c__n_comdata_lead)this.getobject(new PBString("lead"), new PBInt(2));
    }

    /// <summary>
    /// The _xtra class for "lead", selected by format 3.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getleadxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_lead_xtra getleadxtra() {
        return (c__n_comdata_lead_xtra)this.getobject(new PBString("lead"), new PBInt(3));
    }

    /// <summary>
    /// Problem record. The "problem" key also feeds getproblemxtra and getproblemlist.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproblem", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_problem getproblem() {
        return (c__n_comdata_problem)this.getobject(new PBString("problem"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "problem", cast to the _xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproblemxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_problem_xtra getproblemxtra() {
        return (c__n_comdata_problem_xtra)this.getobject(new PBString("problem"), new PBInt(3));
    }

    /// <summary>
    /// Single product item via "proditem" and format 2. getproditemxtra uses the same key but casts
    /// to an _offline_xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditem", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_proditem getproditem() {
        return (c__n_comdata_proditem)this.getobject(new PBString("proditem"), new PBInt(2));
    }

    /// <summary>
    /// Quote record. getquotelist and getquotextra share the "quote" key with formats 1 and 3.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getquote", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_quote getquote() {
        return (c__n_comdata_quote)this.getobject(new PBString("quote"), new PBInt(2));
    }

    /// <summary>
    /// Key "quoteline" is separate from "quote", so quote lines are requested independently of the
    /// quote they belong to.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getquoteline", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_quoteline getquoteline() {
        return (c__n_comdata_quoteline)this.getobject(new PBString("quoteline"), new PBInt(2));
    }

    /// <summary>
    /// Company list: "company" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcompanylist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_company getcompanylist() {
        return (c__n_comlist_company)this.getobject(new PBString("company"), new PBInt(1));
    }

    /// <summary>
    /// Contact list: "contact" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_contact getcontactlist() {
        return (c__n_comlist_contact)this.getobject(new PBString("contact"), new PBInt(1));
    }

    /// <summary>
    /// Division list: "division" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivisionlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_division getdivisionlist() {
        return (c__n_comlist_division)this.getobject(new PBString("division"), new PBInt(1));
    }

    /// <summary>
    /// Lead list: "lead" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getleadlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_lead getleadlist() {
        return (c__n_comlist_lead)this.getobject(new PBString("lead"), new PBInt(1));
    }

    /// <summary>
    /// Problem list: "problem" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproblemlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_problem getproblemlist() {
        return (c__n_comlist_problem)this.getobject(new PBString("problem"), new PBInt(1));
    }

    /// <summary>
    /// Product item list: "proditem" with format 1, cast to c__n_comlist_proditem.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_proditem getproditemlist() {
        return (c__n_comlist_proditem)this.getobject(new PBString("proditem"), new PBInt(1));
    }

    /// <summary>
    /// Quote line list: "quoteline" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getquotelinelist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_quoteline getquotelinelist() {
        return (c__n_comlist_quoteline)this.getobject(new PBString("quoteline"), new PBInt(1));
    }

    /// <summary>
    /// Quote list: "quote" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getquotelist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_quote getquotelist() {
        return (c__n_comlist_quote)this.getobject(new PBString("quote"), new PBInt(1));
    }

    /// <summary>
    /// The method name has no "list" in it, yet it requests "report" with format 1 and casts to the
    /// list class c__n_comlist_report.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getreport", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_report getreport() {
        return (c__n_comlist_report)this.getobject(new PBString("report"), new PBInt(1));
    }

    /// <summary>
    /// Here the key itself ends in "list", unlike other list getters, whose keys match their
    /// single-record siblings. getcomobject receives "sqlsyntaxlist" exactly as written, so
    /// changing the string changes the key it sees.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getsqlsyntaxlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_sqlsyntax getsqlsyntaxlist() {
        return (c__n_comlist_sqlsyntax)this.getobject(new PBString("sqlsyntaxlist"), new PBInt(1));
    }

    /// <summary>
    /// Campaign activity record. "campaignactivity" is a key of its own, separate from "campaign"
    /// and from "campaignactivitycontact".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignactivity", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_campaignactivity getcampaignactivity() {
        return (c__n_comdata_campaignactivity)this.getobject(new PBString("campaignactivity"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "campaignactivity", cast to the _xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignactivityxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_campaignactivity_xtra getcampaignactivityxtra() {
        return (c__n_comdata_campaignactivity_xtra)this.getobject(new PBString("campaignactivity"), new PBInt(3));
    }

    /// <summary>
    /// Format 1 of "campaignactivity", cast to the list class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignactivitylist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_campaignactivity getcampaignactivitylist() {
        return (c__n_comlist_campaignactivity)this.getobject(new PBString("campaignactivity"), new PBInt(1));
    }

    /// <summary>
    /// Format 3 of "company", cast to the _xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcompanyxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_company_xtra getcompanyxtra() {
        return (c__n_comdata_company_xtra)this.getobject(new PBString("company"), new PBInt(3));
    }

    /// <summary>
    /// Format 3 of "contact", cast to the _xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contact_xtra getcontactxtra() {
        return (c__n_comdata_contact_xtra)this.getobject(new PBString("contact"), new PBInt(3));
    }

    /// <summary>
    /// Document record via "document" and format 2. The document blob is requested separately
    /// through getdocumentblob under its own key.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdocument", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_document getdocument() {
        return (c__n_comdata_document)this.getobject(new PBString("document"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "document".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdocumentxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_document_xtra getdocumentxtra() {
        return (c__n_comdata_document_xtra)this.getobject(new PBString("document"), new PBInt(3));
    }

    /// <summary>
    /// Format 1 of "document".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdocumentlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_document getdocumentlist() {
        return (c__n_comlist_document)this.getobject(new PBString("document"), new PBInt(1));
    }

    /// <summary>
    /// Inventory record: "inventory" with format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getinventory", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_inventory getinventory() {
        return (c__n_comdata_inventory)this.getobject(new PBString("inventory"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "inventory".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getinventoryxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_inventory_xtra getinventoryxtra() {
        return (c__n_comdata_inventory_xtra)this.getobject(new PBString("inventory"), new PBInt(3));
    }

    /// <summary>
    /// Format 1 of "inventory".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getinventorylist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_inventory getinventorylist() {
        return (c__n_comlist_inventory)this.getobject(new PBString("inventory"), new PBInt(1));
    }

    /// <summary>
    /// The method name spells out "leadactionlog", but the key passed is the short form "lactnlog",
    /// shared with getleadactionloglist.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getleadactionlog", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_lactnlog getleadactionlog() {
        return (c__n_comdata_lactnlog)this.getobject(new PBString("lactnlog"), new PBInt(2));
    }

    /// <summary>
    /// Mail merge record: "mailmerge" with format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getmailmerge", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_mailmerge getmailmerge() {
        return (c__n_comdata_mailmerge)this.getobject(new PBString("mailmerge"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "mailmerge".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getmailmergextra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_mailmerge_xtra getmailmergextra() {
        return (c__n_comdata_mailmerge_xtra)this.getobject(new PBString("mailmerge"), new PBInt(3));
    }

    /// <summary>
    /// Format 1 of "mailmerge".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getmailmergelist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_mailmerge getmailmergelist() {
        return (c__n_comlist_mailmerge)this.getobject(new PBString("mailmerge"), new PBInt(1));
    }

    /// <summary>
    /// Key "pactnlog", as in getproblemactionloglist, with format 2 for a single entry.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproblemactionlog", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_pactnlog getproblemactionlog() {
        return (c__n_comdata_pactnlog)this.getobject(new PBString("pactnlog"), new PBInt(2));
    }

    /// <summary>
    /// The returned class carries an _offline suffix that neither the method name nor the key
    /// "prodcatg" has. Format 2 selects the single record.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getprodcatg", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_prodcatg_offline getprodcatg() {
        return (c__n_comdata_prodcatg_offline)this.getobject(new PBString("prodcatg"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "prodcatg", cast to the _offline_xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getprodcatgxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_prodcatg_offline_xtra getprodcatgxtra() {
        return (c__n_comdata_prodcatg_offline_xtra)this.getobject(new PBString("prodcatg"), new PBInt(3));
    }

    /// <summary>
    /// Format 1 of "prodcatg", cast to the _offline list class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getprodcatglist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_prodcatg_offline getprodcatglist() {
        return (c__n_comlist_prodcatg_offline)this.getobject(new PBString("prodcatg"), new PBInt(1));
    }

    /// <summary>
    /// Format 3 of "proditem". Unlike getproditem and getproditemlist, the target class has
    /// _offline in its name.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_proditem_offline_xtra getproditemxtra() {
        return (c__n_comdata_proditem_offline_xtra)this.getobject(new PBString("proditem"), new PBInt(3));
    }

    /// <summary>
    /// Format 3 of "quote".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getquotextra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_quote_xtra getquotextra() {
        return (c__n_comdata_quote_xtra)this.getobject(new PBString("quote"), new PBInt(3));
    }

    /// <summary>
    /// Format 3 of "quoteline".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getquotelinextra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_quoteline_xtra getquotelinextra() {
        return (c__n_comdata_quoteline_xtra)this.getobject(new PBString("quoteline"), new PBInt(3));
    }

    /// <summary>
    /// Relationship record: "relationship" with format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getrelationship", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_relationship getrelationship() {
        return (c__n_comdata_relationship)this.getobject(new PBString("relationship"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "sledger", the list.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getsledgerlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_sledger getsledgerlist() {
        return (c__n_comlist_sledger)this.getobject(new PBString("sledger"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "sledger", the single record.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getsledger", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_sledger getsledger() {
        return (c__n_comdata_sledger)this.getobject(new PBString("sledger"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "sledger", cast to an _offline_xtra class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getsledgerxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_sledger_offline_xtra getsledgerxtra() {
        return (c__n_comdata_sledger_offline_xtra)this.getobject(new PBString("sledger"), new PBInt(3));
    }

    /// <summary>
    /// Error objects come through the same getcomobject path as data records, with key "error" and
    /// format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("geterror", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comerror geterror() {
        return (c__n_comerror)this.getobject(new PBString("error"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "stockbywarehouse".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getstockbywarehouselist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_stockbywarehouse getstockbywarehouselist() {
        return (c__n_comlist_stockbywarehouse)this.getobject(new PBString("stockbywarehouse"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "stockbywarehouse".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getstockbywarehouse", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_stockbywarehouse getstockbywarehouse() {
        return (c__n_comdata_stockbywarehouse)this.getobject(new PBString("stockbywarehouse"), new PBInt(2));
    }

    /// <summary>
    /// User list. getuser passes "user" with format 2 instead.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getuserlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_user getuserlist() {
        return (c__n_comlist_user)this.getobject(new PBString("user"), new PBInt(1));
    }

    /// <summary>
    /// Problem action log list: "pactnlog" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproblemactionloglist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_pactnlog getproblemactionloglist() {
        return (c__n_comlist_pactnlog)this.getobject(new PBString("pactnlog"), new PBInt(1));
    }

    /// <summary>
    /// Lead action log list: "lactnlog" with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getleadactionloglist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_lactnlog getleadactionloglist() {
        return (c__n_comlist_lactnlog)this.getobject(new PBString("lactnlog"), new PBInt(1));
    }

    /// <summary>
    /// One of three getters that pass format 4. Each of the three casts to a c__n_comadmin class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcustomiseradmin", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comadmin_customiser getcustomiseradmin() {
        return (c__n_comadmin_customiser)this.getobject(new PBString("customiser"), new PBInt(4));
    }

    /// <summary>
    /// This returns an admin data class, yet it passes format 2, as the data record getters do, not
    /// the 4 used by the c__n_comadmin getters.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getxmlapioptionsadmin", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comadmindata_xmlapioptions getxmlapioptionsadmin() {
        return (c__n_comadmindata_xmlapioptions)this.getobject(new PBString("xmlapioptions"), new PBInt(2));
    }

    /// <summary>
    /// Key "systemoptions" with format 4. It is a different key from the "system" used by
    /// getsystem.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getsystemoptionsadmin", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comadmin_options getsystemoptionsadmin() {
        return (c__n_comadmin_options)this.getobject(new PBString("systemoptions"), new PBInt(4));
    }

    /// <summary>
    /// "reportdefs" with format 4. getreportdefsadmindetail passes the same key with 2 and gets a
    /// c__n_comadmindata class back.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getreportdefsadmin", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comadmin_reportdefs getreportdefsadmin() {
        return (c__n_comadmin_reportdefs)this.getobject(new PBString("reportdefs"), new PBInt(4));
    }

    /// <summary>
    /// Single record via "problemproduct" and format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproblemproduct", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_problemproduct getproblemproduct() {
        return (c__n_comdata_problemproduct)this.getobject(new PBString("problemproduct"), new PBInt(2));
    }

    /// <summary>
    /// Single record via "campaignactivitycontact" and format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignactivitycontact", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_campaignactivitycontact getcampaignactivitycontact() {
        return (c__n_comdata_campaignactivitycontact)this.getobject(new PBString("campaignactivitycontact"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "campaign", the _xtra sibling of getcampaign and getcampaignlist.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_campaign_xtra getcampaignxtra() {
        return (c__n_comdata_campaign_xtra)this.getobject(new PBString("campaign"), new PBInt(3));
    }

    /// <summary>
    /// Returns a single session object, yet passes format 1, which elsewhere in this class goes
    /// mostly with lists.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcmssession", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_com_cmssession getcmssession() {
        return (c__n_com_cmssession)this.getobject(new PBString("cmssession"), new PBInt(1));
    }

    /// <summary>
    /// Event messages come from key "eventmessage" with format 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("geteventmessage", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comeventmessage geteventmessage() {
        return (c__n_comeventmessage)this.getobject(new PBString("eventmessage"), new PBInt(2));
    }

    /// <summary>
    /// "documentblob" with format 2 is cast to a c__n_comobj subclass rather than a c__n_comdata
    /// class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdocumentblob", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comobj_documentblob getdocumentblob() {
        return (c__n_comobj_documentblob)this.getobject(new PBString("documentblob"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "campaignactivitycontact", the list counterpart of getcampaignactivitycontact.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcampaignactivitycontactlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_campaignactivitycontact getcampaignactivitycontactlist() {
        return (c__n_comlist_campaignactivitycontact)this.getobject(new PBString("campaignactivitycontact"), new PBInt(1));
    }

    /// <summary>
    /// List of "probtypematrix" entries with format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getprobtypematrixlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_probtypematrix getprobtypematrixlist() {
        return (c__n_comlist_probtypematrix)this.getobject(new PBString("probtypematrix"), new PBInt(1));
    }

    /// <summary>
    /// Casts to a c__n_comdata class but passes format 1. The key "contact_e_sessions", underscores
    /// included, goes to getcomobject as written.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactesessions", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contact_e_sessions getcontactesessions() {
        return (c__n_comdata_contact_e_sessions)this.getobject(new PBString("contact_e_sessions"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 for "currencyvalue".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcurrencyvalue", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_com_currencyvalue getcurrencyvalue() {
        return (c__n_com_currencyvalue)this.getobject(new PBString("currencyvalue"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 for "proditemquantity", a key apart from "proditem".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemquantity", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_com_proditemquantity getproditemquantity() {
        return (c__n_com_proditemquantity)this.getobject(new PBString("proditemquantity"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 for "accsysdisctype".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getaccsysdisctype", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_com_accsysdisctype getaccsysdisctype() {
        return (c__n_com_accsysdisctype)this.getobject(new PBString("accsysdisctype"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 for "system".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getsystem", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_com_system getsystem() {
        return (c__n_com_system)this.getobject(new PBString("system"), new PBInt(1));
    }

    /// <summary>
    /// A c__n_comdata class requested with format 1 rather than 2.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcustom", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_custom getcustom() {
        return (c__n_comdata_custom)this.getobject(new PBString("custom"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "contract".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontract", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contract getcontract() {
        return (c__n_comdata_contract)this.getobject(new PBString("contract"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "contract".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontractlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_contract getcontractlist() {
        return (c__n_comlist_contract)this.getobject(new PBString("contract"), new PBInt(1));
    }

    /// <summary>
    /// Format 3 of "contract".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontractxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contract_xtra getcontractxtra() {
        return (c__n_comdata_contract_xtra)this.getobject(new PBString("contract"), new PBInt(3));
    }

    /// <summary>
    /// Format 1 of "contractschedule", a key separate from "contract".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontractschedulelist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_contractschedule getcontractschedulelist() {
        return (c__n_comlist_contractschedule)this.getobject(new PBString("contractschedule"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "contractschedule".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontractschedule", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contractschedule getcontractschedule() {
        return (c__n_comdata_contractschedule)this.getobject(new PBString("contractschedule"), new PBInt(2));
    }

    /// <summary>
    /// Format 3 of "contractschedule".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontractschedulextra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contractschedule_xtra getcontractschedulextra() {
        return (c__n_comdata_contractschedule_xtra)this.getobject(new PBString("contractschedule"), new PBInt(3));
    }

    /// <summary>
    /// Format 2 of "reportdefs". getreportdefsadmin passes format 4 with the same key.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getreportdefsadmindetail", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comadmindata_reportdefs getreportdefsadmindetail() {
        return (c__n_comadmindata_reportdefs)this.getobject(new PBString("reportdefs"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "integrationschedule".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getintegrationschedule", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_integrationschedule getintegrationschedule() {
        return (c__n_comdata_integrationschedule)this.getobject(new PBString("integrationschedule"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "integrationschedulerun", a key of its own rather than another format of
    /// "integrationschedule".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getintegrationschedulerun", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_integrationschedulerun getintegrationschedulerun() {
        return (c__n_comdata_integrationschedulerun)this.getobject(new PBString("integrationschedulerun"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "user", the single record behind getuserlist.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getuser", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_user getuser() {
        return (c__n_comdata_user)this.getobject(new PBString("user"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "pledger".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getpledgerlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_pledger getpledgerlist() {
        return (c__n_comlist_pledger)this.getobject(new PBString("pledger"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "pledger".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getpledger", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_pledger getpledger() {
        return (c__n_comdata_pledger)this.getobject(new PBString("pledger"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "notepad".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getnotepad", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_notepad getnotepad() {
        return (c__n_comdata_notepad)this.getobject(new PBString("notepad"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "notepad".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getnotepadlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_notepad getnotepadlist() {
        return (c__n_comlist_notepad)this.getobject(new PBString("notepad"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "divproditemgroup".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivproditemgroup", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_divproditemgroup getdivproditemgroup() {
        return (c__n_comdata_divproditemgroup)this.getobject(new PBString("divproditemgroup"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "divproditemgroup".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivproditemgrouplist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_divproditemgroup getdivproditemgrouplist() {
        return (c__n_comlist_divproditemgroup)this.getobject(new PBString("divproditemgroup"), new PBInt(1));
    }

    /// <summary>
    /// "divproditemgrouping" differs from "divproditemgroup" only by its ending, yet each is a key
    /// of its own. This one passes format 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivproditemgroupinglist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_divproditemgrouping getdivproditemgroupinglist() {
        return (c__n_comlist_divproditemgrouping)this.getobject(new PBString("divproditemgrouping"), new PBInt(1));
    }

    /// <summary>
    /// Format 2 of "proditemgroup".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemgroup", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_proditemgroup getproditemgroup() {
        return (c__n_comdata_proditemgroup)this.getobject(new PBString("proditemgroup"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "divproditemgrouping".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivproditemgrouping", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_divproditemgrouping getdivproditemgrouping() {
        return (c__n_comdata_divproditemgrouping)this.getobject(new PBString("divproditemgrouping"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "proditemgrouping".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemgrouping", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_proditemgrouping getproditemgrouping() {
        return (c__n_comdata_proditemgrouping)this.getobject(new PBString("proditemgrouping"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "proditemgrouping".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemgroupinglist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_proditemgrouping getproditemgroupinglist() {
        return (c__n_comlist_proditemgrouping)this.getobject(new PBString("proditemgrouping"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 of "proditemgroup".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getproditemgrouplist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_proditemgroup getproditemgrouplist() {
        return (c__n_comlist_proditemgroup)this.getobject(new PBString("proditemgroup"), new PBInt(1));
    }

    /// <summary>
    /// Like getappprofile, this bypasses getcomobject and creates a new object on each call. Unlike
    /// getappprofile, it gives the new object no internal application.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcompression", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__nv_compression getcompression() {
        c__nv_compression compression__local = null;
        compression__local = (c__nv_compression)CreateInstance(typeof(c__nv_compression));
        return compression__local;
    }

    /// <summary>
    /// Format 2 of "job".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getjob", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_job getjob() {
        return (c__n_comdata_job)this.getobject(new PBString("job"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "job".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getjoblist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_job getjoblist() {
        return (c__n_comlist_job)this.getobject(new PBString("job"), new PBInt(1));
    }

    /// <summary>
    /// Format 3 of "job".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getjobxtra", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_job_xtra getjobxtra() {
        return (c__n_comdata_job_xtra)this.getobject(new PBString("job"), new PBInt(3));
    }

    /// <summary>
    /// Format 2 of "contactauthorisation".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactauthorisation", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contactauthorisation getcontactauthorisation() {
        return (c__n_comdata_contactauthorisation)this.getobject(new PBString("contactauthorisation"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "contactspendlimit".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactspendlimit", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_contactspendlimit getcontactspendlimit() {
        return (c__n_comdata_contactspendlimit)this.getobject(new PBString("contactspendlimit"), new PBInt(2));
    }

    /// <summary>
    /// The key is singular, "deliverylocation", while the returned class name ends in "locations".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdeliverylocation", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_deliverylocations getdeliverylocation() {
        return (c__n_comdata_deliverylocations)this.getobject(new PBString("deliverylocation"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "divcostcentre".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivcostcentre", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_divcostcentre getdivcostcentre() {
        return (c__n_comdata_divcostcentre)this.getobject(new PBString("divcostcentre"), new PBInt(2));
    }

    /// <summary>
    /// Format 2 of "divisionbudget".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivisionbudget", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comdata_divisionbudget getdivisionbudget() {
        return (c__n_comdata_divisionbudget)this.getobject(new PBString("divisionbudget"), new PBInt(2));
    }

    /// <summary>
    /// Format 1 of "divisionbudget".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivisionbudgetlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_divisionbudget getdivisionbudgetlist() {
        return (c__n_comlist_divisionbudget)this.getobject(new PBString("divisionbudget"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 of "divcostcentre".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdivcostcentrelist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_divcostcentre getdivcostcentrelist() {
        return (c__n_comlist_divcostcentre)this.getobject(new PBString("divcostcentre"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 of "contactauthorisation".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactauthorisationlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_contactauthorisation getcontactauthorisationlist() {
        return (c__n_comlist_contactauthorisation)this.getobject(new PBString("contactauthorisation"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 of "contactspendlimit".
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getcontactspendlimitlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_contactspendlimit getcontactspendlimitlist() {
        return (c__n_comlist_contactspendlimit)this.getobject(new PBString("contactspendlimit"), new PBInt(1));
    }

    /// <summary>
    /// Format 1 of "deliverylocation", cast to the plural-named list class.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute("getdeliverylocationlist", new string[] { }, PBModifier.Public, PBFunctionType.Function)]
    public virtual c__n_comlist_deliverylocations getdeliverylocationlist() {
        return (c__n_comlist_deliverylocations)this.getobject(new PBString("deliverylocation"), new PBInt(1));
    }

    [PBEvent("create")]
    public override void create() {
        // Adds nothing of its own. It only chains to the base create handler, so inherited setup
        // still runs.
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy() {
        // Chains to the base destroy handler with no cleanup of its own.
        base.destroy();
    }

    public c__n_com_objectfactory() {
        // Runs _init as soon as the object is built. The conversion operator below relies on this,
        // because it creates a factory with new before filling it.
        this._init();
    }

    /// <summary>
    /// Lets a PowerBuilder any value be converted to this factory in one of two ways, chosen by the
    /// runtime type of v.Value.
    /// </summary>
    public static explicit operator c__n_com_objectfactory(Sybase.PowerBuilder.PBAny v) {
        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray)
        {
            Sybase.PowerBuilder.PBUnboundedAnyArray a = (Sybase.PowerBuilder.PBUnboundedAnyArray) v.Value;
            // An unbounded any array is not cast. Instead, a new factory is built and loaded from
            // the array's contents.
            c__n_com_objectfactory n = new c__n_com_objectfactory();
            // A result above zero from FromUnboundedAnyArray counts as success. Zero or a negative
            // result discards the new factory, and the operator returns null instead of throwing.
            if (n.FromUnboundedAnyArray(a) > 0)
            {
                return n;
            }

            return null;
        }
        else	
        {
            // Any other wrapped value is cast directly: a null Value yields null, and a value of
            // an unrelated class throws InvalidCastException.
            return (c__n_com_objectfactory) v.Value;
        }
    }
}
