/*
 * Holds the ebf version, patch and ebf numbers that c__n_internal_versionmanager reads through its
 * companion field. It also holds a build date and time taken when this type's statics are
 * initialised. The constructor event sets the three numbers to 702, 0 and 0, and each getter
 * returns its field as it stands.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
	[PBGroup("n_internal_versionmanager_ebf", PBGroupType.CLASS_C_sp, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_internal_versionmanager_ebf : c__n_internalobject
	{
		[PBFunction("getebfebf", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getebfebf()
		{
			return ii_ebf_ebf;
		}
		[PBFunction("getebfpatch", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getebfpatch()
		{
			return ii_ebf_patch;
		}
		[PBFunction("getebfversion", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBInt getebfversion()
		{
			return ii_ebf_version;
		}
		[PBFunction("getebfcompiledatetime", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBDateTime getebfcompiledatetime()
		{
			// Combines the static date and time set by Today() and Now() when this type's statics
			// were initialised. The result is shared by all instances and is kept apart from the
			// pair in c__n_internal_versionmanager.
			return PBSystemFunctions.DateTime(c__n_internal_versionmanager_ebf.id_builddate, c__n_internal_versionmanager_ebf.it_buildtime);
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
			ii_ebf_version = new PBInt(702);
			ii_ebf_patch = new PBInt(0);
			ii_ebf_ebf = new PBInt(0);
			return new PBLong(0);
		}
		[PBVariable(VariableTypeKind.INSTANCE, "ii_ebf_version", null, "n_internal_versionmanager_ebf", null, null, PBModifier.PROTECTED, "")]
		protected PBInt ii_ebf_version = PBInt.DefaultValue;
		[PBVariable(VariableTypeKind.INSTANCE, "ii_ebf_patch", null, "n_internal_versionmanager_ebf", null, null, PBModifier.PROTECTED, "")]
		protected PBInt ii_ebf_patch = PBInt.DefaultValue;
		[PBVariable(VariableTypeKind.INSTANCE, "ii_ebf_ebf", null, "n_internal_versionmanager_ebf", null, null, PBModifier.PROTECTED, "")]
		protected PBInt ii_ebf_ebf = PBInt.DefaultValue;
		public c__n_internal_versionmanager_ebf()
		{
			this._init();
		}
		/// <summary>
		/// Array payloads fill a new instance or yield null when FromUnboundedAnyArray gives no
		/// positive result; other values are cast directly.
		/// </summary>
		public static explicit operator c__n_internal_versionmanager_ebf(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				c__n_internal_versionmanager_ebf n = new c__n_internal_versionmanager_ebf();
				if(n.FromUnboundedAnyArray(a)>0)
					return n;
				else
					return null;
			}
			return (c__n_internal_versionmanager_ebf)v.Value;
		}
		[PBVariable(VariableTypeKind.INSTANCE, "id_builddate", null, "n_internal_versionmanager_ebf", null, null, PBModifier.PROTECTED, "= today ( )")]
		[PBConstant]
		protected static PBDate id_builddate = PBSystemFunctions.Today();
		[PBVariable(VariableTypeKind.INSTANCE, "it_buildtime", null, "n_internal_versionmanager_ebf", null, null, PBModifier.PROTECTED, "= now ( )")]
		[PBConstant]
		protected static PBTime it_buildtime = PBSystemFunctions.Now();
	}

