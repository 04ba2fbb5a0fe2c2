/*
 * Shared base for the detail wrappers. Its duplicate and new-record calls go to an internal
 * c__n_internaldataobj_detail, which is fetched by casting the result of getbaseinternalobject.
 * Descendants override that method to create their own internal type, so these calls act on the
 * descendant's object.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comdataobj_detail", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\prospcom.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comdataobj_detail : c__n_comdataobj_update
    {
			/// <summary>
			/// The cast needs the descendant's internal object to be a c__n_internaldataobj_detail,
			/// or InvalidCastException is thrown.
			/// </summary>
			[PBFunction("getinternaldataobjdetail", new string[] {}, PBModifier.Private, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaldataobj_detail getinternaldataobjdetail()
			{
				return  (c__n_internaldataobj_detail)getbaseinternalobject();
			}  

			[PBFunction("duplicate", new string[] {"long"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt duplicate(PBLong row)
			{
				return  getinternaldataobjdetail().duplicate();
			}  

			[PBFunction("newrecord", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt newrecord()
			{
				return  getinternaldataobjdetail().@new();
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


        public c__n_comdataobj_detail()
        {
            this._init();
        }

        public static explicit operator c__n_comdataobj_detail(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comdataobj_detail objVal = new c__n_comdataobj_detail();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comdataobj_detail)v.Value;
        }

    }

