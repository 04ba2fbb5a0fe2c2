/*
 * Extends the inherited PFC file service with file copying, directory listing, attribute filtering
 * and whole-file reading. A non-append copy overwrites its target. A recursive directory listing
 * calls the inherited three-argument listing for each folder, calls itself for every subdirectory,
 * and prefixes nested entries with their folder names. Whole-file reading fills one string array
 * element per FileReadEx call, through a helper that copies each element out and back because an
 * array element cannot be passed by reference.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;






[PBGroup("n_cst_filesrv", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 jd 2. full build\combase.pbl", null, "dotnetxmlapi")]
internal class c__n_cst_filesrv : c__pfc_n_cst_filesrv
{
	[PBFunction("of_filecopy", new string[] {"string","string","boolean"}, PBModifier.Public, PBFunctionType.Function)]
	public override PBInt of_filecopy(PBString as_sourcefile, PBString as_targetfile, PBBoolean ab_append)
	{
		// Appending keeps the inherited behaviour; a plain copy calls FileCopy with its replace
		// argument set to true, so an existing target is overwritten.
		if ((bool) (ab_append))
		{
			return base.of_filecopy(as_sourcefile, as_targetfile, ab_append);
		}
		else
		{
			return PBSystemFunctions.FileCopy(as_sourcefile, as_targetfile, new PBBoolean(true));
		}
	}

	[PBFunction("of_dirlist", new string[] {"string","long","ref n_cst_dirattrib","boolean"}, PBModifier.Public, PBFunctionType.Function)]
	public virtual PBInt of_dirlist_4_377211515(PBString as_filespec, PBLong al_filetyp, [PBArray(typeof(c__n_cst_dirattrib))] ref PBArray anv_dirlist, PBBoolean ab_recursesubdirectories)
	{
		PBLong ll_index = PBLong.DefaultValue;
		PBLong ll_loop = PBLong.DefaultValue;
		PBLong ll_start = PBLong.DefaultValue;
		PBString ls_path = PBString.DefaultValue;
		PBString ls_ext = PBString.DefaultValue;
		PBString ls_file = PBString.DefaultValue;
		PBString ls_folder = PBString.DefaultValue;
		PBString ls_find = PBString.DefaultValue;
		PBArray lnv_filelist = new PBUnboundedArray(typeof(c__n_cst_dirattrib));
		PBArray lnv_sublist = new PBUnboundedArray(typeof(c__n_cst_dirattrib));
		PBArray lnv_newfiles = new PBUnboundedArray(typeof(c__n_cst_dirattrib));
		// Recurse subdirectories
		if ((bool) (!ab_recursesubdirectories))
		{
			// Without recursion the result is whatever the inherited three-argument listing
			// returns.
			return of_dirlist_3_377211515_3_pfc_n642205626(this, as_filespec, al_filetyp, ref anv_dirlist);
		}
		this.of_parsepath(as_filespec, ref ls_path, ref ls_ext, ref ls_file);
		// The return value of this call is ignored; the method still returns 1 below.
		of_dirlist_3_377211515_3_pfc_n642205626(this, as_filespec, al_filetyp, ref lnv_filelist);
		// Put files in list before subdirectories
		ll_index = new PBInt(1);
		// First pass copies every entry except the parent marker "[..]" into the caller's array,
		// so a folder's own files and subdirectories come before anything found inside them.
		while ((bool) (ll_index <= PBSystemFunctions.UpperBound(lnv_filelist)))
		{
			// Subdirectory names arrive in brackets. Mid(name, 2, Len - 2) strips them, for
			// example "[docs]" (length 6) becomes "docs". The stripped name is written back into
			// lnv_filelist, which the second pass then reads.
			if ((bool) (((c__n_cst_dirattrib) lnv_filelist[ll_index]).is_filename != new PBString("[..]")))
			{
				if ((bool) (((c__n_cst_dirattrib) lnv_filelist[ll_index]).ib_subdirectory))
				{
					//Remove '[' and ']'
					((c__n_cst_dirattrib) lnv_filelist[lnv_filelist.Extend((int) ll_index)]).is_filename = PBSystemFunctions.Mid(((c__n_cst_dirattrib) lnv_filelist[ll_index]).is_filename, new PBLong(2), PBSystemFunctions.Len(((c__n_cst_dirattrib) lnv_filelist[ll_index]).is_filename) - new PBLong(2));
				}
				// Entries are cloned and appended after the current upper bound, so anything
				// already in anv_dirlist is kept.
				anv_dirlist[anv_dirlist.Extend((int) (PBSystemFunctions.UpperBound(anv_dirlist) + new PBInt(1)))] = (c__n_cst_dirattrib) PBSystemFunctions.PBClone((PBPowerObject) ((c__n_cst_dirattrib) lnv_filelist[ll_index]));
			}
			ll_index += new PBInt(1);
		}
		// Put subdirectories in list
		ll_index = new PBInt(1);
		// Second pass lists each subdirectory. "[..]" was never stripped, so the test still
		// excludes it.
		while ((bool) (ll_index <= PBSystemFunctions.UpperBound(lnv_filelist)))
		{
			if ((bool) (((c__n_cst_dirattrib) lnv_filelist[ll_index]).ib_subdirectory & ((c__n_cst_dirattrib) lnv_filelist[ll_index]).is_filename != new PBString("[..]")))
			{
				ls_folder = ((c__n_cst_dirattrib) lnv_filelist[ll_index]).is_filename;
				ls_find = ls_path + ls_ext + ls_folder + new PBString("\\") + ls_file;
				// Assigning from the never-filled lnv_newfiles empties lnv_sublist, so the
				// recursive call starts from an empty array on each iteration.
				lnv_sublist.AssignFrom(lnv_newfiles);
				// The recursive call already prefixes deeper entries with their own folder. Adding
				// ls_folder below yields paths relative to the starting folder, for example
				// "a\b\x.txt".
				of_dirlist_4_377211515_4_n_cst1473040731(this, ls_find, al_filetyp, ref lnv_sublist, new PBBoolean(true));
				ll_loop = new PBInt(1);
				while ((bool) (ll_loop <= PBSystemFunctions.UpperBound(lnv_sublist)))
				{
					if ((bool) (((c__n_cst_dirattrib) lnv_sublist[ll_loop]).is_filename != new PBString("[..]")))
					{
						ll_start = PBSystemFunctions.UpperBound(anv_dirlist) + new PBInt(1);
						((c__n_cst_dirattrib) lnv_sublist[lnv_sublist.Extend((int) ll_loop)]).is_filename = ls_folder + new PBString("\\") + ((c__n_cst_dirattrib) lnv_sublist[ll_loop]).is_filename;
						anv_dirlist[anv_dirlist.Extend((int) ll_start)] =  (c__n_cst_dirattrib) PBSystemFunctions.PBClone((PBPowerObject) ((c__n_cst_dirattrib) lnv_sublist[ll_loop]));
					}
					ll_loop += new PBInt(1);
				}
			}
			ll_index += new PBInt(1);
		}
		return new PBInt(1);
	}

	/// <summary>
	/// Decides whether a directory entry passes the attribute mask. An entry named "." never
	/// passes. A mask of 32768 or more switches off inclusive mode. Inclusive mode also accepts
	/// entries whose attribute has bit 8 set, and widens the mask before the final AND test.
	/// </summary>
	[PBFunction("of_includefile", new string[] {"string","long","unsignedlong"}, PBModifier.Protected, PBFunctionType.Function)]
	public override PBBoolean of_includefile(PBString as_filename, PBLong al_attribmask, PBULong aul_fileattrib)
	{
		PBBoolean lb_true = PBBoolean.DefaultValue;
		c__n_cst_numerical inv_numerical = (c__n_cst_numerical) ((IPBSession) PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_cst_numerical));
		if ((bool) (as_filename == new PBString(".")))
		{
			return new PBBoolean(false);
		}
		if ((bool) (al_attribmask >= new PBLong(32768)))
		{
			al_attribmask -= new PBLong(32768);
			lb_true = new PBBoolean(false);
		}
		else
		{
			lb_true = new PBBoolean(true);
		}
		if ((bool) (al_attribmask >= (PBLong) new PBInt(16384)))
		{
			al_attribmask -= (PBLong) new PBInt(16384);
		}
		if ((bool) (lb_true & inv_numerical.of_getbit((PBLong) (PBULong) aul_fileattrib, (PBUInt) new PBInt(8))))
		{
			return new PBBoolean(true);
		}
		// In inclusive mode each of these flags (1, 32, 2048, 16384) is added to the mask only
		// when its bit is clear, so no flag is counted twice.
		if ((bool) lb_true)
		{
			if ((bool) (!inv_numerical.of_getbit(al_attribmask, (PBUInt) new PBInt(1))))
			{
				al_attribmask += (PBLong) new PBInt(1);
			}
			if ((bool) (!inv_numerical.of_getbit(al_attribmask, (PBUInt) new PBInt(6))))
			{
				al_attribmask += (PBLong) new PBInt(32);
			}
			if ((bool) (!inv_numerical.of_getbit(al_attribmask, (PBUInt) new PBInt(12))))
			{
				al_attribmask += (PBLong) new PBInt(2048);
			}
			if ((bool) (!inv_numerical.of_getbit(al_attribmask, (PBUInt) new PBInt(15))))
			{
				al_attribmask += (PBLong) new PBInt(16384);
			}
		}
		if ((bool) (inv_numerical.of_bitwiseand((PBLong) (PBULong) aul_fileattrib, al_attribmask) > (PBLong) new PBInt(0)))
		{
			return new PBBoolean(true);
		}
		else
		{
			return new PBBoolean(false);
		}
	}

	/// <summary>
	/// Opens the file in stream mode and reads it in chunks of up to 32765 bytes, one chunk per
	/// element of as_text starting at index 1. Returns the number of reads performed, or -1 if the
	/// open or any read fails.
	/// </summary>
	[PBFunction("of_fileread", new string[] {"string","ref string"}, PBModifier.Public, PBFunctionType.Function)]
	public override PBLong of_fileread_2_345252223(PBString as_filename, [PBArray(typeof(PBString))] ref PBArray as_text)
	{
		PBInt li_fileno = PBInt.DefaultValue;
		PBInt ll_loop = PBInt.DefaultValue;
		PBLong ll_filelength = PBLong.DefaultValue;
		PBLong ll_loop_max = PBLong.DefaultValue;
		PBString ls_unused = PBString.DefaultValue;
		ll_filelength = PBSystemFunctions.FileLength(as_filename);
		li_fileno = PBSystemFunctions.FileOpen(as_filename, new PBFileModeValue(PBFileMode.StreamMode), new PBFileAccessValue(PBFileAccess.Read));
		if ((bool) (li_fileno < (PBLong) new PBInt(0)))
		{
			return (PBLong) new PBInt(-1);
		}
		// For exact multiples the quotient is the number of reads, for example 65530 bytes gives
		// 2. Otherwise the quotient plus one is converted to a long. A file of 32765 bytes or
		// less, including an empty one, gets a single read.
		if ((bool) (ll_filelength > (PBLong) new PBInt(32765)))
		{
			if ((bool) (PBSystemFunctions.Mod((PBDouble) ll_filelength, (PBDouble) new PBInt(32765)) == (PBDouble) new PBInt(0)))
			{
				ll_loop_max = (PBLong) ((PBDouble) ll_filelength / (PBDouble) new PBInt(32765));
			}
			else
			{
				ll_loop_max = (PBLong) ((PBDouble) ll_filelength / (PBDouble) new PBInt(32765) + (PBDouble) new PBInt(1));
			}
		}
		else
		{
			ll_loop_max = (PBLong) new PBInt(1);
		}
		ll_loop = new PBInt(1);
		while ((bool) (ll_loop <= (PBInt) ll_loop_max))
		{
			// Each read goes through the helper so the chunk lands in as_text[ll_loop].
			if ((bool) (FileReadEx_2_system_u002e_grp_system10319575(li_fileno, as_text, (int) (PBLong) ll_loop) == (PBLong) new PBInt(-1)))
			{
				return (PBLong) new PBInt(-1);
			}
			ll_loop += (PBInt) (short) 1;
		}
		PBSystemFunctions.FileClose(li_fileno);
		return ll_loop_max;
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
	/// Calls the three-argument listing on the given object; the recursive listing uses this
	/// wrapper for the non-recursive step.
	/// </summary>
	public PBInt of_dirlist_3_377211515_3_pfc_n642205626(c__pfc_n_cst_filesrv this__object, PBString as_filespec, PBLong al_filetyp, ref PBArray anv_dirlist) {
		var PBLocal0 = this__object.of_dirlist_3_377211515(as_filespec, al_filetyp, ref anv_dirlist);
		return PBLocal0;
	}
	public PBInt of_dirlist_4_377211515_4_n_cst1473040731(c__n_cst_filesrv this__object, PBString as_filespec, PBLong al_filetyp, ref PBArray anv_dirlist, PBBoolean ab_recursesubdirectories) {
		var PBLocal0 = this__object.of_dirlist_4_377211515(as_filespec, al_filetyp, ref anv_dirlist, ab_recursesubdirectories);
		return PBLocal0;
	}
	/// <summary>
	/// Fetches element s_dim_0 as a local string, lets FileReadEx fill it by reference, then stores
	/// it back into the array, and returns FileReadEx's result.
	/// </summary>
	private static PBLong FileReadEx_2_system_u002e_grp_system10319575(PBInt f, PBArray s, int s_dim_0) {
		PBString _arrayElement0 = (PBString) (PBObject) ((PBUnboundedArray) (PBUnboundedStringArray) s)[s_dim_0, true];
		var PBLocal0 = PBSystemFunctions.FileReadEx(f, ref _arrayElement0);
		s[s_dim_0] = _arrayElement0;
		return (PBLong) (PBObject) PBLocal0;
	}	
	
	public c__n_cst_filesrv()
	{
		_init();
	}
	
	/// <summary>
	/// A PBAny holding an unbounded any array is converted into a new instance, or null if
	/// FromUnboundedAnyArray returns zero or less. Any other value is cast directly, which throws
	/// if it is not this type.
	/// </summary>
	public static explicit operator c__n_cst_filesrv(PBAny v) { if (v.Value is PBUnboundedAnyArray) {
	PBUnboundedAnyArray ary = (PBUnboundedAnyArray) v.Value;
	c__n_cst_filesrv rv = new c__n_cst_filesrv();
	if (rv.FromUnboundedAnyArray(ary) > 0)
	  return rv;
	else
	  return null;
	}
	 else return (c__n_cst_filesrv) v.Value;
	}


}
