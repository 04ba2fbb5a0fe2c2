/*
 * Exposes contact operations (loading by id, adding notes and reading the notepad) by forwarding
 * each call to an internal contact object. Every such method goes through getinternalcontact,
 * which casts the result of getbaseinternalobject. That method creates a c__n_intdata_contact
 * whenever it holds no valid object and passes it to setbaseinternalobject, so no setup call is
 * needed before load or addnote. The explicit PBAny conversion either rebuilds an instance from an
 * unbounded any array or casts the stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contact", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contact:c__n_comdataobj_detail {

	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong contactid){
		return getinternalcontact().load(contactid);
	}
	/// <summary>
	/// The three addnote overloads differ only in how many fields they pass on, and each returns
	/// the internal object's PBInt result unchanged.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("addnote", new string[] {"string"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBInt addnote( Sybase.PowerBuilder.PBString note){
		return getinternalcontact().addnote(note);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getnotepad", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBString getnotepad(){
		return getinternalcontact().getnotepad();
	}
	/// <summary>
	/// The cast expects the held internal object to be a c__n_intdata_contact; an object of another
	/// type makes it throw InvalidCastException.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternalcontact", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contact getinternalcontact(){
		return (c__n_intdata_contact)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("addnote", new string[] {"string","string"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBInt addnote( Sybase.PowerBuilder.PBString note, Sybase.PowerBuilder.PBString spokecode){
		return getinternalcontact().addnote(note, spokecode);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("addnote", new string[] {"string","string","string","date","time"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBInt addnote( Sybase.PowerBuilder.PBString note, Sybase.PowerBuilder.PBString spokecode, Sybase.PowerBuilder.PBString recalluser, Sybase.PowerBuilder.PBDate recalldate, Sybase.PowerBuilder.PBTime recalltime){
		return getinternalcontact().addnote(note, spokecode, recalluser, recalldate, recalltime);
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getnewinternalobjectname", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override Sybase.PowerBuilder.PBString getnewinternalobjectname(){
		return new Sybase.PowerBuilder.PBString("n_intdata_contact");
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		// IsValid is false for null and for a destroyed object, so either case leads to a new
		// internal object.
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contact)CreateInstance(typeof(c__n_intdata_contact), new object[0]);
			setbaseinternalobject(io_baseinternalobject);
		}

		return io_baseinternalobject;
	}
	[Sybase.PowerBuilder.PBEventAttribute("create")]
	public override void create() {
		base.create();
	}
	[Sybase.PowerBuilder.PBEventAttribute("destroy")]
	public override void destroy() {
		base.destroy();
	}
	public c__n_comdata_contact() {
		_init();
	}

	public static explicit operator c__n_comdata_contact(Sybase.PowerBuilder.PBAny v) {
		var unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			var newObject = new c__n_comdata_contact();
			// A FromUnboundedAnyArray result of 0 or less discards the new object and yields null;
			// values above zero return the filled object.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contact) null : newObject;
		}

		// Any non-array value is cast as is: null stays null and an object of another type throws
		// InvalidCastException.
		return (c__n_comdata_contact)v.Value;
	}
}
