/*
 * Builds the WHERE-clause fragment for a quick search on one kind of record. getquicksearch picks
 * a per-type builder from the object type string. Each builder doubles the single quotes in the
 * adjusted text through escapequotes and wraps it in a full-text CONTAINS predicate over that
 * type's searchable columns. For most types, when the caller asks for ids and the raw text passes
 * IsNumber, the builder also ORs in an equality test on the record's key column. The builders
 * share no state, so any of them can be called directly and in any order.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

[PBGroup("n_internal_quicksearchsql", PBGroupType.UOContains, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_internal_quicksearchsql : c__n_internalobject
{
	// from var <io_string>
	[PBVariable(VariableTypeKind.Instance, "io_string", null, "n_internal_quicksearchsql", null, null, PBModifier.Protected, "")]
	protected c__n_cst_string io_string = ((c__n_cst_string)PBSession.GetCurrentSession().CreateInstance(typeof(c__n_cst_string)));

	// from fun <getquicksearch>
	[PBFunction("getquicksearch",new string[]{"string","string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearch(PBString objecttype, PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		// Every branch below assigns this variable, so the result is always either a builder's
		// output or the empty string from the final else.
		PBString quicksearchsql = PBString.DefaultValue;

		// Types are matched against literal names one after another, and the first match wins. Two
		// types accept a second name that routes to the same builder: campaignac/campaignactivity
		// and quote/quotehdr.
		if (objecttype == new PBString("campaign"))
		{
			// Each builder receives the three inputs unchanged. The raw searchtext decides which
			// clauses are produced, while adjustedsearchtext is the text placed inside the
			// CONTAINS literal.
			quicksearchsql=getquicksearchcampaign(searchtext, adjustedsearchtext, includeid);
		}
		else if ((bool)((objecttype == new PBString("campaignac")) || (objecttype == new PBString("campaignactivity"))))
		{
			quicksearchsql=getquicksearchcampaignactivity(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("company"))
		{
			quicksearchsql=getquicksearchcompany(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("contact"))
		{
			quicksearchsql=getquicksearchcontact(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("division"))
		{
			quicksearchsql=getquicksearchdivision(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("document"))
		{
			// The document builder searches the widest column list of all the types, because its
			// view carries company, division, contact, lead, quote and problem columns.
			quicksearchsql=getquicksearchdocument(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("inventory"))
		{
			quicksearchsql=getquicksearchinventory(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("lead"))
		{
			quicksearchsql=getquicksearchlead(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("mailmerge"))
		{
			quicksearchsql=getquicksearchmailmerge(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("pledger"))
		{
			// The pledger builder yields only a CONTAINS clause, whatever includeid holds.
			quicksearchsql=getquicksearchpledger(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("problem"))
		{
			quicksearchsql=getquicksearchproblem(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("prodcatg"))
		{
			// The prodcatg and proditem builders attach an obsolete = 0 filter to their text
			// clause. A caller that needs obsolete rows cannot get them through this path.
			quicksearchsql=getquicksearchprodcatg(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("proditem"))
		{
			quicksearchsql=getquicksearchproditem(searchtext, adjustedsearchtext, includeid);
		}
		else if ((bool)((objecttype == new PBString("quote")) || (objecttype == new PBString("quotehdr"))))
		{
			// The quote builder tests its key on the quotehdr table, which is the second name
			// accepted here.
			quicksearchsql=getquicksearchquote(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("sledger"))
		{
			quicksearchsql=getquicksearchsledger(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("contract"))
		{
			quicksearchsql=getquicksearchcontract(searchtext, adjustedsearchtext, includeid);
		}
		else if (objecttype == new PBString("contractschedule"))
		{
			quicksearchsql=getquicksearchcontractschedule(searchtext, adjustedsearchtext, includeid);
		}
		else
		{
			// An unrecognised type yields the empty string. A caller can check Len of the result
			// to tell that no filter applies.
			quicksearchsql=new PBString("");
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchcampaign>
	[PBFunction("getquicksearchcampaign",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchcampaign(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		// Quotes are doubled before the text is embedded between single quotes. For example, it's
		// becomes it''s, so the literal ends where the closing quote is appended.
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		// ls_quote is the single quote that opens and closes the CONTAINS search literal.
		ls_quote=new PBChar('\'');

		// The column list becomes the first argument of CONTAINS. A campaign is searched on its
		// description alone.
		ls_containsstr=new PBString("\"campaign\".\"description\"");

		// The guard tests the raw searchtext, not the adjusted text. With an empty search no
		// CONTAINS clause is built, and quicksearchsql keeps its default value.
		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			// For example, adjusted text spring gives CONTAINS ("campaign"."description",
			// 'spring').
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		// The key test needs both includeid true and a raw text that passes IsNumber. The raw text
		// is appended without quotes, which is why it must pass that check first.
		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			// " OR " is inserted only when a CONTAINS clause already exists. The fragment
			// therefore never starts with OR, and without a text clause it is the bare equality.
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// With searchtext 42 and includeid true, the result is CONTAINS
			// ("campaign"."description", '42') OR "DBA"."campaign"."campaignid" = 42. The key
			// column is owner-qualified while the CONTAINS columns are not, so the caller's FROM
			// clause must make both names resolvable.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"campaign\".\"campaignid\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchcampaignactivity>
	[PBFunction("getquicksearchcampaignactivity",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchcampaignactivity(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// The text columns come from mv_campaignactivity, but the key test below names
		// "DBA"."campaignactivity". The caller's query must expose both the view and the table
		// under those names.
		ls_containsstr=new PBString("\"mv_campaignactivity\".\"camp_desc\", \"mv_campaignactivity\".\"campact_desc\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The key column is campaignactivityid. The numeric raw text is compared without
			// quotes.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"campaignactivity\".\"campaignactivityid\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchcompany>
	[PBFunction("getquicksearchcompany",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchcompany(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// A company is searched on its name, alternative reference and synonyms.
		ls_containsstr=new PBString("\"company\".\"compname\", \"company\".\"altref\", \"company\".\"synonyms\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// With searchtext 7 and includeid true, the fragment ends in OR
			// "DBA"."company"."compno" = 7.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"company\".\"compno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchcontact>
	[PBFunction("getquicksearchcontact",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchcontact(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Thirteen mv_contact columns are assembled from four concatenated pieces, and each piece
		// except the last ends with ", ". A column added at the end of a piece must keep that
		// trailing separator, or two names will run together.
		ls_containsstr=new PBString("\"mv_contact\".\"compname\", \"mv_contact\".\"comp_altref\", \"mv_contact\".\"comp_synonyms\", ") + new PBString("\"mv_contact\".\"divname\", \"mv_contact\".\"oprano\", \"mv_contact\".\"div_altref\", \"mv_contact\".\"div_synonyms\", ") + new PBString("\"mv_contact\".\"surname\", \"mv_contact\".\"forename\", \"mv_contact\".\"email\", \"mv_contact\".\"secretaryemail\", \"mv_contact\".\"cont_synonyms\", ") + new PBString("\"mv_contact\".\"postcode\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The key test uses "DBA"."contact"."contno" rather than the view, so the caller's
			// query must join the contact table as well as mv_contact.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"contact\".\"contno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchcontract>
	[PBFunction("getquicksearchcontract",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchcontract(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// A contract is searched on its description column only.
		ls_containsstr=new PBString("\"contract\".\"contractdesc\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// With includeid and numeric text, the contract key contractid is matched with an
			// unquoted equality.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"contract\".\"contractid\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchcontractschedule>
	[PBFunction("getquicksearchcontractschedule",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchcontractschedule(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// A contract schedule is searched on its description and its customer reference.
		ls_containsstr=new PBString("\"contractschedule\".\"scheduledesc\", \"contractschedule\".\"custref\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The key column here is scheduleid.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"contractschedule\".\"scheduleid\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchdivision>
	[PBFunction("getquicksearchdivision",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchdivision(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Eight mv_division columns are used: the company and division columns that the contact
		// list also holds, plus postcode.
		ls_containsstr=new PBString("\"mv_division\".\"compname\", \"mv_division\".\"comp_altref\", \"mv_division\".\"comp_synonyms\", ") + new PBString("\"mv_division\".\"divname\", \"mv_division\".\"oprano\", \"mv_division\".\"div_altref\", \"mv_division\".\"div_synonyms\", ") + new PBString("\"mv_division\".\"postcode\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The division key is divno on the base division table.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"division\".\"divno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchdocument>
	[PBFunction("getquicksearchdocument",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchdocument(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Twenty-two mv_document columns are assembled from seven pieces. Every piece but the last
		// ends with ", ", and a change to any piece must keep that separator.
		ls_containsstr=new PBString("\"mv_document\".\"compname\", \"mv_document\".\"comp_altref\", \"mv_document\".\"comp_synonyms\", ") + new PBString("\"mv_document\".\"divname\", \"mv_document\".\"oprano\", \"mv_document\".\"div_altref\", \"mv_document\".\"div_synonyms\", ") + new PBString("\"mv_document\".\"surname\", \"mv_document\".\"forename\", \"mv_document\".\"email\", \"mv_document\".\"secretaryemail\", \"mv_document\".\"cont_synonyms\", ") + new PBString("\"mv_document\".\"lead_desc\", \"mv_document\".\"lead_altref\", \"mv_document\".\"lead_synonyms\", ") + new PBString("\"mv_document\".\"quotedesc\", \"mv_document\".\"ordernumber\", \"mv_document\".\"customerorderref\", \"mv_document\".\"quote_synonyms\", ") + new PBString("\"mv_document\".\"probdesc\", \"mv_document\".\"prob_synonyms\", ") + new PBString("\"mv_document\".\"description\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The document key is documentno, owner-qualified like the other key tests.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"document\".\"documentno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchinventory>
	[PBFunction("getquicksearchinventory",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchinventory(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Inventory is searched on its description and serial number.
		ls_containsstr=new PBString("\"inventory\".\"inventorydesc\", \"inventory\".\"serialno\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// A numeric search with includeid also matches inventoryid directly.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"inventory\".\"inventoryid\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchlead>
	[PBFunction("getquicksearchlead",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchlead(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Fifteen mv_lead columns are used: the company, division and contact groups plus the
		// three lead columns.
		ls_containsstr=new PBString("\"mv_lead\".\"compname\", \"mv_lead\".\"comp_altref\", \"mv_lead\".\"comp_synonyms\", ") + new PBString("\"mv_lead\".\"divname\", \"mv_lead\".\"oprano\", \"mv_lead\".\"div_altref\", \"mv_lead\".\"div_synonyms\", ") + new PBString("\"mv_lead\".\"surname\", \"mv_lead\".\"forename\", \"mv_lead\".\"email\", \"mv_lead\".\"secretaryemail\", \"mv_lead\".\"cont_synonyms\", ") + new PBString("\"mv_lead\".\"lead_desc\", \"mv_lead\".\"lead_altref\", \"mv_lead\".\"lead_synonyms\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The lead key is leadno on the base lead table.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"lead\".\"leadno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchmailmerge>
	[PBFunction("getquicksearchmailmerge",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchmailmerge(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// A mail merge is searched on the campaign, campaign activity and merge descriptions held
		// in mv_mailmerge.
		ls_containsstr=new PBString("\"mv_mailmerge\".\"camp_desc\", \"mv_mailmerge\".\"campact_desc\", \"mv_mailmerge\".\"mm_desc\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The key column is mailmergeid.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"mailmerge\".\"mailmergeid\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchpledger>
	[PBFunction("getquicksearchpledger",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchpledger(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// pledgerid is itself one of the CONTAINS columns, so an id typed by the user is looked up
		// through the full-text search.
		ls_containsstr=new PBString("\"pledger\".\"pledgerid\", \"pledger\".\"name\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		// The result holds the CONTAINS clause when text was given, and otherwise the default
		// value.
		return quicksearchsql;
	}

	// from fun <getquicksearchproblem>
	[PBFunction("getquicksearchproblem",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchproblem(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Seventeen mv_problem columns are used: the company, division, contact and lead groups
		// plus the two problem columns.
		ls_containsstr=new PBString("\"mv_problem\".\"compname\", \"mv_problem\".\"comp_altref\", \"mv_problem\".\"comp_synonyms\", ") + new PBString("\"mv_problem\".\"divname\", \"mv_problem\".\"oprano\", \"mv_problem\".\"div_altref\", \"mv_problem\".\"div_synonyms\", ") + new PBString("\"mv_problem\".\"surname\", \"mv_problem\".\"forename\", \"mv_problem\".\"email\", \"mv_problem\".\"secretaryemail\", \"mv_problem\".\"cont_synonyms\", ") + new PBString("\"mv_problem\".\"lead_desc\", \"mv_problem\".\"lead_altref\", \"mv_problem\".\"lead_synonyms\", ") + new PBString("\"mv_problem\".\"probdesc\", \"mv_problem\".\"prob_synonyms\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The problem key is probno.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"problem\".\"probno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchprodcatg>
	[PBFunction("getquicksearchprodcatg",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchprodcatg(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// A product category is searched on its category code and its description.
		ls_containsstr=new PBString("\"prodcatg\".\"prodcateg\", \"prodcatg\".\"categdesc\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			// The obsolete filter is appended inside the same branch, so an empty search returns
			// the default value with no filter at all. Nothing is ORed here, so the AND applies to
			// the whole CONTAINS predicate.
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(") AND prodcatg.obsolete = 0");
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchproditem>
	[PBFunction("getquicksearchproditem",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchproditem(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBString ls_websearch;
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Seven base product columns are listed, and the last of them carries no trailing
		// separator.
		ls_containsstr=new PBString("\"proditem\".\"proddesc\", \"proditem\".\"prodref\", \"proditem\".\"altref1\", \"proditem\".\"altref2\", ") + new PBString("\"proditem\".\"altref3\", \"proditem\".\"altref4\", \"proditem\".\"barcode\"");

		// The system option is read on every call, so a change to it affects the next search.
		ls_websearch=getappobj().getsystemoption(new PBString("quick search on proditem web fields"));

		// Only the exact value 1 turns the extra columns on. Any other value leaves the base list
		// unchanged.
		if ((ls_websearch) == (new PBString("1")))
		{
			// The appended text starts with ", " because the base list ends without a separator.
			// The list then holds ten columns.
			ls_containsstr=ls_containsstr + (new PBString(", \"proditem\".\"webprodref\", \"proditem\".\"webproddesc\", \"proditem\".\"webprodextdesc\""));
		}

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			// With the option on and text widget, the result is CONTAINS (ten columns, 'widget')
			// AND "proditem"."obsolete" = 0.
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(") AND \"proditem\".\"obsolete\" = 0");
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchquote>
	[PBFunction("getquicksearchquote",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchquote(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// Nineteen mv_quote columns are used: the company, division, contact and lead groups plus
		// four quote columns, which include the order number and customer order reference.
		ls_containsstr=new PBString("\"mv_quote\".\"compname\", \"mv_quote\".\"comp_altref\", \"mv_quote\".\"comp_synonyms\", ") + new PBString("\"mv_quote\".\"divname\", \"mv_quote\".\"oprano\", \"mv_quote\".\"div_altref\", \"mv_quote\".\"div_synonyms\", ") + new PBString("\"mv_quote\".\"surname\", \"mv_quote\".\"forename\", \"mv_quote\".\"email\", \"mv_quote\".\"secretaryemail\", \"mv_quote\".\"cont_synonyms\", ") + new PBString("\"mv_quote\".\"lead_desc\", \"mv_quote\".\"lead_altref\", \"mv_quote\".\"lead_synonyms\", ") + new PBString("\"mv_quote\".\"quotedesc\", \"mv_quote\".\"ordernumber\", \"mv_quote\".\"customerorderref\", \"mv_quote\".\"quote_synonyms\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		if ((bool)((includeid) & (PBSystemFunctions.IsNumber(searchtext))))
		{
			if (PBSystemFunctions.Len(quicksearchsql) > new PBInt(0))
			{
				quicksearchsql=quicksearchsql + new PBString(" OR ");
			}

			// The quote key is tested on "DBA"."quotehdr"."quoteno" rather than on the view.
			quicksearchsql=quicksearchsql + new PBString("\"DBA\".\"quotehdr\".\"quoteno\" = ") + searchtext;
		}

		return quicksearchsql;
	}

	// from fun <getquicksearchsledger>
	[PBFunction("getquicksearchsledger",new string[]{"string","string","boolean"}, PBModifier.Public, PBFunctionType.FunctionPublic)]
	public virtual PBString getquicksearchsledger(PBString searchtext, PBString adjustedsearchtext, PBBoolean includeid)
	{
		PBString quicksearchsql = PBString.DefaultValue;
		adjustedsearchtext = escapequotes(adjustedsearchtext);
		PBChar ls_quote;
		PBString ls_containsstr;

		ls_quote=new PBChar('\'');

		// As with pledger, sledgerid is one of the CONTAINS columns, and only the text predicate
		// is built.
		ls_containsstr=new PBString("\"sledger\".\"sledgerid\", \"sledger\".\"name\"");

		if (PBSystemFunctions.Len(searchtext) > new PBInt(0))
		{
			quicksearchsql=new PBString("CONTAINS (") + ls_containsstr + new PBString(", ") + ls_quote + adjustedsearchtext + ls_quote + new PBString(")");
		}

		return quicksearchsql;
	}

	/// <summary>
	/// Takes the text as a string and returns a new PBString with every single quote doubled, so
	/// the text can sit inside a single-quoted SQL literal. When the string form is null, the input
	/// is handed back unchanged.
	/// </summary>
	private PBString escapequotes(PBString text)
	{
		string value = text.ToString();
		// A null string cannot be searched and replaced, so the original value is returned as it
		// is.
		if (value == null)
		{
			return text;
		}

		// The replacement covers every occurrence, so a quote that is already doubled becomes four
		// quotes. This means the method must run only once on a given text.
		return new PBString(value.Replace("'", "''"));
	}

	// from event <create>
	[PBEvent("create")]
	public override void create()
	{
		// The create event only defers to the ancestor's create.
		base.create();
	}

	// from event <destroy>
	[PBEvent("destroy")]
	public override void destroy()
	{
		// The destroy event only defers to the ancestor's destroy.
		base.destroy();
	}

	/// <summary>
	/// Every new instance runs _init before any builder is called.
	/// </summary>
	public c__n_internal_quicksearchsql()
	{
		_init();
	}

	/// <summary>
	/// Converts a PBAny to this class in one of two ways, depending on what the PBAny holds.
	/// </summary>
	public static explicit operator c__n_internal_quicksearchsql(PBAny v)
	{
		// When the value is an unbounded any-array, a new instance is created and filled from it.
		if (v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray arr = (PBUnboundedAnyArray) v.Value;
			c__n_internal_quicksearchsql retVal = new c__n_internal_quicksearchsql();
			// A fill result above zero counts as success. Zero or a negative result gives null
			// instead of a partly filled object.
			if (retVal.FromUnboundedAnyArray(arr) > 0)
				return retVal;
			else
				return null;
		}
		else
			return (c__n_internal_quicksearchsql) v.Value;
	}
}
