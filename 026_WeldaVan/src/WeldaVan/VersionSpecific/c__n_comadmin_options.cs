/*
 * Presents an options admin data object whose work is done by an internal
 * c__n_internaladmin_options. The internal object is built lazily in getbaseinternalobject, cached
 * in io_baseinternalobject and registered with setbaseinternalobject. The methods inherited from
 * c__n_comdataobj_admin and getinternalobjdescendent both go through that override, so they share
 * a single instance.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comadmin_options", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comadmin_options : c__n_comdataobj_admin
    {
			/// <summary>
			/// The cast holds as long as the cached object was created by getbaseinternalobject
			/// below.
			/// </summary>
			[PBFunction("getinternalobjdescendent", new string[] {}, PBModifier.Private, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaladmin_options getinternalobjdescendent()
			{
				return  (c__n_internaladmin_options)getbaseinternalobject();
			}  

			/// <summary>
			/// Keep this name in step with the type that getbaseinternalobject instantiates.
			/// </summary>
			[PBFunction("getnewinternalobjectname", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override PBString getnewinternalobjectname()
			{
				return  (PBString)"n_internaladmin_options";
			}  

			[PBFunction("getbaseinternalobject", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public override c__n_internalobject getbaseinternalobject()
			{
				// The field is rebuilt when it is null or its object is no longer valid, so a
				// destroyed internal object is replaced on the next call.
				if (!PBSystemFunctions.IsValid(io_baseinternalobject))
				{
				io_baseinternalobject = (c__n_internaladmin_options)this.CreateInstance(typeof(c__n_internaladmin_options));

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


        public c__n_comadmin_options()
        {
            this._init();
        }

        /// <summary>
        /// An any array is copied into a new instance, giving null unless FromUnboundedAnyArray
        /// returns a positive count. Otherwise Value is cast as it stands.
        /// </summary>
        public static explicit operator c__n_comadmin_options(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comadmin_options objVal = new c__n_comadmin_options();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comadmin_options)v.Value;
        }

    }

