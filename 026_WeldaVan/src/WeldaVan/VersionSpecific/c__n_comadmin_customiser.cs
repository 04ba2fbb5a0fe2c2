/*
 * Presents a customiser admin data object to PowerBuilder callers and passes the actual work to an
 * internal c__n_internaladmin_customiser. getbaseinternalobject creates that internal object on
 * first demand, stores it in the inherited io_baseinternalobject field and hands it to
 * setbaseinternalobject. getinternalobjdescendent returns the same object under its concrete type.
 * Retrieval, criteria and new-record calls inherited from c__n_comdataobj_admin reach the object
 * through this override.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comadmin_customiser", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comadmin_customiser : c__n_comdataobj_admin
    {
			[PBFunction("getinternalobjdescendent", new string[] {}, PBModifier.Private, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaladmin_customiser getinternalobjdescendent()
			{
				return  (c__n_internaladmin_customiser)getbaseinternalobject();
			}  

			[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override PBString getnewinternalobjectname()
			{
				return  (PBString)"n_internaladmin_customiser";
			}  

			/// <summary>
			/// A null or no longer valid field gets a new instance. Later calls reuse that one
			/// object until it is destroyed, and then the next call builds another.
			/// </summary>
			[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override c__n_internalobject getbaseinternalobject()
			{
				if (!PBSystemFunctions.IsValid(io_baseinternalobject))
				{
				io_baseinternalobject = (c__n_internaladmin_customiser)this.CreateInstance(typeof(c__n_internaladmin_customiser));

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


        public c__n_comadmin_customiser()
        {
            this._init();
        }

        /// <summary>
        /// An unbounded any array is unpacked into a fresh instance, and the result is null when
        /// FromUnboundedAnyArray returns zero or less. Any other value is cast directly, so null
        /// stays null.
        /// </summary>
        public static explicit operator c__n_comadmin_customiser(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comadmin_customiser objVal = new c__n_comadmin_customiser();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comadmin_customiser)v.Value;
        }

    }

