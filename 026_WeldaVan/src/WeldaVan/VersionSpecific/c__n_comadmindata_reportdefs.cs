/*
 * Gives callers access to report definitions held as detail rows and forwards each request to an
 * internal c__n_internaladmindata_reportdefs. getinternalreportdefs casts the object from
 * getbaseinternalobject, which creates that object on first use and registers it. The object is
 * then reused by every later call. load, the definition getters and setter, and the two
 * exporttoreportlibrary overloads all go through it. Duplicate and new-record calls come from
 * c__n_comdataobj_detail and reach the same instance.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comadmindata_reportdefs", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comadmindata_reportdefs : c__n_comdataobj_detail
    {
			[PBFunction("getinternalreportdefs", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaladmindata_reportdefs getinternalreportdefs()
			{
				return  (c__n_internaladmindata_reportdefs)getbaseinternalobject();
			}  

			/// <summary>
			/// Fills the internal object for one report id. The internal result is converted to
			/// PBInt before it is returned.
			/// </summary>
			[PBFunction("load", new string[] {"string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt load(PBString reportid)
			{
				return  (PBInt)getinternalreportdefs().load((PBString)reportid);
			}  

			[PBFunction("getreportdefinition", new string[] {"long"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString getreportdefinition(PBLong row)
			{
				return  getinternalreportdefs().getreportdefinition(row);
			}  

			/// <summary>
			/// Sends the row and definition text on and returns the internal integer status.
			/// </summary>
			[PBFunction("setreportdefinition", new string[] {"long","string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt setreportdefinition(PBLong row, PBString reportdefinition)
			{
				return  getinternalreportdefs().setreportdefinition(row, reportdefinition);
			}  

			/// <summary>
			/// Exports using only a library location. errors is passed by reference so that
			/// messages from the internal object reach the caller, and the return is a long.
			/// </summary>
			[PBFunction("exporttoreportlibrary", new string[] {"string","ref string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong exporttoreportlibrary(PBString librarylocation, ref PBString errors)
			{
				return  getinternalreportdefs().exporttoreportlibrary(librarylocation, ref errors);
			}  

			/// <summary>
			/// Exports one named report with explicitly supplied syntax instead of a row, using the
			/// same by-reference errors and long result as the shorter overload.
			/// </summary>
			[PBFunction("exporttoreportlibrary", new string[] {"string","string","string","ref string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong exporttoreportlibrary(PBString librarylocation, PBString reportname, PBString syntax, ref PBString errors)
			{
				return  getinternalreportdefs().exporttoreportlibrary(librarylocation, reportname, syntax, ref errors);
			}  

			/// <summary>
			/// Same as the single-argument getreportdefinition, plus the movetooltiptag flag, which
			/// goes to the internal object unchanged.
			/// </summary>
			[PBFunction("getreportdefinition", new string[] {"long","boolean"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString getreportdefinition(PBLong row, PBBoolean movetooltiptag)
			{
				return  getinternalreportdefs().getreportdefinition(row, movetooltiptag);
			}  

			[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override PBString getnewinternalobjectname()
			{
				return  (PBString)"n_internaladmindata_reportdefs";
			}  

			[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override c__n_internalobject getbaseinternalobject()
			{
				// A null or no longer valid cached object is rebuilt here, so the first call on
				// any method creates it.
				if (!PBSystemFunctions.IsValid(io_baseinternalobject))
				{
				io_baseinternalobject = (c__n_internaladmindata_reportdefs)this.CreateInstance(typeof(c__n_internaladmindata_reportdefs));

				setbaseinternalobject(io_baseinternalobject);
				}

				return  io_baseinternalobject;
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


        public c__n_comadmindata_reportdefs()
        {
            this._init();
        }

        /// <summary>
        /// An any array becomes a new instance only when FromUnboundedAnyArray returns a positive
        /// value, otherwise null. Other values are cast straight from Value.
        /// </summary>
        public static explicit operator c__n_comadmindata_reportdefs(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comadmindata_reportdefs objVal = new c__n_comadmindata_reportdefs();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comadmindata_reportdefs)v.Value;
        }

    }

