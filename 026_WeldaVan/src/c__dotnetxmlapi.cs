/*
 * Sets up the PowerBuilder application object for the dotnetxmlapi libraries, and the static code
 * that moves .NET callers into and out of its runtime session. On the instance side, create()
 * builds and destroy() releases five Global runtime variables (sqlca, sqlda, sqlsa, error,
 * message). There is also one typed slot per application class, and InitUnInitedVariables fills
 * ten of those slots. On the static side, the class keeps one created PBSession and two snapshots
 * of three process-wide runtime settings: the values in force before the first setup and the
 * values in force after it. InitAssembly creates the session on first use and later switches to it
 * through InitSession. RestoreOldSession puts the earlier session and settings back, so each entry
 * call should be paired with one RestoreOldSession before the next entry.
 */
using System;
using System.Windows.Forms;

[global::Sybase.PowerBuilder.PBFieldInfoCollection(new System.Object[] {
"AppName", 
"dotnetxmlapi", 
typeof(global::Sybase.PowerBuilder.PBString)})]
[global::Sybase.PowerBuilder.PBGroup("dotnetxmlapi", global::Sybase.PowerBuilder.PBGroupType.Application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\dotnetxmlapi.pbl", null, 
"dotnetxmlapi")]
internal partial class c__dotnetxmlapi : global::Sybase.PowerBuilder.PBApplication
{
	// Global-kind variable registered under the application's own group, unlike the Reference
	// slots below, whose group is their own class name. Its class, c__n_tr, is also the type of
	// the n_tr slot, but the two are separate fields and create() builds an object only for this
	// one. destroy() releases it first.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Global, "sqlca", null, "dotnetxmlapi", "", "", 
	null, null, "sqlca")]
	public c__n_tr sqlca;

	// Global-kind dynamic description area. create() builds it right after sqlca with an empty
	// argument array, and destroy() releases it second. Unlike error and message, it has no
	// property wrapper in this class, so code reaches it only through this field.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Global, "sqlda", null, "dotnetxmlapi", "", "", 
	null, null, "sqlda")]
	public global::Sybase.PowerBuilder.PBDynamicDescriptionArea sqlda;

	// Global-kind dynamic staging area, built after sqlda in create() and released third in
	// destroy(). The two methods do not use the same order (message is built first but released
	// last), so a new Global variable needs its own line in both methods to be both created and
	// released.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Global, "sqlsa", null, "dotnetxmlapi", "", "", 
	null, null, "sqlsa")]
	public global::Sybase.PowerBuilder.PBDynamicStagingArea sqlsa;

	// Backing store for the Error override below; the attribute registers it as the Global named
	// error. Anything assigned through Error replaces this reference. destroy() then releases
	// whatever object the field holds at the moment it runs, which is not necessarily the one
	// create() built.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Global, "error", null, "dotnetxmlapi", "", "", 
	null, null, "error")]
	public global::Sybase.PowerBuilder.PBError error;

	// Backing store for the Message override. create() builds this first among the five Global
	// objects, and destroy() releases it last. Replacing it through Message affects destroy() the
	// same way as replacing error does.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Global, "message", null, "dotnetxmlapi", "", "", 
	null, null, "message")]
	public global::Sybase.PowerBuilder.PBMessage message;

	// Self-reference of the application object, registered as a Reference variable under its own
	// name. GetCurrentApplication fills it the first time it finds it null, so code that reads it
	// before any call to that method can find null. Hiding it from the debugger keeps the object
	// from being listed inside itself in variable views.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "dotnetxmlapi", null, "dotnetxmlapi", "", "", 
	null, null, "dotnetxmlapi")]
	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public c__dotnetxmlapi dotnetxmlapi;

	// Starts the run of Reference-kind slots, one per application class. In the attributes the
	// variable name and the group both equal the class name without its c__ prefix, and the C#
	// field carries that same name. Within this class only InitUnInitedVariables assigns any of
	// these slots, and only ten of them; this one and most others get no object here. A new slot
	// follows the same pattern, keeping the field name, variable name and group equal.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_proditemgroup", null, "n_comdata_proditemgroup", "", "", 
	null, null, "n_comdata_proditemgroup")]
	public c__n_comdata_proditemgroup n_comdata_proditemgroup;

	// The _xtra suffix pairs this slot with a base name elsewhere in the list, here
	// n_comdata_prodcatg_offline. They are distinct C# types with separate fields, so code that
	// needs both has to read two slots.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_prodcatg_offline_xtra", null, "n_comdata_prodcatg_offline_xtra", "", "", 
	null, null, "n_comdata_prodcatg_offline_xtra")]
	public c__n_comdata_prodcatg_offline_xtra n_comdata_prodcatg_offline_xtra;

	// The n_comdataobj family has plain, _detail, _update, _admin and _list slots spread through
	// this list. The n_internaldataobj family repeats those suffixes and adds _detail_xtra, so a
	// change to one family's set of classes shows up in the other's slot list only if it is made
	// there too.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdataobj_detail", null, "n_comdataobj_detail", "", "", 
	null, null, "n_comdataobj_detail")]
	public c__n_comdataobj_detail n_comdataobj_detail;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdataobj", null, "n_comdataobj", "", "", 
	null, null, "n_comdataobj")]
	public c__n_comdataobj n_comdataobj;

	// This list has no plain n_comdata_sledger_offline slot. The nearest names are
	// n_comdata_sledger, n_comlist_sledger and the n_intdata_sledger pair with its _xtra.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_sledger_offline_xtra", null, "n_comdata_sledger_offline_xtra", "", "", 
	null, null, "n_comdata_sledger_offline_xtra")]
	public c__n_comdata_sledger_offline_xtra n_comdata_sledger_offline_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_proditemgrouping", null, "n_comdata_proditemgrouping", "", "", 
	null, null, "n_comdata_proditemgrouping")]
	public c__n_comdata_proditemgrouping n_comdata_proditemgrouping;

	// Like the sledger slot above, this offline _xtra slot has no matching plain _offline slot.
	// prodcatg has both n_comdata_prodcatg_offline and its _xtra, plus an
	// n_comlist_prodcatg_offline slot.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_proditem_offline_xtra", null, "n_comdata_proditem_offline_xtra", "", "", 
	null, null, "n_comdata_proditem_offline_xtra")]
	public c__n_comdata_proditem_offline_xtra n_comdata_proditem_offline_xtra;

	// Spelled quoteline here, in n_comlist_quoteline and in both _xtra slots. n_intdata_quotelne
	// and n_intlist_quotelne use the shorter spelling, so a search by suffix has to try both
	// forms.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_quoteline", null, "n_comdata_quoteline", "", "", 
	null, null, "n_comdata_quoteline")]
	public c__n_comdata_quoteline n_comdata_quoteline;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_sledger", null, "n_comdata_sledger", "", "", 
	null, null, "n_comdata_sledger")]
	public c__n_comdata_sledger n_comdata_sledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_proditem", null, "n_comdata_proditem", "", "", 
	null, null, "n_comdata_proditem")]
	public c__n_comdata_proditem n_comdata_proditem;

	// stockbywarehouse appears in four families: n_comdata_, n_comlist_, n_intdata_ and
	// n_intlist_. Each is a distinct class with its own field, and filling one slot leaves the
	// other three as they were.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_stockbywarehouse", null, "n_comdata_stockbywarehouse", "", "", 
	null, null, "n_comdata_stockbywarehouse")]
	public c__n_comdata_stockbywarehouse n_comdata_stockbywarehouse;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_quoteline_xtra", null, "n_comdata_quoteline_xtra", "", "", 
	null, null, "n_comdata_quoteline_xtra")]
	public c__n_comdata_quoteline_xtra n_comdata_quoteline_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_quote", null, "n_comdata_quote", "", "", 
	null, null, "n_comdata_quote")]
	public c__n_comdata_quote n_comdata_quote;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_relationship", null, "n_comdata_relationship", "", "", 
	null, null, "n_comdata_relationship")]
	public c__n_comdata_relationship n_comdata_relationship;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_user", null, "n_comdata_user", "", "", 
	null, null, "n_comdata_user")]
	public c__n_comdata_user n_comdata_user;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_quote_xtra", null, "n_comdata_quote_xtra", "", "", 
	null, null, "n_comdata_quote_xtra")]
	public c__n_comdata_quote_xtra n_comdata_quote_xtra;

	// custom has only two slots in this list, this one and n_intdata_custom; neither list family
	// has a custom entry.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_custom", null, "n_comdata_custom", "", "", 
	null, null, "n_comdata_custom")]
	public c__n_comdata_custom n_comdata_custom;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_campaignactivity", null, "n_comdata_campaignactivity", "", "", 
	null, null, "n_comdata_campaignactivity")]
	public c__n_comdata_campaignactivity n_comdata_campaignactivity;

	// n_comapp, n_comapp_shared and n_comapp_threadsafe are three separate classes and three
	// separate fields. Nothing in this class links them or fills any of them.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comapp", null, "n_comapp", "", "", 
	null, null, "n_comapp")]
	public c__n_comapp n_comapp;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comapp_shared", null, "n_comapp_shared", "", "", 
	null, null, "n_comapp_shared")]
	public c__n_comapp_shared n_comapp_shared;

	// Starts the n_com_ slots: objectfactory, currencyvalue, proditemquantity, accsysdisctype,
	// system and cmssession. Four of them have n_internal_ namesakes: currencyvalue,
	// proditemquantity, accsysdisctype and cmssession.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_com_objectfactory", null, "n_com_objectfactory", "", "", 
	null, null, "n_com_objectfactory")]
	public c__n_com_objectfactory n_com_objectfactory;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_addphone", null, "n_comdata_addphone", "", "", 
	null, null, "n_comdata_addphone")]
	public c__n_comdata_addphone n_comdata_addphone;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_com_currencyvalue", null, "n_com_currencyvalue", "", "", 
	null, null, "n_com_currencyvalue")]
	public c__n_com_currencyvalue n_com_currencyvalue;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_deliverylocations", null, "n_comdata_deliverylocations", "", "", 
	null, null, "n_comdata_deliverylocations")]
	public c__n_comdata_deliverylocations n_comdata_deliverylocations;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_division", null, "n_comdata_division", "", "", 
	null, null, "n_comdata_division")]
	public c__n_comdata_division n_comdata_division;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contractschedule_xtra", null, "n_comdata_contractschedule_xtra", "", "", 
	null, null, "n_comdata_contractschedule_xtra")]
	public c__n_comdata_contractschedule_xtra n_comdata_contractschedule_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contractschedule", null, "n_comdata_contractschedule", "", "", 
	null, null, "n_comdata_contractschedule")]
	public c__n_comdata_contractschedule n_comdata_contractschedule;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contract", null, "n_comdata_contract", "", "", 
	null, null, "n_comdata_contract")]
	public c__n_comdata_contract n_comdata_contract;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_divisionbudget", null, "n_comdata_divisionbudget", "", "", 
	null, null, "n_comdata_divisionbudget")]
	public c__n_comdata_divisionbudget n_comdata_divisionbudget;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_campaignactivitycontact", null, "n_comdata_campaignactivitycontact", "", "", 
	null, null, "n_comdata_campaignactivitycontact")]
	public c__n_comdata_campaignactivitycontact n_comdata_campaignactivitycontact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_campaign", null, "n_comdata_campaign", "", "", 
	null, null, "n_comdata_campaign")]
	public c__n_comdata_campaign n_comdata_campaign;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_company", null, "n_comdata_company", "", "", 
	null, null, "n_comdata_company")]
	public c__n_comdata_company n_comdata_company;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_company_xtra", null, "n_comdata_company_xtra", "", "", 
	null, null, "n_comdata_company_xtra")]
	public c__n_comdata_company_xtra n_comdata_company_xtra;

	// The slot name is contcostcspndlmts, with the same spelling in n_intdata_contcostcspndlmts.
	// The list families instead use contactspendlimit, which is a different class with its own
	// n_comdata_ and n_intdata_ slots.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contcostcspndlmts", null, "n_comdata_contcostcspndlmts", "", "", 
	null, null, "n_comdata_contcostcspndlmts")]
	public c__n_comdata_contcostcspndlmts n_comdata_contcostcspndlmts;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_division_xtra", null, "n_comdata_division_xtra", "", "", 
	null, null, "n_comdata_division_xtra")]
	public c__n_comdata_division_xtra n_comdata_division_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_campaign_xtra", null, "n_comdata_campaign_xtra", "", "", 
	null, null, "n_comdata_campaign_xtra")]
	public c__n_comdata_campaign_xtra n_comdata_campaign_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_divcostcentre", null, "n_comdata_divcostcentre", "", "", 
	null, null, "n_comdata_divcostcentre")]
	public c__n_comdata_divcostcentre n_comdata_divcostcentre;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_campaignactivity_xtra", null, "n_comdata_campaignactivity_xtra", "", "", 
	null, null, "n_comdata_campaignactivity_xtra")]
	public c__n_comdata_campaignactivity_xtra n_comdata_campaignactivity_xtra;

	// Holds contact_e_sessions, one of several contact variants that sit beside the plain
	// n_comdata_contact slot: _xtra, _extranet, contactb2c, contactauthorisation and
	// contactspendlimit. Each variant is its own class and field.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contact_e_sessions", null, "n_comdata_contact_e_sessions", "", "", 
	null, null, "n_comdata_contact_e_sessions")]
	public c__n_comdata_contact_e_sessions n_comdata_contact_e_sessions;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contract_xtra", null, "n_comdata_contract_xtra", "", "", 
	null, null, "n_comdata_contract_xtra")]
	public c__n_comdata_contract_xtra n_comdata_contract_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_divproditemgroup", null, "n_comdata_divproditemgroup", "", "", 
	null, null, "n_comdata_divproditemgroup")]
	public c__n_comdata_divproditemgroup n_comdata_divproditemgroup;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contact", null, "n_comdata_contact", "", "", 
	null, null, "n_comdata_contact")]
	public c__n_comdata_contact n_comdata_contact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_com_proditemquantity", null, "n_com_proditemquantity", "", "", 
	null, null, "n_com_proditemquantity")]
	public c__n_com_proditemquantity n_com_proditemquantity;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_notepad", null, "n_comdata_notepad", "", "", 
	null, null, "n_comdata_notepad")]
	public c__n_comdata_notepad n_comdata_notepad;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_com_accsysdisctype", null, "n_com_accsysdisctype", "", "", 
	null, null, "n_com_accsysdisctype")]
	public c__n_com_accsysdisctype n_com_accsysdisctype;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_problem_xtra", null, "n_comdata_problem_xtra", "", "", 
	null, null, "n_comdata_problem_xtra")]
	public c__n_comdata_problem_xtra n_comdata_problem_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_pactnlog", null, "n_comdata_pactnlog", "", "", 
	null, null, "n_comdata_pactnlog")]
	public c__n_comdata_pactnlog n_comdata_pactnlog;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_lead_xtra", null, "n_comdata_lead_xtra", "", "", 
	null, null, "n_comdata_lead_xtra")]
	public c__n_comdata_lead_xtra n_comdata_lead_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_mailmerge", null, "n_comdata_mailmerge", "", "", 
	null, null, "n_comdata_mailmerge")]
	public c__n_comdata_mailmerge n_comdata_mailmerge;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_paymentreceipt", null, "n_comdata_paymentreceipt", "", "", 
	null, null, "n_comdata_paymentreceipt")]
	public c__n_comdata_paymentreceipt n_comdata_paymentreceipt;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_lead", null, "n_comdata_lead", "", "", 
	null, null, "n_comdata_lead")]
	public c__n_comdata_lead n_comdata_lead;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_mailmerge_xtra", null, "n_comdata_mailmerge_xtra", "", "", 
	null, null, "n_comdata_mailmerge_xtra")]
	public c__n_comdata_mailmerge_xtra n_comdata_mailmerge_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_problemproduct", null, "n_comdata_problemproduct", "", "", 
	null, null, "n_comdata_problemproduct")]
	public c__n_comdata_problemproduct n_comdata_problemproduct;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_pledger", null, "n_comdata_pledger", "", "", 
	null, null, "n_comdata_pledger")]
	public c__n_comdata_pledger n_comdata_pledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_prodcatg_offline", null, "n_comdata_prodcatg_offline", "", "", 
	null, null, "n_comdata_prodcatg_offline")]
	public c__n_comdata_prodcatg_offline n_comdata_prodcatg_offline;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_problem", null, "n_comdata_problem", "", "", 
	null, null, "n_comdata_problem")]
	public c__n_comdata_problem n_comdata_problem;

	// Starts the n_comlist_ slots. Most of them reuse an entity suffix from the n_comdata_ slots,
	// and the n_intlist_ family further down repeats many of the same suffixes.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_sledger", null, "n_comlist_sledger", "", "", 
	null, null, "n_comlist_sledger")]
	public c__n_comlist_sledger n_comlist_sledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_user", null, "n_comlist_user", "", "", 
	null, null, "n_comlist_user")]
	public c__n_comlist_user n_comlist_user;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_problem", null, "n_comlist_problem", "", "", 
	null, null, "n_comlist_problem")]
	public c__n_comlist_problem n_comlist_problem;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_probtypematrix", null, "n_comlist_probtypematrix", "", "", 
	null, null, "n_comlist_probtypematrix")]
	public c__n_comlist_probtypematrix n_comlist_probtypematrix;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_pactnlog", null, "n_comlist_pactnlog", "", "", 
	null, null, "n_comlist_pactnlog")]
	public c__n_comlist_pactnlog n_comlist_pactnlog;

	// Has an n_intlist_sqlsyntax counterpart but no n_comdata_ slot. probtypematrix and report are
	// in the same position: they have list slots in both families but no data slot.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_sqlsyntax", null, "n_comlist_sqlsyntax", "", "", 
	null, null, "n_comlist_sqlsyntax")]
	public c__n_comlist_sqlsyntax n_comlist_sqlsyntax;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_prodcatg_offline", null, "n_comlist_prodcatg_offline", "", "", 
	null, null, "n_comlist_prodcatg_offline")]
	public c__n_comlist_prodcatg_offline n_comlist_prodcatg_offline;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_proditem", null, "n_comlist_proditem", "", "", 
	null, null, "n_comlist_proditem")]
	public c__n_comlist_proditem n_comlist_proditem;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_proditemgroup", null, "n_comlist_proditemgroup", "", "", 
	null, null, "n_comlist_proditemgroup")]
	public c__n_comlist_proditemgroup n_comlist_proditemgroup;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_proditemgrouping", null, "n_comlist_proditemgrouping", "", "", 
	null, null, "n_comlist_proditemgrouping")]
	public c__n_comlist_proditemgrouping n_comlist_proditemgrouping;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_quote", null, "n_comlist_quote", "", "", 
	null, null, "n_comlist_quote")]
	public c__n_comlist_quote n_comlist_quote;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_stockbywarehouse", null, "n_comlist_stockbywarehouse", "", "", 
	null, null, "n_comlist_stockbywarehouse")]
	public c__n_comlist_stockbywarehouse n_comlist_stockbywarehouse;

	// The admin slots come in com and internal pairs: this one with
	// n_internaladmindata_xmlapioptions, n_comadmin_options with n_internaladmin_options,
	// n_comadmin_reportdefs with n_internaladmin_reportdefs, n_comadmin_customiser with
	// n_internaladmin_customiser, and n_comadmindata_reportdefs with
	// n_internaladmindata_reportdefs.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comadmindata_xmlapioptions", null, "n_comadmindata_xmlapioptions", "", "", 
	null, null, "n_comadmindata_xmlapioptions")]
	public c__n_comadmindata_xmlapioptions n_comadmindata_xmlapioptions;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_lead", null, "n_comlist_lead", "", "", 
	null, null, "n_comlist_lead")]
	public c__n_comlist_lead n_comlist_lead;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_divcostcentre", null, "n_comlist_divcostcentre", "", "", 
	null, null, "n_comlist_divcostcentre")]
	public c__n_comlist_divcostcentre n_comlist_divcostcentre;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_document", null, "n_comlist_document", "", "", 
	null, null, "n_comlist_document")]
	public c__n_comlist_document n_comlist_document;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_paymentreceipt", null, "n_comlist_paymentreceipt", "", "", 
	null, null, "n_comlist_paymentreceipt")]
	public c__n_comlist_paymentreceipt n_comlist_paymentreceipt;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_pledger", null, "n_comlist_pledger", "", "", 
	null, null, "n_comlist_pledger")]
	public c__n_comlist_pledger n_comlist_pledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_divproditemgroup", null, "n_comlist_divproditemgroup", "", "", 
	null, null, "n_comlist_divproditemgroup")]
	public c__n_comlist_divproditemgroup n_comlist_divproditemgroup;

	// job has data slots with _xtra in both the com and int families, but only plain list slots
	// (n_comlist_job, n_intlist_job).
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_job", null, "n_comlist_job", "", "", 
	null, null, "n_comlist_job")]
	public c__n_comlist_job n_comlist_job;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_divisionbudget", null, "n_comlist_divisionbudget", "", "", 
	null, null, "n_comlist_divisionbudget")]
	public c__n_comlist_divisionbudget n_comlist_divisionbudget;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_notepad", null, "n_comlist_notepad", "", "", 
	null, null, "n_comlist_notepad")]
	public c__n_comlist_notepad n_comlist_notepad;

	// Slot for c__n_comobj itself. The field right after it also names the n_comobj group in its
	// attribute, but it is a different kind of variable.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comobj", null, "n_comobj", "", "", 
	null, null, "n_comobj")]
	public c__n_comobj n_comobj;

	// Unlike the Reference slots, this is an Inherited-kind variable. The attribute registers a
	// variable called io_internal_application_shared under the n_comobj group, while the C# field
	// carries a longer combined name. It is typed c__n_internal_application, the same class as the
	// n_internal_application slot, but it is a separate field and this class fills neither.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Inherited, "io_internal_application_shared", null, "n_comobj", "", "", 
	null, null, "io_internal_application_shared")]
	public c__n_internal_application n_comobj_8__io_internal_application_shared_30;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_division", null, "n_comlist_division", "", "", 
	null, null, "n_comlist_division")]
	public c__n_comlist_division n_comlist_division;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comobj_documentblob", null, "n_comobj_documentblob", "", "", 
	null, null, "n_comobj_documentblob")]
	public c__n_comobj_documentblob n_comobj_documentblob;

	// profile appears as three distinct classes: n_comobj_profile, n_internal_profile and
	// n_dotnet_profile. Each has its own field here, with no assignment between them.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comobj_profile", null, "n_comobj_profile", "", "", 
	null, null, "n_comobj_profile")]
	public c__n_comobj_profile n_comobj_profile;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_quoteline", null, "n_comlist_quoteline", "", "", 
	null, null, "n_comlist_quoteline")]
	public c__n_comlist_quoteline n_comlist_quoteline;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_report", null, "n_comlist_report", "", "", 
	null, null, "n_comlist_report")]
	public c__n_comlist_report n_comlist_report;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comadmin_reportdefs", null, "n_comadmin_reportdefs", "", "", 
	null, null, "n_comadmin_reportdefs")]
	public c__n_comadmin_reportdefs n_comadmin_reportdefs;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaladmin_options", null, "n_internaladmin_options", "", "", 
	null, null, "n_internaladmin_options")]
	public c__n_internaladmin_options n_internaladmin_options;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaladmindata_xmlapioptions", null, "n_internaladmindata_xmlapioptions", "", "", 
	null, null, "n_internaladmindata_xmlapioptions")]
	public c__n_internaladmindata_xmlapioptions n_internaladmindata_xmlapioptions;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaladmindata_reportdefs", null, "n_internaladmindata_reportdefs", "", "", 
	null, null, "n_internaladmindata_reportdefs")]
	public c__n_internaladmindata_reportdefs n_internaladmindata_reportdefs;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comadmin_options", null, "n_comadmin_options", "", "", 
	null, null, "n_comadmin_options")]
	public c__n_comadmin_options n_comadmin_options;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdataobj_update", null, "n_comdataobj_update", "", "", 
	null, null, "n_comdataobj_update")]
	public c__n_comdataobj_update n_comdataobj_update;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comadmindata_reportdefs", null, "n_comadmindata_reportdefs", "", "", 
	null, null, "n_comadmindata_reportdefs")]
	public c__n_comadmindata_reportdefs n_comadmindata_reportdefs;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaldataobj_admin", null, "n_internaldataobj_admin", "", "", 
	null, null, "n_internaldataobj_admin")]
	public c__n_internaldataobj_admin n_internaldataobj_admin;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdataobj_admin", null, "n_comdataobj_admin", "", "", 
	null, null, "n_comdataobj_admin")]
	public c__n_comdataobj_admin n_comdataobj_admin;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comadmin_customiser", null, "n_comadmin_customiser", "", "", 
	null, null, "n_comadmin_customiser")]
	public c__n_comadmin_customiser n_comadmin_customiser;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaladmin_reportdefs", null, "n_internaladmin_reportdefs", "", "", 
	null, null, "n_internaladmin_reportdefs")]
	public c__n_internaladmin_reportdefs n_internaladmin_reportdefs;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaladmin_customiser", null, "n_internaladmin_customiser", "", "", 
	null, null, "n_internaladmin_customiser")]
	public c__n_internaladmin_customiser n_internaladmin_customiser;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_company", null, "n_comlist_company", "", "", 
	null, null, "n_comlist_company")]
	public c__n_comlist_company n_comlist_company;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_contract", null, "n_comlist_contract", "", "", 
	null, null, "n_comlist_contract")]
	public c__n_comlist_contract n_comlist_contract;

	// document is spread across n_comdata_document and its _xtra, n_comlist_document,
	// n_intdata_document and its _xtra, n_intlist_document, and n_comobj_documentblob. Each is a
	// separate slot.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_document_xtra", null, "n_comdata_document_xtra", "", "", 
	null, null, "n_comdata_document_xtra")]
	public c__n_comdata_document_xtra n_comdata_document_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_job", null, "n_comdata_job", "", "", 
	null, null, "n_comdata_job")]
	public c__n_comdata_job n_comdata_job;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_contact", null, "n_comlist_contact", "", "", 
	null, null, "n_comlist_contact")]
	public c__n_comlist_contact n_comlist_contact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdataobj_list", null, "n_comdataobj_list", "", "", 
	null, null, "n_comdataobj_list")]
	public c__n_comdataobj_list n_comdataobj_list;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_contactspendlimit", null, "n_comlist_contactspendlimit", "", "", 
	null, null, "n_comlist_contactspendlimit")]
	public c__n_comlist_contactspendlimit n_comlist_contactspendlimit;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_campaignactivitycontact", null, "n_comlist_campaignactivitycontact", "", "", 
	null, null, "n_comlist_campaignactivitycontact")]
	public c__n_comlist_campaignactivitycontact n_comlist_campaignactivitycontact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_addphone", null, "n_comlist_addphone", "", "", 
	null, null, "n_comlist_addphone")]
	public c__n_comlist_addphone n_comlist_addphone;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_divproditemgrouping", null, "n_comlist_divproditemgrouping", "", "", 
	null, null, "n_comlist_divproditemgrouping")]
	public c__n_comlist_divproditemgrouping n_comlist_divproditemgrouping;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_campaignactivity", null, "n_comlist_campaignactivity", "", "", 
	null, null, "n_comlist_campaignactivity")]
	public c__n_comlist_campaignactivity n_comlist_campaignactivity;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_inventory", null, "n_comlist_inventory", "", "", 
	null, null, "n_comlist_inventory")]
	public c__n_comlist_inventory n_comlist_inventory;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_inventory", null, "n_comdata_inventory", "", "", 
	null, null, "n_comdata_inventory")]
	public c__n_comdata_inventory n_comdata_inventory;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_inventory_xtra", null, "n_comdata_inventory_xtra", "", "", 
	null, null, "n_comdata_inventory_xtra")]
	public c__n_comdata_inventory_xtra n_comdata_inventory_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_campaign", null, "n_comlist_campaign", "", "", 
	null, null, "n_comlist_campaign")]
	public c__n_comlist_campaign n_comlist_campaign;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_deliverylocations", null, "n_comlist_deliverylocations", "", "", 
	null, null, "n_comlist_deliverylocations")]
	public c__n_comlist_deliverylocations n_comlist_deliverylocations;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_lactnlog", null, "n_comlist_lactnlog", "", "", 
	null, null, "n_comlist_lactnlog")]
	public c__n_comlist_lactnlog n_comlist_lactnlog;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_contactauthorisation", null, "n_comlist_contactauthorisation", "", "", 
	null, null, "n_comlist_contactauthorisation")]
	public c__n_comlist_contactauthorisation n_comlist_contactauthorisation;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_mailmerge", null, "n_comlist_mailmerge", "", "", 
	null, null, "n_comlist_mailmerge")]
	public c__n_comlist_mailmerge n_comlist_mailmerge;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_document", null, "n_comdata_document", "", "", 
	null, null, "n_comdata_document")]
	public c__n_comdata_document n_comdata_document;

	// integrationschedule and integrationschedulerun each have an n_comdata_ and an n_intdata_
	// slot, but neither list family has an entry for them.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_integrationschedule", null, "n_comdata_integrationschedule", "", "", 
	null, null, "n_comdata_integrationschedule")]
	public c__n_comdata_integrationschedule n_comdata_integrationschedule;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_job_xtra", null, "n_comdata_job_xtra", "", "", 
	null, null, "n_comdata_job_xtra")]
	public c__n_comdata_job_xtra n_comdata_job_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_divproditemgrouping", null, "n_comdata_divproditemgrouping", "", "", 
	null, null, "n_comdata_divproditemgrouping")]
	public c__n_comdata_divproditemgrouping n_comdata_divproditemgrouping;

	// Error-related slots are n_comerror, n_errorhandler and n_internal_error. All three are
	// separate from the Global error variable, which is a PBError that create() builds and the
	// Error property exposes.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comerror", null, "n_comerror", "", "", 
	null, null, "n_comerror")]
	public c__n_comerror n_comerror;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comlist_contractschedule", null, "n_comlist_contractschedule", "", "", 
	null, null, "n_comlist_contractschedule")]
	public c__n_comlist_contractschedule n_comlist_contractschedule;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_integrationschedulerun", null, "n_comdata_integrationschedulerun", "", "", 
	null, null, "n_comdata_integrationschedulerun")]
	public c__n_comdata_integrationschedulerun n_comdata_integrationschedulerun;

	// n_comeventmessage, n_message and n_abs_message are further separate classes. None of them is
	// the PBMessage held in the Global message variable.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comeventmessage", null, "n_comeventmessage", "", "", 
	null, null, "n_comeventmessage")]
	public c__n_comeventmessage n_comeventmessage;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comapp_threadsafe", null, "n_comapp_threadsafe", "", "", 
	null, null, "n_comapp_threadsafe")]
	public c__n_comapp_threadsafe n_comapp_threadsafe;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_com_system", null, "n_com_system", "", "", 
	null, null, "n_com_system")]
	public c__n_com_system n_com_system;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contactspendlimit", null, "n_comdata_contactspendlimit", "", "", 
	null, null, "n_comdata_contactspendlimit")]
	public c__n_comdata_contactspendlimit n_comdata_contactspendlimit;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contactauthorisation", null, "n_comdata_contactauthorisation", "", "", 
	null, null, "n_comdata_contactauthorisation")]
	public c__n_comdata_contactauthorisation n_comdata_contactauthorisation;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_lactnlog", null, "n_comdata_lactnlog", "", "", 
	null, null, "n_comdata_lactnlog")]
	public c__n_comdata_lactnlog n_comdata_lactnlog;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_address", null, "n_comdata_address", "", "", 
	null, null, "n_comdata_address")]
	public c__n_comdata_address n_comdata_address;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contact_extranet", null, "n_comdata_contact_extranet", "", "", 
	null, null, "n_comdata_contact_extranet")]
	public c__n_comdata_contact_extranet n_comdata_contact_extranet;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_com_cmssession", null, "n_com_cmssession", "", "", 
	null, null, "n_com_cmssession")]
	public c__n_com_cmssession n_com_cmssession;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contact_xtra", null, "n_comdata_contact_xtra", "", "", 
	null, null, "n_comdata_contact_xtra")]
	public c__n_comdata_contact_xtra n_comdata_contact_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_comdata_contactb2c", null, "n_comdata_contactb2c", "", "", 
	null, null, "n_comdata_contactb2c")]
	public c__n_comdata_contactb2c n_comdata_contactb2c;

	// Starts the n_intdata_ slots, which largely mirror the n_comdata_ suffixes, including the
	// _xtra ones. Exceptions: n_intdata_discmatrix, n_intdata_pcpricelist, n_intdata_pricelist and
	// n_intdata_sledger_xtra have no n_comdata_ namesake in this list.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_campaignactivity_xtra", null, "n_intdata_campaignactivity_xtra", "", "", 
	null, null, "n_intdata_campaignactivity_xtra")]
	public c__n_intdata_campaignactivity_xtra n_intdata_campaignactivity_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_address", null, "n_intdata_address", "", "", 
	null, null, "n_intdata_address")]
	public c__n_intdata_address n_intdata_address;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contact_extranet", null, "n_intdata_contact_extranet", "", "", 
	null, null, "n_intdata_contact_extranet")]
	public c__n_intdata_contact_extranet n_intdata_contact_extranet;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contactspendlimit", null, "n_intdata_contactspendlimit", "", "", 
	null, null, "n_intdata_contactspendlimit")]
	public c__n_intdata_contactspendlimit n_intdata_contactspendlimit;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_campaignactivity", null, "n_intdata_campaignactivity", "", "", 
	null, null, "n_intdata_campaignactivity")]
	public c__n_intdata_campaignactivity n_intdata_campaignactivity;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_company", null, "n_intdata_company", "", "", 
	null, null, "n_intdata_company")]
	public c__n_intdata_company n_intdata_company;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_divproditemgroup", null, "n_intdata_divproditemgroup", "", "", 
	null, null, "n_intdata_divproditemgroup")]
	public c__n_intdata_divproditemgroup n_intdata_divproditemgroup;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_discmatrix", null, "n_intdata_discmatrix", "", "", 
	null, null, "n_intdata_discmatrix")]
	public c__n_intdata_discmatrix n_intdata_discmatrix;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contractschedule", null, "n_intdata_contractschedule", "", "", 
	null, null, "n_intdata_contractschedule")]
	public c__n_intdata_contractschedule n_intdata_contractschedule;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contcostcspndlmts", null, "n_intdata_contcostcspndlmts", "", "", 
	null, null, "n_intdata_contcostcspndlmts")]
	public c__n_intdata_contcostcspndlmts n_intdata_contcostcspndlmts;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contract_xtra", null, "n_intdata_contract_xtra", "", "", 
	null, null, "n_intdata_contract_xtra")]
	public c__n_intdata_contract_xtra n_intdata_contract_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_divcostcentre", null, "n_intdata_divcostcentre", "", "", 
	null, null, "n_intdata_divcostcentre")]
	public c__n_intdata_divcostcentre n_intdata_divcostcentre;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_campaign", null, "n_intdata_campaign", "", "", 
	null, null, "n_intdata_campaign")]
	public c__n_intdata_campaign n_intdata_campaign;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_divproditemgrouping", null, "n_intdata_divproditemgrouping", "", "", 
	null, null, "n_intdata_divproditemgrouping")]
	public c__n_intdata_divproditemgrouping n_intdata_divproditemgrouping;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_divisionbudget", null, "n_intdata_divisionbudget", "", "", 
	null, null, "n_intdata_divisionbudget")]
	public c__n_intdata_divisionbudget n_intdata_divisionbudget;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_campaignactivitycontact", null, "n_intdata_campaignactivitycontact", "", "", 
	null, null, "n_intdata_campaignactivitycontact")]
	public c__n_intdata_campaignactivitycontact n_intdata_campaignactivitycontact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contactauthorisation", null, "n_intdata_contactauthorisation", "", "", 
	null, null, "n_intdata_contactauthorisation")]
	public c__n_intdata_contactauthorisation n_intdata_contactauthorisation;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_division_xtra", null, "n_intdata_division_xtra", "", "", 
	null, null, "n_intdata_division_xtra")]
	public c__n_intdata_division_xtra n_intdata_division_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_deliverylocations", null, "n_intdata_deliverylocations", "", "", 
	null, null, "n_intdata_deliverylocations")]
	public c__n_intdata_deliverylocations n_intdata_deliverylocations;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contactb2c", null, "n_intdata_contactb2c", "", "", 
	null, null, "n_intdata_contactb2c")]
	public c__n_intdata_contactb2c n_intdata_contactb2c;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contact_xtra", null, "n_intdata_contact_xtra", "", "", 
	null, null, "n_intdata_contact_xtra")]
	public c__n_intdata_contact_xtra n_intdata_contact_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contract", null, "n_intdata_contract", "", "", 
	null, null, "n_intdata_contract")]
	public c__n_intdata_contract n_intdata_contract;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contractschedule_xtra", null, "n_intdata_contractschedule_xtra", "", "", 
	null, null, "n_intdata_contractschedule_xtra")]
	public c__n_intdata_contractschedule_xtra n_intdata_contractschedule_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_addphone", null, "n_intdata_addphone", "", "", 
	null, null, "n_intdata_addphone")]
	public c__n_intdata_addphone n_intdata_addphone;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_campaign_xtra", null, "n_intdata_campaign_xtra", "", "", 
	null, null, "n_intdata_campaign_xtra")]
	public c__n_intdata_campaign_xtra n_intdata_campaign_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_errorhandler", null, "n_errorhandler", "", "", 
	null, null, "n_errorhandler")]
	public c__n_errorhandler n_errorhandler;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contact_e_sessions", null, "n_intdata_contact_e_sessions", "", "", 
	null, null, "n_intdata_contact_e_sessions")]
	public c__n_intdata_contact_e_sessions n_intdata_contact_e_sessions;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_division", null, "n_intdata_division", "", "", 
	null, null, "n_intdata_division")]
	public c__n_intdata_division n_intdata_division;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_mailmerge_xtra", null, "n_intdata_mailmerge_xtra", "", "", 
	null, null, "n_intdata_mailmerge_xtra")]
	public c__n_intdata_mailmerge_xtra n_intdata_mailmerge_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_document", null, "n_intdata_document", "", "", 
	null, null, "n_intdata_document")]
	public c__n_intdata_document n_intdata_document;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_integrationschedule", null, "n_intdata_integrationschedule", "", "", 
	null, null, "n_intdata_integrationschedule")]
	public c__n_intdata_integrationschedule n_intdata_integrationschedule;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_document_xtra", null, "n_intdata_document_xtra", "", "", 
	null, null, "n_intdata_document_xtra")]
	public c__n_intdata_document_xtra n_intdata_document_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_job", null, "n_intdata_job", "", "", 
	null, null, "n_intdata_job")]
	public c__n_intdata_job n_intdata_job;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_mailmerge", null, "n_intdata_mailmerge", "", "", 
	null, null, "n_intdata_mailmerge")]
	public c__n_intdata_mailmerge n_intdata_mailmerge;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_lead", null, "n_intdata_lead", "", "", 
	null, null, "n_intdata_lead")]
	public c__n_intdata_lead n_intdata_lead;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_job_xtra", null, "n_intdata_job_xtra", "", "", 
	null, null, "n_intdata_job_xtra")]
	public c__n_intdata_job_xtra n_intdata_job_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_integrationschedulerun", null, "n_intdata_integrationschedulerun", "", "", 
	null, null, "n_intdata_integrationschedulerun")]
	public c__n_intdata_integrationschedulerun n_intdata_integrationschedulerun;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_lead_xtra", null, "n_intdata_lead_xtra", "", "", 
	null, null, "n_intdata_lead_xtra")]
	public c__n_intdata_lead_xtra n_intdata_lead_xtra;

	// Starts the n_internal_ support slots. The n_internal_ and n_internaldataobj_ slots are
	// interleaved with n_intdata_ slots rather than grouped, so look for a slot by name, not by
	// position.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_sysinfo", null, "n_internal_sysinfo", "", "", 
	null, null, "n_internal_sysinfo")]
	public c__n_internal_sysinfo n_internal_sysinfo;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_quicksearchsql", null, "n_internal_quicksearchsql", "", "", 
	null, null, "n_internal_quicksearchsql")]
	public c__n_internal_quicksearchsql n_internal_quicksearchsql;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaldataobj_detail", null, "n_internaldataobj_detail", "", "", 
	null, null, "n_internaldataobj_detail")]
	public c__n_internaldataobj_detail n_internaldataobj_detail;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaldataobj_detail_xtra", null, "n_internaldataobj_detail_xtra", "", "", 
	null, null, "n_internaldataobj_detail_xtra")]
	public c__n_internaldataobj_detail_xtra n_internaldataobj_detail_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_profile", null, "n_internal_profile", "", "", 
	null, null, "n_internal_profile")]
	public c__n_internal_profile n_internal_profile;

	// versionmanager and connectionmanager each have a variant slot, _ebf and _timer respectively,
	// that is its own class and field.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_versionmanager", null, "n_internal_versionmanager", "", "", 
	null, null, "n_internal_versionmanager")]
	public c__n_internal_versionmanager n_internal_versionmanager;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaldataobj", null, "n_internaldataobj", "", "", 
	null, null, "n_internaldataobj")]
	public c__n_internaldataobj n_internaldataobj;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_proditemquantity", null, "n_internal_proditemquantity", "", "", 
	null, null, "n_internal_proditemquantity")]
	public c__n_internal_proditemquantity n_internal_proditemquantity;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_versionmanager_ebf", null, "n_internal_versionmanager_ebf", "", "", 
	null, null, "n_internal_versionmanager_ebf")]
	public c__n_internal_versionmanager_ebf n_internal_versionmanager_ebf;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_licensing", null, "n_internal_licensing", "", "", 
	null, null, "n_internal_licensing")]
	public c__n_internal_licensing n_internal_licensing;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_connectionmanager_timer", null, "n_internal_connectionmanager_timer", "", "", 
	null, null, "n_internal_connectionmanager_timer")]
	public c__n_internal_connectionmanager_timer n_internal_connectionmanager_timer;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_lactnlog", null, "n_intdata_lactnlog", "", "", 
	null, null, "n_intdata_lactnlog")]
	public c__n_intdata_lactnlog n_intdata_lactnlog;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_inventory", null, "n_intdata_inventory", "", "", 
	null, null, "n_intdata_inventory")]
	public c__n_intdata_inventory n_intdata_inventory;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_dbuserinfo", null, "n_internal_dbuserinfo", "", "", 
	null, null, "n_internal_dbuserinfo")]
	public c__n_internal_dbuserinfo n_internal_dbuserinfo;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_inventory_xtra", null, "n_intdata_inventory_xtra", "", "", 
	null, null, "n_intdata_inventory_xtra")]
	public c__n_intdata_inventory_xtra n_intdata_inventory_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_currencyvalue", null, "n_internal_currencyvalue", "", "", 
	null, null, "n_internal_currencyvalue")]
	public c__n_internal_currencyvalue n_internal_currencyvalue;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_error", null, "n_internal_error", "", "", 
	null, null, "n_internal_error")]
	public c__n_internal_error n_internal_error;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_connectionmanager", null, "n_internal_connectionmanager", "", "", 
	null, null, "n_internal_connectionmanager")]
	public c__n_internal_connectionmanager n_internal_connectionmanager;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_cmssession", null, "n_internal_cmssession", "", "", 
	null, null, "n_internal_cmssession")]
	public c__n_internal_cmssession n_internal_cmssession;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_notepad", null, "n_intdata_notepad", "", "", 
	null, null, "n_intdata_notepad")]
	public c__n_intdata_notepad n_intdata_notepad;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaldataobj_update", null, "n_internaldataobj_update", "", "", 
	null, null, "n_internaldataobj_update")]
	public c__n_internaldataobj_update n_internaldataobj_update;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_accsysdisctype", null, "n_internal_accsysdisctype", "", "", 
	null, null, "n_internal_accsysdisctype")]
	public c__n_internal_accsysdisctype n_internal_accsysdisctype;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_problem_xtra", null, "n_intdata_problem_xtra", "", "", 
	null, null, "n_intdata_problem_xtra")]
	public c__n_intdata_problem_xtra n_intdata_problem_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_message", null, "n_message", "", "", 
	null, null, "n_message")]
	public c__n_message n_message;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_proditemgroup", null, "n_intdata_proditemgroup", "", "", 
	null, null, "n_intdata_proditemgroup")]
	public c__n_intdata_proditemgroup n_intdata_proditemgroup;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internaldataobj_list", null, "n_internaldataobj_list", "", "", 
	null, null, "n_internaldataobj_list")]
	public c__n_internaldataobj_list n_internaldataobj_list;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_numberbaseconvert", null, "n_numberbaseconvert", "", "", 
	null, null, "n_numberbaseconvert")]
	public c__n_numberbaseconvert n_numberbaseconvert;

	// Starts the n_intlist_ slots. Quote lines appear here as n_intlist_quotelne, and product
	// categories as n_intlist_prodcatg rather than the offline name used in
	// n_comlist_prodcatg_offline.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_stockbywarehouse", null, "n_intlist_stockbywarehouse", "", "", 
	null, null, "n_intlist_stockbywarehouse")]
	public c__n_intlist_stockbywarehouse n_intlist_stockbywarehouse;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_pledger", null, "n_intdata_pledger", "", "", 
	null, null, "n_intdata_pledger")]
	public c__n_intdata_pledger n_intdata_pledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_proditem_xtra", null, "n_intdata_proditem_xtra", "", "", 
	null, null, "n_intdata_proditem_xtra")]
	public c__n_intdata_proditem_xtra n_intdata_proditem_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_addinregister", null, "n_internal_addinregister", "", "", 
	null, null, "n_internal_addinregister")]
	public c__n_internal_addinregister n_internal_addinregister;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internal_application", null, "n_internal_application", "", "", 
	null, null, "n_internal_application")]
	public c__n_internal_application n_internal_application;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_campaignactivitycontact", null, "n_intlist_campaignactivitycontact", "", "", 
	null, null, "n_intlist_campaignactivitycontact")]
	public c__n_intlist_campaignactivitycontact n_intlist_campaignactivitycontact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_company", null, "n_intlist_company", "", "", 
	null, null, "n_intlist_company")]
	public c__n_intlist_company n_intlist_company;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_probtypematrix", null, "n_intlist_probtypematrix", "", "", 
	null, null, "n_intlist_probtypematrix")]
	public c__n_intlist_probtypematrix n_intlist_probtypematrix;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_divcostcentre", null, "n_intlist_divcostcentre", "", "", 
	null, null, "n_intlist_divcostcentre")]
	public c__n_intlist_divcostcentre n_intlist_divcostcentre;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_divproditemgroup", null, "n_intlist_divproditemgroup", "", "", 
	null, null, "n_intlist_divproditemgroup")]
	public c__n_intlist_divproditemgroup n_intlist_divproditemgroup;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_contractschedule", null, "n_intlist_contractschedule", "", "", 
	null, null, "n_intlist_contractschedule")]
	public c__n_intlist_contractschedule n_intlist_contractschedule;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_report", null, "n_intlist_report", "", "", 
	null, null, "n_intlist_report")]
	public c__n_intlist_report n_intlist_report;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_quotelne", null, "n_intlist_quotelne", "", "", 
	null, null, "n_intlist_quotelne")]
	public c__n_intlist_quotelne n_intlist_quotelne;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_prodcatg", null, "n_intlist_prodcatg", "", "", 
	null, null, "n_intlist_prodcatg")]
	public c__n_intlist_prodcatg n_intlist_prodcatg;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_contact", null, "n_intlist_contact", "", "", 
	null, null, "n_intlist_contact")]
	public c__n_intlist_contact n_intlist_contact;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_contract", null, "n_intlist_contract", "", "", 
	null, null, "n_intlist_contract")]
	public c__n_intlist_contract n_intlist_contract;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_proditemgrouping", null, "n_intlist_proditemgrouping", "", "", 
	null, null, "n_intlist_proditemgrouping")]
	public c__n_intlist_proditemgrouping n_intlist_proditemgrouping;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_document", null, "n_intlist_document", "", "", 
	null, null, "n_intlist_document")]
	public c__n_intlist_document n_intlist_document;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_user", null, "n_intlist_user", "", "", 
	null, null, "n_intlist_user")]
	public c__n_intlist_user n_intlist_user;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_job", null, "n_intlist_job", "", "", 
	null, null, "n_intlist_job")]
	public c__n_intlist_job n_intlist_job;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_sledger", null, "n_intlist_sledger", "", "", 
	null, null, "n_intlist_sledger")]
	public c__n_intlist_sledger n_intlist_sledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_division", null, "n_intlist_division", "", "", 
	null, null, "n_intlist_division")]
	public c__n_intlist_division n_intlist_division;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_campaign", null, "n_intlist_campaign", "", "", 
	null, null, "n_intlist_campaign")]
	public c__n_intlist_campaign n_intlist_campaign;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_sqlsyntax", null, "n_intlist_sqlsyntax", "", "", 
	null, null, "n_intlist_sqlsyntax")]
	public c__n_intlist_sqlsyntax n_intlist_sqlsyntax;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_proditemgroup", null, "n_intlist_proditemgroup", "", "", 
	null, null, "n_intlist_proditemgroup")]
	public c__n_intlist_proditemgroup n_intlist_proditemgroup;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_deliverylocations", null, "n_intlist_deliverylocations", "", "", 
	null, null, "n_intlist_deliverylocations")]
	public c__n_intlist_deliverylocations n_intlist_deliverylocations;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_quote", null, "n_intlist_quote", "", "", 
	null, null, "n_intlist_quote")]
	public c__n_intlist_quote n_intlist_quote;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_divproditemgrouping", null, "n_intlist_divproditemgrouping", "", "", 
	null, null, "n_intlist_divproditemgrouping")]
	public c__n_intlist_divproditemgrouping n_intlist_divproditemgrouping;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_proditem", null, "n_intlist_proditem", "", "", 
	null, null, "n_intlist_proditem")]
	public c__n_intlist_proditem n_intlist_proditem;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_pledger", null, "n_intlist_pledger", "", "", 
	null, null, "n_intlist_pledger")]
	public c__n_intlist_pledger n_intlist_pledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_inventory", null, "n_intlist_inventory", "", "", 
	null, null, "n_intlist_inventory")]
	public c__n_intlist_inventory n_intlist_inventory;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_addphone", null, "n_intlist_addphone", "", "", 
	null, null, "n_intlist_addphone")]
	public c__n_intlist_addphone n_intlist_addphone;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_problem", null, "n_intlist_problem", "", "", 
	null, null, "n_intlist_problem")]
	public c__n_intlist_problem n_intlist_problem;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_divisionbudget", null, "n_intlist_divisionbudget", "", "", 
	null, null, "n_intlist_divisionbudget")]
	public c__n_intlist_divisionbudget n_intlist_divisionbudget;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_campaignactivity", null, "n_intlist_campaignactivity", "", "", 
	null, null, "n_intlist_campaignactivity")]
	public c__n_intlist_campaignactivity n_intlist_campaignactivity;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_lactnlog", null, "n_intlist_lactnlog", "", "", 
	null, null, "n_intlist_lactnlog")]
	public c__n_intlist_lactnlog n_intlist_lactnlog;

	// One of the ten slots InitUnInitedVariables fills, and the first one it creates. Its namesake
	// pfc_n_cst_numerical is also filled there, so after that call the two fields hold separate
	// instances.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_numerical", null, "n_cst_numerical", "", "", 
	null, null, "n_cst_numerical")]
	public c__n_cst_numerical n_cst_numerical;

	// Not among the ten slots InitUnInitedVariables fills, and neither are n_cst_filesrvwin32,
	// pfc_n_cst_filesrv or pfc_n_cst_filesrvwin32. This class gives none of these four an object.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_filesrv", null, "n_cst_filesrv", "", "", 
	null, null, "n_cst_filesrv")]
	public c__n_cst_filesrv n_cst_filesrv;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_lead", null, "n_intlist_lead", "", "", 
	null, null, "n_intlist_lead")]
	public c__n_intlist_lead n_intlist_lead;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_paymentreceipt", null, "n_intlist_paymentreceipt", "", "", 
	null, null, "n_intlist_paymentreceipt")]
	public c__n_intlist_paymentreceipt n_intlist_paymentreceipt;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_filesrvwin32", null, "n_cst_filesrvwin32", "", "", 
	null, null, "n_cst_filesrvwin32")]
	public c__n_cst_filesrvwin32 n_cst_filesrvwin32;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_notepad", null, "n_intlist_notepad", "", "", 
	null, null, "n_intlist_notepad")]
	public c__n_intlist_notepad n_intlist_notepad;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_contactauthorisation", null, "n_intlist_contactauthorisation", "", "", 
	null, null, "n_intlist_contactauthorisation")]
	public c__n_intlist_contactauthorisation n_intlist_contactauthorisation;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_internalobject", null, "n_internalobject", "", "", 
	null, null, "n_internalobject")]
	public c__n_internalobject n_internalobject;

	// Filled second in InitUnInitedVariables. pfc_n_cst_dwobjectattrib is filled there as well,
	// later in the sequence.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_dwobjectattrib", null, "n_cst_dwobjectattrib", "", "", 
	null, null, "n_cst_dwobjectattrib")]
	public c__n_cst_dwobjectattrib n_cst_dwobjectattrib;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_contactspendlimit", null, "n_intlist_contactspendlimit", "", "", 
	null, null, "n_intlist_contactspendlimit")]
	public c__n_intlist_contactspendlimit n_intlist_contactspendlimit;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_pactnlog", null, "n_intlist_pactnlog", "", "", 
	null, null, "n_intlist_pactnlog")]
	public c__n_intlist_pactnlog n_intlist_pactnlog;

	// Not filled here, and neither is pfc_n_cst_dwcache. Of the n_cst_/pfc_n_cst_ pairs, only
	// numerical, dwobjectattrib, conversion and sqlattrib get objects in both halves.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_dwcache", null, "n_cst_dwcache", "", "", 
	null, null, "n_cst_dwcache")]
	public c__n_cst_dwcache n_cst_dwcache;

	// Not filled here, and neither are n_cst_dssrv, pfc_n_cst_dssrv or pfc_n_cst_dssrv_multitable.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_dssrv_multitable", null, "n_cst_dssrv_multitable", "", "", 
	null, null, "n_cst_dssrv_multitable")]
	public c__n_cst_dssrv_multitable n_cst_dssrv_multitable;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intlist_mailmerge", null, "n_intlist_mailmerge", "", "", 
	null, null, "n_intlist_mailmerge")]
	public c__n_intlist_mailmerge n_intlist_mailmerge;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_prodcatg", null, "n_intdata_prodcatg", "", "", 
	null, null, "n_intdata_prodcatg")]
	public c__n_intdata_prodcatg n_intdata_prodcatg;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_pcpricelist", null, "n_intdata_pcpricelist", "", "", 
	null, null, "n_intdata_pcpricelist")]
	public c__n_intdata_pcpricelist n_intdata_pcpricelist;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_quoteline_xtra", null, "n_intdata_quoteline_xtra", "", "", 
	null, null, "n_intdata_quoteline_xtra")]
	public c__n_intdata_quoteline_xtra n_intdata_quoteline_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_quotelne", null, "n_intdata_quotelne", "", "", 
	null, null, "n_intdata_quotelne")]
	public c__n_intdata_quotelne n_intdata_quotelne;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_user", null, "n_intdata_user", "", "", 
	null, null, "n_intdata_user")]
	public c__n_intdata_user n_intdata_user;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_dotnet_profile", null, "n_dotnet_profile", "", "", 
	null, null, "n_dotnet_profile")]
	public c__n_dotnet_profile n_dotnet_profile;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_paymentreceipt", null, "n_intdata_paymentreceipt", "", "", 
	null, null, "n_intdata_paymentreceipt")]
	public c__n_intdata_paymentreceipt n_intdata_paymentreceipt;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_dotnet_installation", null, "n_dotnet_installation", "", "", 
	null, null, "n_dotnet_installation")]
	public c__n_dotnet_installation n_dotnet_installation;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_problemproduct", null, "n_intdata_problemproduct", "", "", 
	null, null, "n_intdata_problemproduct")]
	public c__n_intdata_problemproduct n_intdata_problemproduct;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_proditemgrouping", null, "n_intdata_proditemgrouping", "", "", 
	null, null, "n_intdata_proditemgrouping")]
	public c__n_intdata_proditemgrouping n_intdata_proditemgrouping;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_pactnlog", null, "n_intdata_pactnlog", "", "", 
	null, null, "n_intdata_pactnlog")]
	public c__n_intdata_pactnlog n_intdata_pactnlog;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_pricelist", null, "n_intdata_pricelist", "", "", 
	null, null, "n_intdata_pricelist")]
	public c__n_intdata_pricelist n_intdata_pricelist;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_problem", null, "n_intdata_problem", "", "", 
	null, null, "n_intdata_problem")]
	public c__n_intdata_problem n_intdata_problem;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_prodcatg_xtra", null, "n_intdata_prodcatg_xtra", "", "", 
	null, null, "n_intdata_prodcatg_xtra")]
	public c__n_intdata_prodcatg_xtra n_intdata_prodcatg_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_proditem", null, "n_intdata_proditem", "", "", 
	null, null, "n_intdata_proditem")]
	public c__n_intdata_proditem n_intdata_proditem;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_quote", null, "n_intdata_quote", "", "", 
	null, null, "n_intdata_quote")]
	public c__n_intdata_quote n_intdata_quote;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_quote_xtra", null, "n_intdata_quote_xtra", "", "", 
	null, null, "n_intdata_quote_xtra")]
	public c__n_intdata_quote_xtra n_intdata_quote_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_sledger_xtra", null, "n_intdata_sledger_xtra", "", "", 
	null, null, "n_intdata_sledger_xtra")]
	public c__n_intdata_sledger_xtra n_intdata_sledger_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_custom", null, "n_intdata_custom", "", "", 
	null, null, "n_intdata_custom")]
	public c__n_intdata_custom n_intdata_custom;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_stockbywarehouse", null, "n_intdata_stockbywarehouse", "", "", 
	null, null, "n_intdata_stockbywarehouse")]
	public c__n_intdata_stockbywarehouse n_intdata_stockbywarehouse;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_sledger", null, "n_intdata_sledger", "", "", 
	null, null, "n_intdata_sledger")]
	public c__n_intdata_sledger n_intdata_sledger;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_relationship", null, "n_intdata_relationship", "", "", 
	null, null, "n_intdata_relationship")]
	public c__n_intdata_relationship n_intdata_relationship;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_company_xtra", null, "n_intdata_company_xtra", "", "", 
	null, null, "n_intdata_company_xtra")]
	public c__n_intdata_company_xtra n_intdata_company_xtra;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_intdata_contact", null, "n_intdata_contact", "", "", 
	null, null, "n_intdata_contact")]
	public c__n_intdata_contact n_intdata_contact;

	// With n_abs_uifeedbackcontroller, one of the two n_abs_ slots; this class fills neither.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_abs_message", null, "n_abs_message", "", "", 
	null, null, "n_abs_message")]
	public c__n_abs_message n_abs_message;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_ds_internalobj", null, "n_ds_internalobj", "", "", 
	null, null, "n_ds_internalobj")]
	public c__n_ds_internalobj n_ds_internalobj;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_autoincrement", null, "n_autoincrement", "", "", 
	null, null, "n_autoincrement")]
	public c__n_autoincrement n_autoincrement;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_abs_uifeedbackcontroller", null, "n_abs_uifeedbackcontroller", "", "", 
	null, null, "n_abs_uifeedbackcontroller")]
	public c__n_abs_uifeedbackcontroller n_abs_uifeedbackcontroller;

	// Filled third in InitUnInitedVariables, two creations before its namesake n_cst_conversion.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_conversion", null, "pfc_n_cst_conversion", "", "", 
	null, null, "pfc_n_cst_conversion")]
	public c__pfc_n_cst_conversion pfc_n_cst_conversion;

	// Separate from both sqlca and n_tr, even though sqlca's class is c__n_tr. This class assigns
	// none of the three except sqlca, which create() builds.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_tr", null, "pfc_n_tr", "", "", 
	null, null, "pfc_n_tr")]
	public c__pfc_n_tr pfc_n_tr;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_dssrv", null, "n_cst_dssrv", "", "", 
	null, null, "n_cst_dssrv")]
	public c__n_cst_dssrv n_cst_dssrv;

	// Filled fourth in InitUnInitedVariables. There is no n_cst_sql slot, so this is the only sql
	// helper slot that gets an object.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_sql", null, "pfc_n_cst_sql", "", "", 
	null, null, "pfc_n_cst_sql")]
	public c__pfc_n_cst_sql pfc_n_cst_sql;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_filesrvwin32", null, "pfc_n_cst_filesrvwin32", "", "", 
	null, null, "pfc_n_cst_filesrvwin32")]
	public c__pfc_n_cst_filesrvwin32 pfc_n_cst_filesrvwin32;

	// Filled fifth in InitUnInitedVariables, directly after pfc_n_cst_sql.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_conversion", null, "n_cst_conversion", "", "", 
	null, null, "n_cst_conversion")]
	public c__n_cst_conversion n_cst_conversion;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_dssrv", null, "pfc_n_cst_dssrv", "", "", 
	null, null, "pfc_n_cst_dssrv")]
	public c__pfc_n_cst_dssrv pfc_n_cst_dssrv;

	// Not filled here, and neither is n_cst_trregistration.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_trregistration", null, "pfc_n_cst_trregistration", "", "", 
	null, null, "pfc_n_cst_trregistration")]
	public c__pfc_n_cst_trregistration pfc_n_cst_trregistration;

	// Same class as the Global sqlca but a different field. create() builds only sqlca, so this
	// slot gets no object in this class.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_tr", null, "n_tr", "", "", 
	null, null, "n_tr")]
	public c__n_tr n_tr;

	// Filled sixth in InitUnInitedVariables, after n_cst_dwobjectattrib, which comes second.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_dwobjectattrib", null, "pfc_n_cst_dwobjectattrib", "", "", 
	null, null, "pfc_n_cst_dwobjectattrib")]
	public c__pfc_n_cst_dwobjectattrib pfc_n_cst_dwobjectattrib;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_dwcache", null, "pfc_n_cst_dwcache", "", "", 
	null, null, "pfc_n_cst_dwcache")]
	public c__pfc_n_cst_dwcache pfc_n_cst_dwcache;

	// Filled seventh in InitUnInitedVariables; its namesake n_cst_sqlattrib comes last.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_sqlattrib", null, "pfc_n_cst_sqlattrib", "", "", 
	null, null, "pfc_n_cst_sqlattrib")]
	public c__pfc_n_cst_sqlattrib pfc_n_cst_sqlattrib;

	// Filled eighth in InitUnInitedVariables. It is the only filled slot with no pfc_ namesake in
	// this list.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_dirattrib", null, "n_cst_dirattrib", "", "", 
	null, null, "n_cst_dirattrib")]
	public c__n_cst_dirattrib n_cst_dirattrib;

	// Filled ninth in InitUnInitedVariables, well after n_cst_numerical, which is created first.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_numerical", null, "pfc_n_cst_numerical", "", "", 
	null, null, "pfc_n_cst_numerical")]
	public c__pfc_n_cst_numerical pfc_n_cst_numerical;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_dssrv_multitable", null, "pfc_n_cst_dssrv_multitable", "", "", 
	null, null, "pfc_n_cst_dssrv_multitable")]
	public c__pfc_n_cst_dssrv_multitable pfc_n_cst_dssrv_multitable;

	// Not filled here, and neither is n_ds.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_ds", null, "pfc_n_ds", "", "", 
	null, null, "pfc_n_ds")]
	public c__pfc_n_ds pfc_n_ds;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_trregistration", null, "n_cst_trregistration", "", "", 
	null, null, "n_cst_trregistration")]
	public c__n_cst_trregistration n_cst_trregistration;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "pfc_n_cst_filesrv", null, "pfc_n_cst_filesrv", "", "", 
	null, null, "pfc_n_cst_filesrv")]
	public c__pfc_n_cst_filesrv pfc_n_cst_filesrv;

	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_ds", null, "n_ds", "", "", 
	null, null, "n_ds")]
	public c__n_ds n_ds;

	// The only nv_-prefixed slot; this class does not fill it.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "nv_compression", null, "nv_compression", "", "", 
	null, null, "nv_compression")]
	public c__nv_compression nv_compression;

	// Last slot in the list and the last one InitUnInitedVariables creates.
	[global::Sybase.PowerBuilder.PBVariable(global::Sybase.PowerBuilder.VariableTypeKind.Reference, "n_cst_sqlattrib", null, "n_cst_sqlattrib", "", "", 
	null, null, "n_cst_sqlattrib")]
	public c__n_cst_sqlattrib n_cst_sqlattrib;

	// Overrides the base class's Error property so that the runtime reads and writes the Global
	// error field. It is hidden from the debugger, so the object is shown once, under error.
	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public override global::Sybase.PowerBuilder.PBError Error
	{
		// Returns whatever error currently holds. After destroy() the field still refers to the
		// released object, because destroy() does not clear it.
		get { return this.error; }
		// The cast is to the property's own type, so any PBError, including null, is accepted. It
		// replaces the reference that destroy() will later release.
		set { this.error = (global::Sybase.PowerBuilder.PBError)value; }
	}

	// Same pattern as Error, backed by the message field; hidden from the debugger for the same
	// reason.
	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public override global::Sybase.PowerBuilder.PBMessage Message
	{
		// Returns the current message reference, which, like error, is not cleared by destroy().
		get { return this.message; }
		// Replaces the object destroy() will release, as with Error.
		set { this.message = (global::Sybase.PowerBuilder.PBMessage)value; }
	}

	// Runtime create event: sets AppName and builds the five Global objects through
	// base.CreateInstance, each with an empty argument array. It does not touch the Reference
	// slots; ten of those are filled separately in InitUnInitedVariables.
	[global::Sybase.PowerBuilder.PBEvent("create")]
	public override void create()
	{
		// AppName is declared in the class's PBFieldInfoCollection as a PBString. It gets a fresh
		// PBString with the same text that InitAssembly writes into PBApplication.ApplicationName.
		AppName = new global::Sybase.PowerBuilder.PBString("dotnetxmlapi");
		// message is built first. CreateInstance returns object, so the cast would throw
		// InvalidCastException if another type came back.
		this.message = (global::Sybase.PowerBuilder.PBMessage)base.CreateInstance(typeof(global::Sybase.PowerBuilder.PBMessage), new object[0]);
		// sqlca is cast to the application's own c__n_tr class rather than a runtime base type, so
		// members of that class are available on sqlca directly.
		this.sqlca = (c__n_tr)base.CreateInstance(typeof(c__n_tr), new object[0]);
		this.sqlda = (global::Sybase.PowerBuilder.PBDynamicDescriptionArea)base.CreateInstance(typeof(global::Sybase.PowerBuilder.PBDynamicDescriptionArea), new object[0]);
		this.sqlsa = (global::Sybase.PowerBuilder.PBDynamicStagingArea)base.CreateInstance(typeof(global::Sybase.PowerBuilder.PBDynamicStagingArea), new object[0]);
		// error is built last. Error reads this field, so Error reflects the new object once this
		// line has run.
		this.error = (global::Sybase.PowerBuilder.PBError)base.CreateInstance(typeof(global::Sybase.PowerBuilder.PBError), new object[0]);
	}

	// Releases the five Global objects through PBSession.CurrentSession, read again for each call.
	// If InitSession has switched the current session, the objects go to that session. The release
	// order is sqlca, sqlda, sqlsa, error, message, which is not the creation order. The fields
	// keep their references afterwards.
	[global::Sybase.PowerBuilder.PBEvent("destroy")]
	public override void destroy()
	{
		((global::Sybase.PowerBuilder.IPBSession)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(this.sqlca);
		((global::Sybase.PowerBuilder.IPBSession)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(this.sqlda);
		((global::Sybase.PowerBuilder.IPBSession)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(this.sqlsa);
		((global::Sybase.PowerBuilder.IPBSession)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(this.error);
		((global::Sybase.PowerBuilder.IPBSession)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(this.message);
	}

	// Runs the base class's version first, then creates ten helper objects. Each creation fetches
	// PBSessionBase.GetCurrentSession() again and passes false as the second argument. The results
	// land in the matching slots; every other Reference slot is left as it is.
	public override void InitUnInitedVariables()
	{
		// The base call comes first, so whatever the base class sets up is in place before the ten
		// slots are filled.
		base.InitUnInitedVariables();
		// Pattern for all ten lines: create by type in the current session, then cast to the
		// slot's class. A different returned type raises InvalidCastException, which stops the
		// remaining creations.
		this.n_cst_numerical = (c__n_cst_numerical)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__n_cst_numerical), false);
		this.n_cst_dwobjectattrib = (c__n_cst_dwobjectattrib)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__n_cst_dwobjectattrib), false);
		// pfc_n_cst_conversion is created before n_cst_conversion, and both slots end up filled.
		this.pfc_n_cst_conversion = (c__pfc_n_cst_conversion)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__pfc_n_cst_conversion), false);
		this.pfc_n_cst_sql = (c__pfc_n_cst_sql)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__pfc_n_cst_sql), false);
		this.n_cst_conversion = (c__n_cst_conversion)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__n_cst_conversion), false);
		this.pfc_n_cst_dwobjectattrib = (c__pfc_n_cst_dwobjectattrib)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__pfc_n_cst_dwobjectattrib), false);
		this.pfc_n_cst_sqlattrib = (c__pfc_n_cst_sqlattrib)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__pfc_n_cst_sqlattrib), false);
		// n_cst_dirattrib is filled even though no pfc_ namesake exists in the list.
		this.n_cst_dirattrib = (c__n_cst_dirattrib)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__n_cst_dirattrib), false);
		this.pfc_n_cst_numerical = (c__pfc_n_cst_numerical)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__pfc_n_cst_numerical), false);
		// Final creation. After this line the ten filled slots are n_cst_numerical,
		// n_cst_dwobjectattrib, pfc_n_cst_conversion, pfc_n_cst_sql, n_cst_conversion,
		// pfc_n_cst_dwobjectattrib, pfc_n_cst_sqlattrib, n_cst_dirattrib, pfc_n_cst_numerical and
		// n_cst_sqlattrib.
		this.n_cst_sqlattrib = (c__n_cst_sqlattrib)global::Sybase.PowerBuilder.PBSessionBase.GetCurrentSession().CreateInstance(typeof(c__n_cst_sqlattrib), false);
	}

	// The constructor hands all of its work to _init() and adds nothing of its own.
	public c__dotnetxmlapi()
	{
		// Runs once per instance. The static setup below does not call this constructor directly;
		// it passes the type to CreateSession.
		_init();
	}

	// Empty static constructor. The static fields below have no initializers, so they hold null or
	// false until InitAssembly assigns them, or until other code assigns the public _session and
	// _oldSession.
	static c__dotnetxmlapi()
	{
	}

	// Returns the current PBSession's application object if it is of this class. The as cast makes
	// the result null for any other class instead of throwing.
	public static c__dotnetxmlapi GetCurrentApplication()
	{
		// Reads CurrentSession at call time, so the answer depends on which session InitSession or
		// RestoreOldSession last made current.
		c__dotnetxmlapi application = ((global::Sybase.PowerBuilder.IPBSession)global::Sybase.PowerBuilder.Win.PBSession.CurrentSession).CurrentApplication as c__dotnetxmlapi;
		// The null check comes first so that a missing or foreign application skips the write. The
		// self-reference is filled only while it is still empty.
		if (application != null && application.dotnetxmlapi == null)
		{
			// Example: on the first call the application object's dotnetxmlapi field becomes the
			// object itself; later calls find it set and leave it unchanged.
			application.dotnetxmlapi = application;
		}
		// May be null, so callers have to check before using it.
		return application;
	}

	// MainAssembly as it was before the first setup. It is written only on InitAssembly's
	// first-time path, so RestoreOldSession always restores this first-seen value, however many
	// times sessions are switched afterwards.
	static global::System.Reflection.Assembly _oldAssembly;
	// ApplicationName before the first setup; like _oldAssembly, it is saved once and restored on
	// every RestoreOldSession.
	static System.String _oldAppName;
	// HasPBExtensions before the first setup, saved once alongside the other two.
	static global::System.Boolean _oldHasExt;
	// MainAssembly as read after CreateSession returned, not simply the value assigned before the
	// call. InitSession applies this value on every later entry.
	static global::System.Reflection.Assembly _newAssembly;
	// ApplicationName as read after session creation; InitSession reapplies it.
	static System.String _newAppName;
	// HasPBExtensions as read after session creation; InitSession reapplies it.
	static global::System.Boolean _newHasExt;
	// The one session this class creates. Once it is non-null, InitAssembly stops creating
	// sessions and only switches to this one. If other code sets it before InitAssembly has run,
	// the switch applies _new* values that are still null and false.
	public static global::Sybase.PowerBuilder.Win.PBSession _session;
	// Written by both InitAssembly and InitSession, so it holds the session that was current at
	// the most recent entry. There is only one slot, not a stack.
	public static global::Sybase.PowerBuilder.Win.PBSession _oldSession;

	//Added so PowerBuilder applications compiled to .NET can re-initialise early bound PB window objects in to a specific session and current
	//thread instance.
	//This addition to the generated application class allows winform instances to be created and manipulated from other sessions.
	public static void InitAssembly()
	{
		// The try covers both the reuse path and first-time setup. Any exception ends up in the
		// catch below, and the caller gets no exception.
		try
		{
			// A created session means setup has already happened once, so only the switch is
			// needed.
			if (_session != null)
			{
				// Makes _session current and applies the three settings captured after its
				// creation.
				InitSession(_session);
				// Returning here skips the snapshot, so the _old* settings keep their first-seen
				// values.
				return;
			}
			// The snapshot is taken before any setting is changed, so RestoreOldSession can return
			// to the state before this setup.
			_oldAssembly = global::Sybase.PowerBuilder.PBSessionBase.MainAssembly;
			_oldAppName = global::Sybase.PowerBuilder.PBApplication.ApplicationName;
			_oldHasExt = global::Sybase.PowerBuilder.PBSessionBase.HasPBExtensions;
			// Saves the session current before creation. A later InitSession call overwrites this
			// value.
			_oldSession = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession;

			// These three settings are assigned before CreateSession is called, so they are in
			// effect while the session is created.
			global::Sybase.PowerBuilder.PBApplication.ApplicationName = "dotnetxmlapi";
			global::Sybase.PowerBuilder.PBSessionBase.HasPBExtensions = false;
			// GetExecutingAssembly returns the assembly that contains this code, so the runtime's
			// main assembly is the one holding this application class.
			global::Sybase.PowerBuilder.PBSessionBase.MainAssembly = global::System.Reflection.Assembly.GetExecutingAssembly();
			// Creates the session for this application type with a semicolon-separated list of
			// seven library names, the first named after the application. If this call throws,
			// _session stays null and the next InitAssembly call repeats the whole setup.
			_session = global::Sybase.PowerBuilder.Win.PBSession.CreateSession(typeof(c__dotnetxmlapi), "dotnetxmlapi.pbd;prospcom.pbd;adminobj.pbd;intdw.pbd;intnlobj.pbd;combase.pbd;compfc.pbd");
			// The return value is discarded. The call fills the application's self-reference,
			// acting on whatever session is current after CreateSession returns.
			GetCurrentApplication();
			// Read back after creation rather than copied from the values assigned above, so the
			// _new* values record whatever session creation left in place.
			_newAssembly = global::Sybase.PowerBuilder.PBSessionBase.MainAssembly;
			_newAppName = global::Sybase.PowerBuilder.PBApplication.ApplicationName;
			_newHasExt = global::Sybase.PowerBuilder.PBSessionBase.HasPBExtensions;
		}
		catch (Exception ex)
		{
			// Shows the full exception text (type, message and stack) and then returns normally.
			// The caller can only tell the setup failed by checking the public _session, which is
			// still null if the failure came before it was assigned.
			MessageBox.Show(ex.ToString());
		}
	}

	// Makes the given session current and applies the _new* settings that InitAssembly captured.
	// It records the previous session but does not snapshot the three settings, so
	// RestoreOldSession later restores the values from before the first InitAssembly.
	public static void InitSession(global::Sybase.PowerBuilder.IPBSession session)
	{
		// Overwrites the single saved slot. Example: with session A current, InitSession(S) saves
		// A; a second InitSession(S) before any restore saves S, and RestoreOldSession then leaves
		// S current, so A is no longer recorded.
		_oldSession = global::Sybase.PowerBuilder.Win.PBSession.CurrentSession;
		// Casts the interface to the concrete PBSession, which throws InvalidCastException for
		// another implementation. A null session passes the cast and leaves CurrentSession null.
		global::Sybase.PowerBuilder.Win.PBSession.CurrentSession = (global::Sybase.PowerBuilder.Win.PBSession)session;
		// If InitAssembly has not completed its first-time path, _newAssembly and _newAppName are
		// null and _newHasExt is false, and those values are applied as they are.
		global::Sybase.PowerBuilder.PBSessionBase.MainAssembly = _newAssembly;
		global::Sybase.PowerBuilder.PBApplication.ApplicationName = _newAppName;
		global::Sybase.PowerBuilder.PBSessionBase.HasPBExtensions = _newHasExt;
	}

	// Undoes an entry by InitAssembly or InitSession: puts the saved session back and restores the
	// three settings saved before the first setup.
	public static void RestoreOldSession()
	{
		// A null saved session leaves the current session as it is; only the session restore is
		// guarded.
		if (_oldSession != null)
		{
			// Restores the session recorded by the most recent entry, not necessarily the one from
			// before the first setup.
			global::Sybase.PowerBuilder.Win.PBSession.CurrentSession = _oldSession;
		}
		// The three settings are restored with no check. Calling this before any InitAssembly sets
		// MainAssembly and ApplicationName to null and HasPBExtensions to false.
		global::Sybase.PowerBuilder.PBSessionBase.MainAssembly = _oldAssembly;
		global::Sybase.PowerBuilder.PBApplication.ApplicationName = _oldAppName;
		global::Sybase.PowerBuilder.PBSessionBase.HasPBExtensions = _oldHasExt;
	}
}
