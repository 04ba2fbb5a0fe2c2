/*
 * Converts product item quantities between typed-in text and one stored integer, and back again.
 * setquantity parses text using the public settings (quantitytype 'D' for decimal or 'F' for
 * factored, quantitydecimals, quantityfactor, allowsplit). When it succeeds, it stores the integer
 * and a copy of those settings in the protected fields. getquantity turns the stored integer into
 * text in one of five styles, using the current public settings; it reads the copy only to rescale
 * decimal places. Both methods uppercase quantitytype and change an 'F' type with factor 0 into
 * 'D' with 0 decimals, writing these changes back to the public fields.
 */
using System;
using Sybase.PowerBuilder;

[PBGroup("n_internal_proditemquantity", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 pelradex 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_internal_proditemquantity : c__n_internalobject
{
	/// <summary>
	/// Public settings that callers set before calling setquantity or getquantity.
	/// </summary>
	[PBVariable(VariableTypeKind.instance, "allowsplit", null, "n_internal_proditemquantity")]
	public PBBoolean allowsplit = PBBoolean.DefaultValue;
	[PBVariable(VariableTypeKind.instance, "quantitytype", null, "n_internal_proditemquantity", "D", typeof(PBString), PBModifier.Public, "= 'D'")]
	public PBString quantitytype = "D"; //'D'
	[PBVariable(VariableTypeKind.instance, "quantitydecimals", null, "n_internal_proditemquantity")]
	public PBLong quantitydecimals = PBLong.DefaultValue;
	[PBVariable(VariableTypeKind.instance, "quantityfactor", null, "n_internal_proditemquantity")]
	public PBLong quantityfactor = PBLong.DefaultValue;
	/// <summary>
	/// Copy of the public settings, taken only when setquantity last returned 1.
	/// </summary>
	[PBVariable(VariableTypeKind.instance, "ib_allowsplit", null, "n_internal_proditemquantity", null, null, PBModifier.Protected, "")]
	protected PBBoolean ib_allowsplit = PBBoolean.DefaultValue;
	[PBVariable(VariableTypeKind.instance, "is_quantitytype", null, "n_internal_proditemquantity", null, null, PBModifier.Protected, "")]
	protected PBString is_quantitytype = PBString.DefaultValue;
	[PBVariable(VariableTypeKind.instance, "ii_quantitydecimals", null, "n_internal_proditemquantity", null, null, PBModifier.Protected, "")]
	protected PBLong ii_quantitydecimals = PBLong.DefaultValue;
	[PBVariable(VariableTypeKind.instance, "ii_quantityfactor", null, "n_internal_proditemquantity", null, null, PBModifier.Protected, "")]
	protected PBLong ii_quantityfactor = PBLong.DefaultValue;
	/// <summary>
	/// Stored integer form: a decimal quantity is scaled by 10^decimals, and a factored quantity is
	/// counted in parts of the factor, so 3 whole and 5 parts at factor 12 is 41.
	/// </summary>
	[PBVariable(VariableTypeKind.instance, "il_databasequantity", null, "n_internal_proditemquantity", null, null, PBModifier.Protected, "")]
	protected PBLongLong il_databasequantity = PBLongLong.DefaultValue;
	
	public c__n_internal_proditemquantity()
	{
		this._init();
	}

	/// <summary>
	/// An unbounded any array builds a new instance filled by FromUnboundedAnyArray and yields null
	/// when that returns 0 or less; any other value is cast directly.
	/// </summary>
	public static explicit operator c__n_internal_proditemquantity(PBAny v)
	{
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray _val = (PBUnboundedAnyArray)v.Value;
			c__n_internal_proditemquantity _res = new c__n_internal_proditemquantity();
			if(_res.FromUnboundedAnyArray(_val) > 0)
				return _res;
			else
				return null;
		}
		else
			return (c__n_internal_proditemquantity)v.Value;
	}

	/// <summary>
	/// Returns 1 on success and -1 for a style above 4, an unknown type or non-numeric text; on -1
	/// nothing is stored.
	/// </summary>
	[PBFunction("setquantity", new string[] { "string", "integer", "integer" }, PBModifier.Public, PBFunctionType.function)]
	public virtual PBInt setquantity(PBString formattedquantity, PBInt formatstyle, PBInt roundingstyle)
	{
		// local variables
		PBInt li_retval = PBInt.DefaultValue;
		PBLongLong ll_quantity = PBLongLong.DefaultValue;
		PBLong ll_quantitywhole = PBLong.DefaultValue;
		PBLong ll_quantityfractional = PBLong.DefaultValue;
		PBLong ll_slashposition = PBLong.DefaultValue;


		//Format the quantity for work
		li_retval = 1; //'ok

		if(formatstyle > 4)
			return -1; //bad formatstyle

		// The uppercased type is written back, so the public field changes even when the call
		// fails.
		quantitytype = PBSystemFunctions.Upper(quantitytype);
		if((quantitytype != "F" && quantitytype != "D"))
			return -1; //bad quantity type
		//Trim the passed in formatted quantity
		formattedquantity = PBSystemFunctions.Trim(formattedquantity);

		//If we have a factored decimal but a 0 factor, we are really formatting a decimal.
		if((quantitytype == "F" && quantityfactor == 0))
		{
			// This rewrites the public fields, so later calls keep seeing 'D' with 0 decimals even
			// if a factor is set afterwards.
			quantitytype = "D";
			quantitydecimals = 0;
		}

		if((quantitytype == "D"))
		{
			// The failure is only noted here; the switch still runs, but its result is dropped by
			// the check before storing.
			if(!PBSystemFunctions.IsNumber(formattedquantity))
				li_retval = -1; //bad quantity

			switch((int)(formatstyle))
			{
				case 0: //'Standard
					// Styles 0 and 4 read the text as a whole number with no scaling.
					ll_quantity = PBSystemFunctions.Long(formattedquantity);
					break;
				case 1: //'Round
					// Styles 1 to 3 all round the value scaled by 10^quantitydecimals, so '1.257'
					// with 2 decimals gives 125.7, rounded to 126.
					ll_quantity = (PBLongLong)PBSystemFunctions.Round((PBSystemFunctions.Dec(formattedquantity) * (PBDecimal)PBSystemFunctions.Pow(10, quantitydecimals)).ToPBDecimal(-1), 0);
					break;
				case 2: //'Round Up
					ll_quantity = (PBLongLong)PBSystemFunctions.Round((PBSystemFunctions.Dec(formattedquantity) * (PBDecimal)PBSystemFunctions.Pow(10, quantitydecimals)).ToPBDecimal(-1), 0);
					break;
				case 3: //'Round Down
					ll_quantity = (PBLongLong)PBSystemFunctions.Round((PBSystemFunctions.Dec(formattedquantity) * (PBDecimal)PBSystemFunctions.Pow(10, quantitydecimals)).ToPBDecimal(-1), 0);
					break;
				case 4: //'Exact
					ll_quantity = PBSystemFunctions.Long(formattedquantity);
					break;
			}
		}
		if((quantitytype == "F"))
		{
			// The Round style may get 'whole/parts' text, which is not a number, so the numeric
			// check skips it.
			if((formatstyle != 1 && !PBSystemFunctions.IsNumber(formattedquantity)))
				li_retval = -1;

			switch((int)(formatstyle))
			{
				case 0:
					ll_quantity = PBSystemFunctions.Long(formattedquantity);
					break;
				case 1: //'Round
					// With factor 12, '3/5' splits into 3 and 5 and gives 3*12+5 = 41; plain '2.5'
					// gives 2.5*12 = 30.
					ll_slashposition = PBSystemFunctions.Pos(formattedquantity, "/");
					if(ll_slashposition > 0)
					{
						ll_quantitywhole = PBSystemFunctions.Long(PBSystemFunctions.Trim(PBSystemFunctions.Left(formattedquantity, ll_slashposition - 1)));
						ll_quantityfractional = PBSystemFunctions.Long(PBSystemFunctions.Trim(PBSystemFunctions.Mid(formattedquantity, ll_slashposition + 1, 1000)));
						ll_quantity = (ll_quantitywhole * quantityfactor) + ll_quantityfractional;
					}
					else
						ll_quantity = (PBLongLong)PBSystemFunctions.Round((PBSystemFunctions.Dec(formattedquantity) * quantityfactor).ToPBDecimal(-1), 0);
					break;
				case 2: //'Round Up
					// Styles 2 and 3 round the value times the factor, the same as Round without a
					// slash.
					ll_quantity = (PBLongLong)PBSystemFunctions.Round((PBSystemFunctions.Dec(formattedquantity) * quantityfactor).ToPBDecimal(-1), 0);
					break;
				case 3: //'Round Down
					ll_quantity = (PBLongLong)PBSystemFunctions.Round((PBSystemFunctions.Dec(formattedquantity) * quantityfactor).ToPBDecimal(-1), 0);
					break;
				case 4: //'Exact
					ll_quantity = PBSystemFunctions.Long(formattedquantity);
					break;
			}
		}

		// The value and the settings copy are updated together, so getquantity can tell how the
		// stored integer was scaled.
		if(li_retval > 0)
		{
			il_databasequantity = ll_quantity;
			ib_allowsplit = allowsplit;
			is_quantitytype = quantitytype;
			ii_quantitydecimals = quantitydecimals;
			ii_quantityfactor = quantityfactor;
		}

		return li_retval;
	}

	/// <summary>
	/// Returns an empty string for a style above 4 or an unknown type.
	/// </summary>
	[PBFunction("getquantity", new string[] { "integer" }, PBModifier.Public, PBFunctionType.function)]
	public virtual PBString getquantity(PBInt formatstyle)
	{
		// local variables
		PBInt l = PBInt.DefaultValue;
		PBString ls_formatter = PBString.DefaultValue;
		PBString ls_quantity = PBString.DefaultValue;
		PBLong ll_whole = PBLong.DefaultValue;
		PBLong ll_fraction = PBLong.DefaultValue;
		PBDecimal ld_valuetoformat = new PBDecimal(0);


		if((formatstyle > 4))
			return PBSystemFunctions.String("");

		quantitytype = PBSystemFunctions.Upper(quantitytype);
		if((quantitytype != "D" && quantitytype != "F"))
			return PBSystemFunctions.String("");

		if((quantitytype == "F" && quantityfactor == 0))
		{
			quantitytype = "D";
			quantitydecimals = 0;
		}

		ld_valuetoformat.AssignFrom((PBDecimal)il_databasequantity * new PBDecimal(1.000000m));

		// Rescales when the decimal count changed since storing: 125 stored at 2 decimals, now
		// read at 3, becomes 1250.
		if((quantitytype == "D" && is_quantitytype == "D" && quantitydecimals != ii_quantitydecimals))
			ld_valuetoformat.AssignFrom(ld_valuetoformat * (PBDecimal)PBSystemFunctions.Pow(10, quantitydecimals - ii_quantitydecimals));

		// Style 0 returns the raw stored integer, such as '125', without scaling or separators.
		if((formatstyle == 0))
			ls_quantity = PBSystemFunctions.String(ld_valuetoformat, "##0");
		else
		{
			if((quantitytype == "D"))
			{
				ls_formatter = "#,##0";
				// Digits after the point appear only when decimals exist and splitting is allowed;
				// otherwise the mask is '#,##0'.
				if((quantitydecimals > 0 && allowsplit))
				{
					ls_formatter += ".";
					for(l = 1; l <= quantitydecimals; l++)
					{
						ls_formatter += "0";
					}
				}
				switch((int)(formatstyle))
				{
					case 0:
						ls_quantity = PBSystemFunctions.String(PBSystemFunctions.Round(ld_valuetoformat.ToPBDecimal(-1), 0));
						break;
					case 1:
						// Styles 1 and 2 unscale and round to the decimal count: 125 at 2 decimals
						// gives '1.25'.
						ls_quantity = PBSystemFunctions.String(PBSystemFunctions.Round((ld_valuetoformat * (PBDecimal)PBSystemFunctions.Pow(0.1, quantitydecimals)).ToPBDecimal(-1), (PBInt)quantitydecimals), ls_formatter);
						break;
					case 2:
						ls_quantity = PBSystemFunctions.String(PBSystemFunctions.Round((ld_valuetoformat * (PBDecimal)PBSystemFunctions.Pow(0.1, quantitydecimals)).ToPBDecimal(-1), (PBInt)quantitydecimals), ls_formatter);
						break;
					case 3:
						// Style 3 keeps only whole units: 1.25 gives '1'.
						ls_quantity = PBSystemFunctions.String(PBSystemFunctions.Truncate((ld_valuetoformat * (PBDecimal)PBSystemFunctions.Pow(0.1, quantitydecimals)).ToPBDecimal(-1), 0));
						break;
					case 4:
						// Style 4 returns the fraction digits as an integer: (1.25 - 1) * 100 = 25
						// gives '25'; without splitting it returns '0'.
						if(allowsplit)
							ls_quantity = PBSystemFunctions.String(
								(PBSystemFunctions.Round((ld_valuetoformat * (PBDecimal)PBSystemFunctions.Pow(0.1, quantitydecimals)).ToPBDecimal(-1), (PBInt)quantitydecimals) - 
								PBSystemFunctions.Truncate((ld_valuetoformat * (PBDecimal)PBSystemFunctions.Pow(0.1, quantitydecimals)).ToPBDecimal(-1), 0)) * 
								(PBDecimal)PBSystemFunctions.Pow(10, quantitydecimals)
							);
						else
							ls_quantity = "0";
						break;
				}
			}
			if((quantitytype == "F"))
			{
				// Uses the current quantityfactor: 41 at factor 12 gives whole 3 and fraction
				// (41/12 - 3) * 12 = 5.
				ll_whole = (PBLong)PBSystemFunctions.Truncate((ld_valuetoformat / quantityfactor).ToPBDecimal(-1), 0);
				if(allowsplit)
					ll_fraction = (PBLong)((ld_valuetoformat / quantityfactor - ll_whole) * quantityfactor);
				else
					ll_fraction = 0;
				switch((int)(formatstyle))
				{
					case 0:
						ls_quantity = PBSystemFunctions.String(PBSystemFunctions.Round(ld_valuetoformat.ToPBDecimal(-1), 0));
						break;
					case 1: //'Round
						// Gives '3/5', the same form that setquantity's Round style parses.
						if(allowsplit)
							ls_quantity = PBSystemFunctions.String(ll_whole) + "/" + PBSystemFunctions.String(ll_fraction);
						else
							ls_quantity = PBSystemFunctions.String(ll_whole);
						break;
					case 2: //'Round Up
						// Style 2 returns the plain quotient 41/12 as decimal text.
						ls_quantity = PBSystemFunctions.String(ld_valuetoformat / quantityfactor);
						break;
					case 3: //'Round Down
						// Style 3 gives the whole part '3', and style 4 below gives the parts '5'.
						ls_quantity = PBSystemFunctions.String(ll_whole);
						break;
					case 4: //'Exact
						ls_quantity = PBSystemFunctions.String(ll_fraction);
						break;
				}
			}
		}
		return ls_quantity;
	}


	[PBEvent("create")]
	public override void create()
	{
		// Only forwards to the base class event.
		base.create();
	}

	[PBEvent("destroy")]
	public override void destroy()
	{
		base.destroy();
	}

}
