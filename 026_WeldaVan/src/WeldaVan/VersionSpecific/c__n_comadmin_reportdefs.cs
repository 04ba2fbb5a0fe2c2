/*
 * Gives callers report-definition administration, with every call forwarded to an internal
 * c__n_internaladmin_reportdefs. Each public method fetches that object through
 * getinternalobjdescendent, which casts the result of getbaseinternalobject. The object is
 * therefore created and registered on first use, and a call on any method can be the one that
 * creates it. Results and the errors reference come back from the internal object without change.
 * Listing, criteria and record handling are inherited from c__n_comdataobj_admin.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comadmin_reportdefs", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comadmin_reportdefs : c__n_comdataobj_admin
    {
			[PBFunction("getinternalobjdescendent", new string[] {}, PBModifier.Private, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaladmin_reportdefs getinternalobjdescendent()
			{
				return  (c__n_internaladmin_reportdefs)getbaseinternalobject();
			}  

			/// <summary>
			/// Sends the row number, target library and checkdate flag through unchanged and
			/// returns the internal integer status as is.
			/// </summary>
			[PBFunction("libraryexport", new string[] {"long","string","boolean"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt libraryexport(PBLong row, PBString reportlibrary, PBBoolean checkdate)
			{
				return  getinternalobjdescendent().libraryexport(row, reportlibrary, checkdate);
			}  

			[PBFunction("librarygetreport", new string[] {"string","string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString librarygetreport(PBString reportlibrary, PBString reportname)
			{
				return  getinternalobjdescendent().librarygetreport(reportlibrary, reportname);
			}  

			/// <summary>
			/// errors is passed by reference, so text the internal object writes into it reaches
			/// the caller next to the integer status.
			/// </summary>
			[PBFunction("librarysetreport", new string[] {"string","string","string","string","ref string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt librarysetreport(PBString reportlibrary, PBString reportname, PBString reportdefinition, PBString comments, ref PBString errors)
			{
				return  getinternalobjdescendent().librarysetreport(reportlibrary, reportname, reportdefinition, comments, ref errors);
			}  

			[PBFunction("getdefaultruntimelibrary", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString getdefaultruntimelibrary()
			{
				return  getinternalobjdescendent().getdefaultruntimelibrary();
			}  

			/// <summary>
			/// Forwards to the internal librarygetcomment with the same library and report names
			/// and returns its string.
			/// </summary>
			[PBFunction("librabrygetcomment", new string[] {"string","string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString librabrygetcomment(PBString reportlibrary, PBString reportname)
			{
				return  getinternalobjdescendent().librarygetcomment(reportlibrary, reportname);
			}  

			[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override PBString getnewinternalobjectname()
			{
				return  (PBString)"n_internaladmin_reportdefs";
			}  

			[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override c__n_internalobject getbaseinternalobject()
			{
				// Lazy creation: a null or invalid cached object is replaced with a new
				// c__n_internaladmin_reportdefs, stored in the field and handed to
				// setbaseinternalobject before it is returned.
				if (!PBSystemFunctions.IsValid(io_baseinternalobject))
				{
				io_baseinternalobject = (c__n_internaladmin_reportdefs)this.CreateInstance(typeof(c__n_internaladmin_reportdefs));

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


        public c__n_comadmin_reportdefs()
        {
            this._init();
        }

        /// <summary>
        /// For an unbounded any array, a new instance is filled from it and returned only when
        /// FromUnboundedAnyArray gives more than zero, otherwise null. Any other value is cast
        /// directly, so a null Value yields null.
        /// </summary>
        public static explicit operator c__n_comadmin_reportdefs(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comadmin_reportdefs objVal = new c__n_comadmin_reportdefs();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comadmin_reportdefs)v.Value;
        }

    }

