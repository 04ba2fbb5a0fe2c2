/*
 * Exposes contactb2c operations (load by contact id, adding a note and reading the notepad) by
 * delegating each to a c__n_intdata_contactb2c internal object. getinternalcontact casts the
 * object returned by getbaseinternalobject. That method creates an internal object when no valid
 * one is held and passes it to setbaseinternalobject, so any of these methods can be the first
 * call. The explicit PBAny conversion rebuilds an instance from an unbounded any array or casts
 * the stored value.
 */
using Sybase.PowerBuilder;
using System.Windows.Forms;
using System.ComponentModel.Design;
[Sybase.PowerBuilder.PBGroupAttribute("n_comdata_contactb2c", Sybase.PowerBuilder.PBGroupType.NVO, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comdata_contactb2c:c__n_comdataobj_detail {

	[Sybase.PowerBuilder.PBFunctionAttribute("load", new string[] {"long"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBLong load( Sybase.PowerBuilder.PBLong contactid){
		return getinternalcontact().load(contactid);
	}
	/// <summary>
	/// Only the single-argument addnote is offered here; the note string is passed on and the
	/// internal PBInt result returned unchanged.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("addnote", new string[] {"string"}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBInt addnote( Sybase.PowerBuilder.PBString note){
		return getinternalcontact().addnote(note);
	}
	/// <summary>
	/// Returns the notepad text exactly as the internal object gives it; this wrapper changes
	/// nothing.
	/// </summary>
	[Sybase.PowerBuilder.PBFunctionAttribute("getnotepad", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual Sybase.PowerBuilder.PBString getnotepad(){
		return getinternalcontact().getnotepad();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getinternalcontact", new string[] {}, Sybase.PowerBuilder.PBModifier.privat, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public  virtual c__n_intdata_contactb2c getinternalcontact(){
		return (c__n_intdata_contactb2c)getbaseinternalobject();
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getnewinternalobjectname", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override Sybase.PowerBuilder.PBString getnewinternalobjectname(){
		return new Sybase.PowerBuilder.PBString("n_intdata_contactb2c");
	}
	[Sybase.PowerBuilder.PBFunctionAttribute("getbaseinternalobject", new string[] {}, Sybase.PowerBuilder.PBModifier.@protected, Sybase.PowerBuilder.PBFunctionType.eventorfunction)]
	public override c__n_internalobject getbaseinternalobject(){
		// IsValid rejects null and destroyed objects alike, so both trigger creation of a new
		// internal object.
		if ( ! Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_baseinternalobject) ) {
			io_baseinternalobject = (c__n_intdata_contactb2c)CreateInstance(typeof(c__n_intdata_contactb2c), new object[0]);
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
	public c__n_comdata_contactb2c() {
		_init();
	}

	public static explicit operator c__n_comdata_contactb2c(Sybase.PowerBuilder.PBAny v) {
		PBUnboundedAnyArray unboundedArray = v.Value as PBUnboundedAnyArray;
		if (unboundedArray is object) {
			c__n_comdata_contactb2c newObject = new c__n_comdata_contactb2c();
			// A FromUnboundedAnyArray result of 0 or less yields null rather than the new object.
			return ((int)newObject.FromUnboundedAnyArray(unboundedArray)) <= 0 ? (c__n_comdata_contactb2c) null : newObject;
		}

		// A non-array value of another type throws InvalidCastException here.
		return (c__n_comdata_contactb2c)v.Value;
	}
}
