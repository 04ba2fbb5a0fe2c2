/*
 * Holds the licensing state of one object instance. That state is a license key, the number of
 * licensed users of each kind, two verification switches, an edition number, two expiry dates and
 * one availability flag per application module, plus an encryptor helper and a constant alphabet
 * string. Every instance field starts at its type's default value, and none of them is assigned
 * here. A new instance is built through the constructor, which delegates to _init. An instance can
 * also be obtained from a PBAny through an explicit conversion, which either rebuilds it from an
 * unbounded any array or casts the wrapped value.
 */
using Sybase.PowerBuilder;

// n_internal_licensing
[PBGroup("n_internal_licensing", PBGroupType.FileInLibrary, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal partial class c__n_internal_licensing : c__n_internalobject {
	/// <summary>
	/// Each PBVariable attribute carries the PowerBuilder-side variable name, owning object and
	/// access level for the field beneath it. The encryptor is created through the current
	/// PowerBuilder session's CreateInstance rather than with new. C# runs field initializers
	/// before the base constructor. That means a session must already be current when this class is
	/// instantiated, and the encryptor exists before base() and _init run.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "in_encryptor", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected c__n_encryptor in_encryptor = (c__n_encryptor)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_encryptor));

	/// <summary>
	/// The license key text starts as the PBString default and is not set anywhere in this class
	/// body.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_licensekey", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBString is_licensekey = PBString.DefaultValue;

	/// <summary>
	/// The four user counts are kept separately per kind of user (network, mobile, PDA and eCRM).
	/// Each starts at the PBLong default until something assigns it.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "il_numnetworkusers", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBLong il_numnetworkusers = PBLong.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "il_nummobileusers", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBLong il_nummobileusers = PBLong.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "il_numpdausers", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBLong il_numpdausers = PBLong.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "il_numecrmusers", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBLong il_numecrmusers = PBLong.DefaultValue;

	/// <summary>
	/// The network and drive verification switches are independent booleans, so both, one or
	/// neither may be set at once.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_usingnetworkverification", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_usingnetworkverification = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_usingdriveverification", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_usingdriveverification = PBBoolean.DefaultValue;

	/// <summary>
	/// The edition is stored as a bare PBInt. No mapping from number to edition is defined here.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ii_edition", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBInt ii_edition = PBInt.DefaultValue;

	/// <summary>
	/// The expiry date starts at the PBDate default.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "id_expirydate", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBDate id_expirydate = PBDate.DefaultValue;

	/// <summary>
	/// This second expiry date is held apart from id_expirydate. Reading one never changes the
	/// other.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "id_tempexpirydate", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBDate id_tempexpirydate = PBDate.DefaultValue;

	/// <summary>
	/// From here on, each module has its own availability boolean starting at the PBBoolean
	/// default. Code that checks a module reads only that module's field, so adding a module means
	/// adding another field of the same shape.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_generalcontactmanagement", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_generalcontactmanagement = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_b2bcontact", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_b2bcontact = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_b2ccontact", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_b2ccontact = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_telephony", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_telephony = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_documentmanager", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_documentmanager = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_campaignmanager", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_campaignmanager = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_salesledgerintegration", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_salesledgerintegration = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_saleshistory", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_saleshistory = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_purchaseledgerintegration", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_purchaseledgerintegration = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_purchasehistory", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_purchasehistory = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_productsandpricing", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_productsandpricing = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_salesleadtracker", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_salesleadtracker = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_quotationengine", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_quotationengine = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_salesorderprocessing", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_salesorderprocessing = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_problemtracker", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_problemtracker = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_infobasesearching", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_infobasesearching = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_problemanalysismatrix", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_problemanalysismatrix = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_servicecontracts", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_servicecontracts = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_advancedrelationships", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_advancedrelationships = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_screencustomiser", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_screencustomiser = PBBoolean.DefaultValue;

	/// <summary>
	/// The rtdt flag follows the same pattern as the other module flags.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_rtdt", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_rtdt = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_xmlapi", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_xmlapi = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_reportwriter", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_reportwriter = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_inventory", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_inventory = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_eventsandtrainingmanager", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_eventsandtrainingmanager = PBBoolean.DefaultValue;

	[PBVariable(VariableTypeKind.Instance, "ib_moduleavailable_job", null, "n_internal_licensing", null, null, PBModifier.Private, "")]
	protected PBBoolean ib_moduleavailable_job = PBBoolean.DefaultValue;

	/// <summary>
	/// Unlike the instance fields, this is a static constant shared by every instance. Its
	/// PBVariable attribute repeats the initial value and the PowerBuilder initializer text
	/// alongside the C# initializer, so the two must be changed together to stay consistent.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "is_alphachars", null, "n_internal_licensing", "ABCDEFGHIJKLMNOPQRSTUVWXYZ", typeof(PBString), PBModifier.Public, "= \"ABCDEFGHIJKLMNOPQRSTUVWXYZ\"")]
	[PBConstant]
	protected static PBString is_alphachars = new PBString("ABCDEFGHIJKLMNOPQRSTUVWXYZ");

	/// <summary>
	/// Running base() first and then _init keeps the parent class's setup ahead of this class's own
	/// initialization.
	/// </summary>
	public c__n_internal_licensing() : base() {
		this._init();
	}
	/// <summary>
	/// Converts a PowerBuilder any value into this class, handling two cases: an unbounded any
	/// array payload or an already-typed payload.
	/// </summary>
	public static explicit operator c__n_internal_licensing(PBAny v) {
		// An unbounded any array is not an instance of this class, so it cannot simply be cast. A
		// new object is built and filled from the array instead.
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray unboundedarr = (PBUnboundedAnyArray)v.Value;
			c__n_internal_licensing newobj = new c__n_internal_licensing();
			// FromUnboundedAnyArray reports success with a result greater than zero. If it returns
			// zero or a negative number, the partly filled object is dropped and the conversion
			// yields null, so callers must be ready for a null result.
			return (newobj.FromUnboundedAnyArray(unboundedarr) > 0 ? newobj : null);
		} else {
			// Any payload other than an unbounded any array is cast directly rather than rebuilt,
			// so v.Value must already hold this class or a subclass.
			return (c__n_internal_licensing)v.Value;
		}
	}
}
