/*
 * Reports the version of this code: the code version and patch held here, and the version, patch,
 * ebf number and build time of a companion c__n_internal_versionmanager_ebf instance. The
 * constructor event creates that companion, and every getebf* method delegates to it. The
 * constructor event must therefore run before any getebf* call, since the companion field is null
 * until then. getxmlapiversionstring combines the code version, the code patch and the companion's
 * ebf number into one digit string.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
	[PBGroup("n_internal_versionmanager", PBGroupType.CLASS_C_sp, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_internal_versionmanager : c__n_internalobject
	{
		/// <summary>
		/// Companion that supplies the ebf values; it is assigned only in the constructor event.
		/// </summary>
		[PBVariable(VariableTypeKind.INSTANCE, "io_internal_versionmanager_ebf", null, "n_internal_versionmanager", null, null, PBModifier.PROTECTED, "")]
		protected c__n_internal_versionmanager_ebf io_internal_versionmanager_ebf;
		[PBFunction("getcodeversion", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getcodeversion()
		{
			return ii_code_version;
		}
		[PBFunction("getcodepatch", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getcodepatch()
		{
			return ii_code_patch;
		}
		[PBFunction("getebfebf", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getebfebf()
		{

			return io_internal_versionmanager_ebf.getebfebf();
		}
		[PBFunction("getebfpatch", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getebfpatch()
		{

			return io_internal_versionmanager_ebf.getebfpatch();
		}
		[PBFunction("getebfversion", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getebfversion()
		{

			return io_internal_versionmanager_ebf.getebfversion();
		}
		[PBFunction("getebfcompiledatetime", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBDateTime getebfcompiledatetime()
		{

			return io_internal_versionmanager_ebf.getebfcompiledatetime();
		}
		[PBFunction("getcodecompiledatetime", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBDateTime getcodecompiledatetime()
		{
			// Both parts are static fields set by Today() and Now() when this type's statics are
			// initialised in the running process. The value is therefore that moment rather than a
			// compile time, and it is the same for every instance.
			return PBSystemFunctions.DateTime(c__n_internal_versionmanager.id_builddate, c__n_internal_versionmanager.it_buildtime);
		}
		[PBFunction("getxmlapiversionstring", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString getxmlapiversionstring()
		{
			PBString ls_version = PBString.DefaultValue;
			// The version is not padded, while patch and ebf are formatted with "000". With the
			// constructor's 702 and 0 and the companion's ebf of 0, the result is "702000000"; a
			// patch of 5 would give "702005000".
			ls_version = PBSystemFunctions.String(this.getcodeversion())+PBSystemFunctions.String(this.getcodepatch(),(PBString)"000")+PBSystemFunctions.String(this.getebfebf(),(PBString)"000");
			return ls_version;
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

		[PBEventToken(PBEventTokens.PBX_CTOR)]
		[PBEvent("constructor")]
		public override PBLong constructor()
		{
			PBLong ll_null = PBLong.DefaultValue;
			base.constructor();
			this.io_internal_versionmanager_ebf = (c__n_internal_versionmanager_ebf)CreateInstance(typeof(c__n_internal_versionmanager_ebf));
			ii_code_version = new PBInt(702);
			ii_code_patch = new PBInt(0);
			return new PBLong(0);
		}
		[PBVariable(VariableTypeKind.INSTANCE, "ii_code_version", null, "n_internal_versionmanager", null, null, PBModifier.PROTECTED, "")]
		protected PBInt ii_code_version = PBInt.DefaultValue;
		[PBVariable(VariableTypeKind.INSTANCE, "ii_code_patch", null, "n_internal_versionmanager", null, null, PBModifier.PROTECTED, "")]
		protected PBInt ii_code_patch = PBInt.DefaultValue;
		public c__n_internal_versionmanager()
		{
			this._init();
		}
		/// <summary>
		/// Array payloads fill a new instance, which is returned only if FromUnboundedAnyArray
		/// gives a positive result and is null otherwise; other values are cast directly.
		/// </summary>
		public static explicit operator c__n_internal_versionmanager(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				c__n_internal_versionmanager n = new c__n_internal_versionmanager();
				if(n.FromUnboundedAnyArray(a)>0)
					return n;
				else
					return null;
			}
			return (c__n_internal_versionmanager)v.Value;
		}
		[PBVariable(VariableTypeKind.INSTANCE, "id_builddate", null, "n_internal_versionmanager", null, null, PBModifier.PROTECTED, "= today ( )")]
		[PBConstant]
		protected static PBDate id_builddate = PBSystemFunctions.Today();
		[PBVariable(VariableTypeKind.INSTANCE, "it_buildtime", null, "n_internal_versionmanager", null, null, PBModifier.PROTECTED, "= now ( )")]
		[PBConstant]
		protected static PBTime it_buildtime = PBSystemFunctions.Now();
	}

