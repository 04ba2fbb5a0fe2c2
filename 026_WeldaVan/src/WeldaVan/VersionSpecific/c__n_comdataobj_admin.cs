/*
 * Shared base for the admin wrappers. It turns list-style operations such as retrieve, selection
 * criteria, filter, SQL select and new record into calls on an internal data object.
 * getinternaldataobjadmin casts whatever getbaseinternalobject returns, and each descendant
 * overrides that method to build its own internal type. The base methods therefore act on the
 * descendant's object. The filter and SQL select methods go through getinternaldataobj instead of
 * the admin-typed accessor.
 */
using Sybase.PowerBuilder;

    [PBGroup("n_comdataobj_admin", PBGroupType.application, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\adminobj.pbl", null, "dotnetxmlapi")]
    internal partial class c__n_comdataobj_admin : c__n_comdataobj_update
    {
			/// <summary>
			/// The cast works only when the descendant's internal object is a
			/// c__n_internaldataobj_admin. Otherwise C# throws InvalidCastException at this point.
			/// </summary>
			[PBFunction("getinternaldataobjadmin", new string[] {}, PBModifier.Private, PBFunctionType.FUNCTION)] 
			public virtual c__n_internaldataobj_admin getinternaldataobjadmin()
			{
				return  (c__n_internaldataobj_admin)getbaseinternalobject();
			}  

			/// <summary>
			/// Runs the internal retrieve and returns its long result. Set criteria or SQL before
			/// calling so that they take effect.
			/// </summary>
			[PBFunction("retrieve", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong retrieve()
			{
				c__n_internaldataobj_admin lnv_internaldataobj_admin = null;

				lnv_internaldataobj_admin = getinternaldataobjadmin();

				return  lnv_internaldataobj_admin.retrieve();
			}  

			/// <summary>
			/// The field, value and matchtype pass through unchanged, and the result is returned as
			/// a long.
			/// </summary>
			[PBFunction("addselectcriteria", new string[] {"string","string","integer"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong addselectcriteria(PBString field, PBString value, PBInt matchtype)
			{
				return  (PBLong)getinternaldataobjadmin().addselectcriteria((PBString)field, (PBString)value, (PBInt)matchtype);
			}  

			[PBFunction("addselectcriteriasql", new string[] {"string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong addselectcriteriasql(PBString sql)
			{
				return  (PBLong)getinternaldataobjadmin().addselectcriteriasql((PBString)sql);
			}  

			[PBFunction("clearselectcriteria", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong clearselectcriteria()
			{
				return  (PBLong)getinternaldataobjadmin().clearselectcriteria();
			}  

			/// <summary>
			/// getfilter, getsqlselect, setfilter and setsqlselect all use getinternaldataobj
			/// rather than the admin-typed accessor.
			/// </summary>
			[PBFunction("getfilter", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString getfilter()
			{
				return  getinternaldataobj().getfilter();
			}  

			[PBFunction("getsqlselect", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBString getsqlselect()
			{
				return  getinternaldataobj().getsqlselect();
			}  

			[PBFunction("newrecord", new string[] {}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBLong newrecord()
			{
				c__n_internaldataobj_admin lnv_internaldataobj_admin = null;

				lnv_internaldataobj_admin = getinternaldataobjadmin();

				return  (PBLong)lnv_internaldataobj_admin.@new();
			}  

			[PBFunction("setfilter", new string[] {"string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt setfilter(PBString filter)
			{
				return  getinternaldataobj().setfilter(filter);
			}  

			[PBFunction("setsqlselect", new string[] {"string"}, PBModifier.Public, PBFunctionType.FUNCTION)] 
			public virtual PBInt setsqlselect(PBString sql)
			{
				return  getinternaldataobj().setsqlselect(sql);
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


        public c__n_comdataobj_admin()
        {
            this._init();
        }

        /// <summary>
        /// An any array is copied into a new instance, giving null unless FromUnboundedAnyArray
        /// returns more than zero. Other values are cast from Value, so null stays null.
        /// </summary>
        public static explicit operator c__n_comdataobj_admin(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArrayVal = (PBUnboundedAnyArray)v.Value;
                c__n_comdataobj_admin objVal = new c__n_comdataobj_admin();
                if (objVal.FromUnboundedAnyArray(anyArrayVal) > 0)
                    return objVal;
                else
                    return null;
            }
            else
                return (c__n_comdataobj_admin)v.Value;
        }

    }

