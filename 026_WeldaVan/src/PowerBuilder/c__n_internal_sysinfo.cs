/*
 * Gathers machine-identifying strings for the PowerBuilder runtime: a volume serial number and
 * file system name from the Win32 GetVolumeInformationA call, processor and Windows product id
 * values read from the registry, strings returned by two COM objects, and a folder path looked up
 * by keyword from the context keyword service. The wrapper getvolumeinformationa converts
 * PowerBuilder strings and numbers to native buffers and back, and of_getdiskserialno is its
 * caller here. The public methods are independent of each other and keep no instance state between
 * calls, and each OLE-based method creates, calls and destroys its object within one call.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;
	[PBGroup("n_internal_sysinfo", PBGroupType.CLASS_C_sp, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_internal_sysinfo : c__n_internalobject
	{
		/// <summary>
		/// Native import of the ANSI entry point; the string arguments are StringBuilders so the
		/// callee can write into them, and only the serial number is passed by reference, so the
		/// component-length and flag arguments go over as plain integers.
		/// </summary>
		[DllImport("kernel32.dll", EntryPoint="GetVolumeInformationA",CharSet=CharSet.Ansi)]
		public static extern uint __PBExternal_getvolumeinformationa(StringBuilder lprootpathname, StringBuilder lpvolumenamebuffer, int nvolumenamesize, ref uint lpvolumeserialnumber, int lpmaximumcomponentlength, int lpfilesystemflags, StringBuilder lpfilesystemnamebuffer, int nfilesystemnamesize);

		/// <summary>
		/// Converts PowerBuilder arguments for the native call and copies results back: each
		/// non-null string becomes a StringBuilder, numbers are cast, and after the call every
		/// non-null buffer replaces its ref argument with the text the native side left in it. A
		/// null string is passed as a null pointer and its ref argument is left untouched. If the
		/// DLL or entry point cannot be loaded, a PowerBuilder runtime error is raised, and the
		/// trailing default PBULong is reached only if that raise returns.
		/// </summary>
		[PBFunction("getvolumeinformationa", new string[]{"ref string", "ref string", "long", "ref ulong", "long", "long", "ref string", "long"}, PBModifier.NONE, PBFunctionType.EXTERNAL_DLL, "kernel32.dll")]
		public virtual PBULong getvolumeinformationa(ref PBString lprootpathname, ref PBString lpvolumenamebuffer, PBLong nvolumenamesize, ref PBULong lpvolumeserialnumber, PBLong lpmaximumcomponentlength, PBLong lpfilesystemflags, ref PBString lpfilesystemnamebuffer, PBLong nfilesystemnamesize)
		{
			try
			{
				StringBuilder lprootpathname_pb;
				if(lprootpathname.Null)
					lprootpathname_pb = null;
				else
				{
					// Capacity equals the current string length, so the native side gets as much
					// room as the caller padded the string with; this is why of_getdiskserialno
					// passes strings of 50 spaces.
					lprootpathname_pb = new StringBuilder(lprootpathname.Length);
					lprootpathname_pb.Append(lprootpathname.Value);
				}
				StringBuilder lpvolumenamebuffer_pb;
				if(lpvolumenamebuffer.Null)
					lpvolumenamebuffer_pb = null;
				else
				{
					lpvolumenamebuffer_pb = new StringBuilder(lpvolumenamebuffer.Length);
					lpvolumenamebuffer_pb.Append(lpvolumenamebuffer.Value);
				}
				int nvolumenamesize_pb = (int)nvolumenamesize;
				uint lpvolumeserialnumber_pb = (uint)lpvolumeserialnumber;
				int lpmaximumcomponentlength_pb = (int)lpmaximumcomponentlength;
				int lpfilesystemflags_pb = (int)lpfilesystemflags;
				StringBuilder lpfilesystemnamebuffer_pb;
				if(lpfilesystemnamebuffer.Null)
					lpfilesystemnamebuffer_pb = null;
				else
				{
					lpfilesystemnamebuffer_pb = new StringBuilder(lpfilesystemnamebuffer.Length);
					lpfilesystemnamebuffer_pb.Append(lpfilesystemnamebuffer.Value);
				}
				int nfilesystemnamesize_pb = (int)nfilesystemnamesize;
				// The serial number goes through a local uint by reference and is copied back to
				// the ref parameter after the call.
				uint __PBF__Result = (uint)(__PBExternal_getvolumeinformationa(lprootpathname_pb, lpvolumenamebuffer_pb, nvolumenamesize_pb, ref lpvolumeserialnumber_pb, lpmaximumcomponentlength_pb, lpfilesystemflags_pb, lpfilesystemnamebuffer_pb, nfilesystemnamesize_pb));
				if(lprootpathname_pb!=null)
					lprootpathname = new PBString(lprootpathname_pb.ToString());
				if(lpvolumenamebuffer_pb!=null)
					lpvolumenamebuffer = new PBString(lpvolumenamebuffer_pb.ToString());
				lpvolumeserialnumber = (PBULong)lpvolumeserialnumber_pb;
				if(lpfilesystemnamebuffer_pb!=null)
					lpfilesystemnamebuffer = new PBString(lpfilesystemnamebuffer_pb.ToString());
				return (PBULong)__PBF__Result;
			}
			catch(System.DllNotFoundException)
			{
				// Load failures become PowerBuilder runtime errors carrying the DLL name, or the
				// entry point name with its character set.
				PBRuntimeError.Throw((RuntimeErrorCode)(13), new object[]{"kernel32.dll"});
			}
			catch(System.EntryPointNotFoundException)
			{
				PBRuntimeError.Throw((RuntimeErrorCode)(14), new object[]{"GetVolumeInformationA;Ansi"});
			}
			return new PBULong();
		}
		/// <summary>
		/// Reads volume information for drive c:\ and returns the serial number in decimal, a
		/// hyphen, and the file system name. The API's return value is discarded, so the result is
		/// built from whatever the call left in lul_vsn and ls_filesystemname. For example, a
		/// serial of 305419896 on an NTFS volume gives "305419896-NTFS".
		/// </summary>
		[PBFunction("of_getdiskserialno", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString of_getdiskserialno()
		{
			PBString ls_drivelabel = PBString.DefaultValue;
			PBString ls_volumelabel = PBString.DefaultValue;
			PBString ls_filesystemname = PBString.DefaultValue;
			PBULong lul_vsn = PBULong.DefaultValue;
			PBLong ll_maxfiletranslatelen = PBLong.DefaultValue;
			PBLong ll_maxvolumelabelsize = PBLong.DefaultValue;
			PBLong ll_usedbyfile = PBLong.DefaultValue;
			PBULong rtn = PBULong.DefaultValue;
			PBString ls_serial = PBString.DefaultValue;
			ls_drivelabel = new PBString("c:\\");
			// The same 50 serves as the volume label size, as the length of both space-filled
			// buffers and as the file system name size.
			ll_maxvolumelabelsize = new PBInt(50);
			ls_volumelabel = PBSystemFunctions.Space(ll_maxvolumelabelsize);
			ls_filesystemname = PBSystemFunctions.Space((int)(ll_maxvolumelabelsize.Value));
			getvolumeinformationa(ref ls_drivelabel, ref ls_volumelabel, ll_maxvolumelabelsize, ref lul_vsn, ll_maxfiletranslatelen, ll_usedbyfile, ref ls_filesystemname, ll_maxvolumelabelsize);
			ls_serial = PBSystemFunctions.String(lul_vsn) + (PBString)"-" + ls_filesystemname;
			return ls_serial;
		}
		/// <summary>
		/// Creates an OLE object by ProgID, invokes its getmailmergeobjectid method with an empty
		/// argument list and returns the string result. The object lives only for this call and is
		/// destroyed before the result is returned.
		/// </summary>
		[PBFunction("of_getmoboserialno", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString of_getmoboserialno()
		{
			PBOleObject ln_object = null;
			PBString mailmergeobjectid = PBString.DefaultValue;
			ln_object = (PBOleObject)CreateInstance(typeof(PBOleObject));
			ln_object.connectToNewObject(new PBString("PSCRMMailMerge2000.Object"));
			PBString __PBF__Result = (PBString)(((PBExtObject)ln_object).__invoke_method(new PBString("getmailmergeobjectid"), (PBUInt)0, (PBArray)(new PBUnboundedAnyArray()), PBBoolean.True));
			PBSession.CurrentSession.DestroyObject(ln_object);
			return __PBF__Result;
		}
		/// <summary>
		/// Same pattern as of_getmoboserialno, with a different ProgID and the
		/// getsystemcontrolobjectid method: connect, invoke with no arguments, destroy, then return
		/// the string.
		/// </summary>
		[PBFunction("of_getnetworkinfo", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString of_getnetworkinfo()
		{
			PBOleObject ln_object = null;
			PBString systemcontrolobjectid = PBString.DefaultValue;
			ln_object = (PBOleObject)CreateInstance(typeof(PBOleObject));
			ln_object.connectToNewObject(new PBString("PSCRMSystemControl.Object"));
			PBString __PBF__Result = (PBString)(((PBExtObject)ln_object).__invoke_method(new PBString("getsystemcontrolobjectid"), (PBUInt)0, (PBArray)(new PBUnboundedAnyArray()), PBBoolean.True));
			PBSession.CurrentSession.DestroyObject(ln_object);
			return __PBF__Result;
		}
		/// <summary>
		/// Reads three REG_SZ values from the first processor key under HKEY_LOCAL_MACHINE and
		/// joins them as identifier pieces; vendor "V", identifier "I" and name "N" give "V-I --
		/// N".
		/// </summary>
		[PBFunction("of_getprocessordetails", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString of_getprocessordetails()
		{
			PBString ls_vendoridentifier = PBString.DefaultValue;
			PBString ls_identifier = PBString.DefaultValue;
			PBString ls_processornamestring = PBString.DefaultValue;
			PBSystemFunctions.RegistryGet(new PBString("HKEY_LOCAL_MACHINE\\HARDWARE\\DESCRIPTION\\System\\CentralProcessor\\0"), new PBString("VendorIdentifier"), PBRegistryValueType.REG_SZ, ref ls_vendoridentifier);
			PBSystemFunctions.RegistryGet(new PBString("HKEY_LOCAL_MACHINE\\HARDWARE\\DESCRIPTION\\System\\CentralProcessor\\0"), new PBString("Identifier"), PBRegistryValueType.REG_SZ, ref ls_identifier);
			PBSystemFunctions.RegistryGet(new PBString("HKEY_LOCAL_MACHINE\\HARDWARE\\DESCRIPTION\\System\\CentralProcessor\\0"), new PBString("ProcessorNameString"), PBRegistryValueType.REG_SZ, ref ls_processornamestring);
			return ls_vendoridentifier + (PBString)"-" + ls_identifier + (PBString)" -- " + ls_processornamestring;
		}
		/// <summary>
		/// Returns the ProductId string value from the Windows CurrentVersion key under
		/// HKEY_LOCAL_MACHINE, read through RegistryGet.
		/// </summary>
		[PBFunction("of_getwindowsproductid", new string[]{}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString of_getwindowsproductid()
		{
			PBString ls_productid = PBString.DefaultValue;
			PBSystemFunctions.RegistryGet(new PBString("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Windows\\CurrentVersion"), new PBString("ProductId"), PBRegistryValueType.REG_SZ, ref ls_productid);
			return ls_productid;
		}
		/// <summary>
		/// Looks up a keyword through the session's context keyword service and takes the first
		/// value returned, or an empty string when there is none. It then rewrites roaming and
		/// old-style application data paths to their local forms before returning.
		/// </summary>
		[PBFunction("getenvironmentkeyworddata", new string[]{"string"}, PBModifier.NONE, PBFunctionType.PUBLIC_FUNCTION)]
		public virtual PBString getenvironmentkeyworddata(PBString keyword)
		{
			PBContextKeyword lnv_context = null;
			c__n_cst_string lnv_stringmanip = (c__n_cst_string)((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_string));
			PBString ls_data = PBString.DefaultValue;
			PBArray lstr_keywords = new PBUnboundedStringArray();
			PBSession.CurrentSession.GetContextService(new PBString("Keyword"), ref lnv_context);
			this.GetContextKeywords_2_system_u002e_gr1954822217(lnv_context, keyword, ref lstr_keywords);
			// An upper bound above 0 means at least one value came back; element 1 is the first,
			// as PowerBuilder arrays here start at 1.
			if(PBSystemFunctions.UpperBound(lstr_keywords).Value>((int)(0)))
				ls_data = (PBString)lstr_keywords[(PBLong)(1)];
			else
				ls_data = (PBString)"";
			if(PBSystemFunctions.Lower(PBSystemFunctions.Right(ls_data,(PBLong)(8))).Equals(new PBString("\\roaming")))
			{
				ls_data = PBSystemFunctions.Left(ls_data,PBSystemFunctions.Len(ls_data)-(PBLong)(8));
				ls_data = ls_data + (PBString)"\\Local";
			}
			// Same rewrite when there is a trailing separator: the nine characters \roaming\
			// become \Local\. At most one of the two rewrites applies, since a result of the first
			// ends in \Local.
			if(PBSystemFunctions.Lower(PBSystemFunctions.Right(ls_data,(PBLong)(9))).Equals(new PBString("\\roaming\\")))
			{
				ls_data = PBSystemFunctions.Left(ls_data,PBSystemFunctions.Len(ls_data)-(PBLong)(9));
				ls_data = ls_data + (PBString)"\\Local\\";
			}
			// A Pos above 0 means the path contains \application data, and the second test keeps a
			// path already under \local settings\application data from being rewritten again. The
			// replacement itself is done by of_globalreplace on the original-case path.
			if(!(PBSystemFunctions.Pos(PBSystemFunctions.Lower(ls_data),new PBString("\\application data"))<=(PBLong)(0)) && PBSystemFunctions.Pos(PBSystemFunctions.Lower(ls_data),new PBString("\\local settings\\application data"))==(PBLong)(0))
			{
				ls_data = lnv_stringmanip.of_globalreplace(ls_data,new PBString("\\application data"),new PBString("\\local settings\\application data"));
			}
			return ls_data;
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
		/// <summary>
		/// Forwards to the keyword service's GetContextKeywords, which fills v with the values for
		/// name; its result is returned unchanged, and getenvironmentkeyworddata passes in the
		/// service it got from the session.
		/// </summary>
		public PBInt GetContextKeywords_2_system_u002e_gr1954822217(PBContextKeyword this__object, PBString name, ref PBArray v)
		{
			PBInt __PBF__Result = this__object.GetContextKeywords(name,ref v);
			return __PBF__Result;
		}
		public c__n_internal_sysinfo()
		{
			this._init();
		}
		/// <summary>
		/// Converts a PBAny: an unbounded any array is loaded into a new instance, which is
		/// returned only if FromUnboundedAnyArray gives a positive result and otherwise yields
		/// null. Any other value is cast directly, so a value of another type throws
		/// InvalidCastException.
		/// </summary>
		public static explicit operator c__n_internal_sysinfo(PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				c__n_internal_sysinfo n = new c__n_internal_sysinfo();
				if(n.FromUnboundedAnyArray(a)>0)
					return n;
				else
					return null;
			}
			return (c__n_internal_sysinfo)v.Value;
		}
	}

