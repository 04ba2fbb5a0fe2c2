/*
 * Forwards each document operation to one late-bound OLE object by method name. The operations are
 * loading by id, importing, exporting, opening, viewing and measuring compressed file sizes.
 * getinternalobject connects io_docblob on first use. Each wrapper passes the method name, the
 * argument count and the arguments packed into an unbounded any-array, then casts the returned
 * value to its declared type. All wrappers call the same io_docblob, so they act on one OLE
 * instance while it stays valid.
 */
using Sybase.PowerBuilder;

[PBGroup("n_comobj_documentblob", PBGroupType.Object, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 xyz 2. full build\\prospcom.pbl", null, "dotnetxmlapi")]
internal partial class c__n_comobj_documentblob : c__n_comobj
{
	/// <summary>
	/// Empty until getinternalobject first runs; after that it holds the connected OLE object.
	/// </summary>
	[PBVariable(VariableTypeKind.Instance, "io_docblob", null, "n_comobj_documentblob", null, null, PBModifier.None, "")]
	public PBOleObject io_docblob;
	
	[PBFunction("load", new string[] {"long"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt load(PBLong documentid)
	{
		// The count in the second argument must match the number of values packed into the array,
		// here the single document id. The trailing True is passed on every call in this class.
		return (PBInt) (getinternalobject().__invoke_method(new PBString("load"), new PBUInt((ushort) (1)), new PBUnboundedAnyArray(documentid), PBBoolean.True));
	}
	
	[PBFunction("getcompressedfilesize", new string[] {"string"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBLong getcompressedfilesize(PBString sourcefilename)
	{
		// The returned value is cast to PBLong, so the OLE method has to return something
		// convertible to a long.
		return (PBLong) (getinternalobject().__invoke_method(new PBString("getcompressedfilesize"), new PBUInt((ushort) (1)), new PBUnboundedAnyArray(sourcefilename), PBBoolean.True));
	}
	
	[PBFunction("getcompressedfilesizekb", new string[] {"string"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBLong getcompressedfilesizekb(PBString sourcefilename)
	{
		// Shaped like getcompressedfilesize, but it calls the method whose name ends in kb.
		return (PBLong) (getinternalobject().__invoke_method(new PBString("getcompressedfilesizekb"), new PBUInt((ushort) (1)), new PBUnboundedAnyArray(sourcefilename), PBBoolean.True));
	}
	
	[PBFunction("getdoctempdir", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBString getdoctempdir()
	{
		// With no arguments, an empty any-array and a count of 0 keep the same call shape as the
		// one-argument methods.
		return (PBString) (getinternalobject().__invoke_method(new PBString("getdoctempdir"), new PBUInt((ushort) (0)), new PBUnboundedAnyArray(new PBAny [0]
{}), PBBoolean.True));
	}
	
	[PBFunction("opendocumentfile", new string[] {"string"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt opendocumentfile(PBString filename)
	{
		return (PBInt) (getinternalobject().__invoke_method(new PBString("opendocumentfile"), new PBUInt((ushort) (1)), new PBUnboundedAnyArray(filename), PBBoolean.True));
	}
	
	[PBFunction("importfromfile", new string[] {"string", "boolean", "boolean", "boolean"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt importfromfile(PBString sourcefile, PBBoolean setfilenamefield, PBBoolean setfilepathfield, PBBoolean setfileextfield)
	{
		// The count is 4, and the values go in declared order: the source path first, then the
		// three flags in the order name, path, extension.
		return (PBInt) (getinternalobject().__invoke_method(new PBString("importfromfile"), new PBUInt((ushort) (4)), new PBUnboundedAnyArray(sourcefile, setfilenamefield, setfilepathfield, setfileextfield), PBBoolean.True));
	}
	
	[PBFunction("exporttofile", new string[] {"string"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt exporttofile(PBString targetfile)
	{
		return (PBInt) (getinternalobject().__invoke_method(new PBString("exporttofile"), new PBUInt((ushort) (1)), new PBUnboundedAnyArray(targetfile), PBBoolean.True));
	}
	
	[PBFunction("exporttotempfile", new string[] {}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBString exporttotempfile()
	{
		// Unlike exporttofile, no target is given, and the result is cast to a string rather than
		// a status integer.
		return (PBString) (getinternalobject().__invoke_method(new PBString("exporttotempfile"), new PBUInt((ushort) (0)), new PBUnboundedAnyArray(new PBAny [0]
{}), PBBoolean.True));
	}
	
	[PBFunction("viewdocument", new string[] {"boolean"}, PBModifier.None, PBFunctionType.Function)]
	public virtual PBInt viewdocument(PBBoolean openreadonly)
	{
		// openreadonly is passed straight through as the single argument.
		return (PBInt) (getinternalobject().__invoke_method(new PBString("viewdocument"), new PBUInt((ushort) (1)), new PBUnboundedAnyArray(openreadonly), PBBoolean.True));
	}
	
	[PBFunction("getinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBOleObject getinternalobject()
	{
		// IsValid is false before the first call and after the object is destroyed, and in both
		// cases a new connection is made.
		if ((bool) ! PBSystemFunctions.IsValid(io_docblob)) {
			io_docblob = (PBOleObject) (CreateInstance(typeof(PBOleObject), new object[0]));
			// connectToNewObject starts a fresh instance of the class named by this identifier.
			// Later calls reuse it until it is no longer valid.
			io_docblob.connectToNewObject(new PBString("WeldaVan.XmlApi.DocumentBlob"));
		}
		return io_docblob;
	}
	
	[PBEvent("create")]
	public override void create()
	{
		base.create();
	}
	
	[PBEvent("destroy")]
	public override void destroy()
	{
		base.destroy();
	}
	
	public c__n_comobj_documentblob()
	{
		_init();
	}
	
	public static explicit operator c__n_comobj_documentblob(PBAny v)
	{
		if (v.Value is PBUnboundedAnyArray) {
			PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) (v.Value);
			c__n_comobj_documentblob result = new c__n_comobj_documentblob();
			// A non-positive load result turns the conversion into null.
			if (result.FromUnboundedAnyArray(anyArray) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_comobj_documentblob) (v.Value);
	}
}
