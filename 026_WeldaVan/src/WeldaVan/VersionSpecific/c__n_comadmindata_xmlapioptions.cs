/*
 * Loads XML API option data by handing each request to an internal
 * c__n_internaladmindata_xmlapioptions. getinternalxmlapioptions casts the object returned by
 * getbaseinternalobject. That override creates the object on first demand, caches it in
 * io_baseinternalobject and registers it through setbaseinternalobject. Duplicate and new-record
 * calls inherited from c__n_comdataobj_detail reach the same instance.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comadmindata_xmlapioptions", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comadmindata_xmlapioptions : c__n_comdataobj_detail
    {
			/// <summary>
			/// Passes the option string on and returns the internal long result unchanged. The
			/// first call also creates the internal object.
			/// </summary>
			[PBFunction("load", new string[] {"string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong load(PBString option)
			{
				return  getinternalxmlapioptions().load(option);
			}  

			/// <summary>
			/// The cast relies on getbaseinternalobject below being the code that creates the
			/// cached object.
			/// </summary>
			[PBFunction("getinternalxmlapioptions", new string[] {}, PBModifier.Private, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaladmindata_xmlapioptions getinternalxmlapioptions()
			{
				return  (c__n_internaladmindata_xmlapioptions)getbaseinternalobject();
			}  

			[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override PBString getnewinternalobjectname()
			{
				return  (PBString)"n_internaladmindata_xmlapioptions";
			}  

			[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override c__n_internalobject getbaseinternalobject()
			{
				// The cached object is rebuilt when it is null or no longer valid, and registered
				// again through setbaseinternalobject.
				if (!PBSystemFunctions.IsValid(io_baseinternalobject))
				{
				io_baseinternalobject = (c__n_internaladmindata_xmlapioptions)this.CreateInstance(typeof(c__n_internaladmindata_xmlapioptions));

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


        public c__n_comadmindata_xmlapioptions()
        {
            this._init();
        }

        /// <summary>
        /// An any array is unpacked into a new instance, with null returned when
        /// FromUnboundedAnyArray gives zero or less. Any other value is cast directly.
        /// </summary>
        public static explicit operator c__n_comadmindata_xmlapioptions(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comadmindata_xmlapioptions objVal = new c__n_comadmindata_xmlapioptions();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comadmindata_xmlapioptions)v.Value;
        }

    }

