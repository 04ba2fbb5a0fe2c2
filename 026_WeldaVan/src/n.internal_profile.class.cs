/*
 * Reads and writes named settings in an INI-style profile file whose path comes from the
 * installation's "ProfileIni" entry. Typed wrappers convert booleans to "1"/"0" and doubles to
 * strings, then pass them to savesetting(string) or loadsetting, so all file access goes through
 * those two methods. Reads parse the stored text back, using the caller's default when a key is
 * absent or unusable. The object also builds a sysinfo object on first request, creates the
 * profile folder tree, and adds or removes a trailing backslash on paths.
 */
using System;
using Sybase.PowerBuilder;

[PBGroup("n_internal_profile", PBGroupType.UserObject, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 abc 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_internal_profile : c__n_internalobject
{
	/// <summary>
	/// Starts empty and is filled on first call to getsysinfo; other code should use getsysinfo
	/// rather than read the field.
	/// </summary>
	[PBVariable(VariableTypeKind.kInstanceVar, "io_sysinfo", null, "n_internal_profile", null, null, PBModifier.Protected, "")]
	protected c__n_internal_sysinfo io_sysinfo;

	[PBFunction("getprofilename", new string[]{}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBString getprofilename()
	{
		// Delegates to the application object, so the name comes from it and not from any state of
		// this object.
		return this.getappobj().getprofilename();
	}

	[PBFunction("load", new string[]{}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt load()
	{
		// Does no work here and reports success.
		return new PBInt(1);
	}

	[PBFunction("getsysinfo", new string[]{}, PBModifier.Protected, PBFunctionType.kUserFunction)]
	public virtual c__n_internal_sysinfo getsysinfo()
	{
		// IsValid is false for both a null reference and a destroyed object, so either case leads
		// to a fresh instance.
		if (((bool)(!PBSystemFunctions.IsValid(io_sysinfo))))
		{
			io_sysinfo = ((c__n_internal_sysinfo)(CreateInstance(typeof(c__n_internal_sysinfo), new object[0])));
		}
		return io_sysinfo;
	}

	[PBFunction("of_addbackslashtopath", new string[]{"string"}, PBModifier.Private, PBFunctionType.kUserFunction)]
	private PBString of_addbackslashtopath(PBString path)
	{
		PBString ls_path = PBString.DefaultValue;
		ls_path = path;
		// For "C:\data" the test is true and the result is "C:\data\"; a path already ending in a
		// backslash is returned unchanged. An empty path gives "\".
		if (((bool)(PBSystemFunctions.Right(ls_path, new PBInt(1)) != "\\")))
		{
			ls_path = ls_path + "\\";
		}
		return ls_path;
	}

	[PBFunction("of_removebackslashfrompath", new string[]{"string"}, PBModifier.Private, PBFunctionType.kUserFunction)]
	private PBString of_removebackslashfrompath(PBString path)
	{
		PBString ls_path = PBString.DefaultValue;
		ls_path = path;
		// Only one trailing backslash is removed: "C:\data\" becomes "C:\data", while a path
		// ending in two backslashes keeps one. An empty path is returned unchanged.
		if (((bool)(PBSystemFunctions.Right(ls_path, new PBInt(1)) == "\\")))
		{
			ls_path = PBSystemFunctions.Left(ls_path, PBSystemFunctions.Len(ls_path) - new PBInt(1));
		}
		return ls_path;
	}

	[PBFunction("savesetting", new string[]{"string", "string", "boolean"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong savesetting(PBString section, PBString name, PBBoolean value)
	{
		PBLong ll_rc = PBLong.DefaultValue;
		PBString ls_name = PBString.DefaultValue;
		PBString ls_wkname = section + "\\" + name;
		if ((!(bool)(ls_wkname == "")))
		{
			ls_name = section + "\\" + name;
			getappobj().geterror().throwerror("savesetting (boolean)", "The setting \"" + ls_name + "\" cannot be called using savesetting(boolean)");
		}
		// "1" and "0" are the forms that loadsettingboolean reads back, so a stored true
		// round-trips.
		if (((bool)value))
		{
			ll_rc = this.savesetting(section, name, "1");
		}
		else
		{
			ll_rc = this.savesetting(section, name, "0");
		}
		return ll_rc;
	}

	[PBFunction("savesetting", new string[]{"string", "string", "double"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong savesetting(PBString section, PBString name, PBDouble value)
	{
		PBString ls_name = PBString.DefaultValue;
		PBString ls_wkname = name;
		if ((!(bool)(ls_wkname == "")))
		{
			ls_name = section + "\\" + name;
			getappobj().geterror().throwerror("savesetting (double)", "The setting \"" + ls_name + "\" cannot be called using savesetting(double)");
		}
		// The double is turned into text and stored through the string overload, where the file
		// path is looked up.
		return this.savesetting(section, name, PBSystemFunctions.String(value));
	}

	[PBFunction("savesetting", new string[]{"string", "string", "string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBLong savesetting(PBString section, PBString name, PBString value)
	{
		PBString ls_profileIni = PBString.DefaultValue;
		// The target file is found on every call rather than cached, so a change to the
		// installation entry takes effect on the next write.
		ls_profileIni = getappobj().getinstallation().getinstallationstringbyname("ProfileIni");
		Sybase.PowerBuilder.PBSystemFunctions.SetProfileString(ls_profileIni, section, name, value);
		return new PBInt(1);
	}

	[PBFunction("loadsetting", new string[]{"string", "string", "string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBString loadsetting(PBString section, PBString name, PBString @default)
	{
		PBString ls_profileIni = PBString.DefaultValue;
		PBString ls_return = PBString.DefaultValue;
		ls_profileIni = getappobj().getinstallation().getinstallationstringbyname("profileini");
		// The default is returned when the section or key is not found in the file.
		ls_return = Sybase.PowerBuilder.PBSystemFunctions.ProfileString(ls_profileIni, section, name, @default);
		return ls_return;
	}

	[PBFunction("loadsettingboolean", new string[]{"string", "string", "boolean"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBBoolean loadsettingboolean(PBString section, PBString name, PBBoolean @default)
	{
		PBString ls_ret = PBString.DefaultValue;
		PBString ls_default = PBString.DefaultValue;
		PBString ls_key = PBString.DefaultValue;
		// The boolean default is turned into "1" or "0" so that, if the key is missing,
		// loadsetting returns text that the test below maps back to the same boolean.
		if (((bool)@default))
		{
			ls_default = "1";
		}
		else
		{
			ls_default = "0";
		}
		PBString ls_wkname = name;
		if ((!(bool)(ls_wkname == "")))
		{
			ls_key = section + "\\" + name;
			getappobj().geterror().throwerror("loadsettingboolean", "The setting \"" + ls_key + "\" cannot be called using loadsettingboolean");
		}
		ls_ret = this.loadsetting(section, name, ls_default);
		// "1" must match exactly, while "true" and "yes" ignore case: "Yes" and "TRUE" give true,
		// but "on", "0" or "2" give false.
		if (((bool)(ls_ret == "1" | PBSystemFunctions.Lower(ls_ret) == "true" | PBSystemFunctions.Lower(ls_ret) == "yes")))
		{
			return new PBBoolean(true);
		}
		return new PBBoolean(false);
	}

	[PBFunction("loadsettingnumber", new string[]{"string", "string", "double"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBDouble loadsettingnumber(PBString section, PBString name, PBDouble @default)
	{
		PBString ls_ret = PBString.DefaultValue;
		PBString ls_default = PBString.DefaultValue;
		PBString ls_key = PBString.DefaultValue;
		// The default goes in as text so that a missing key returns a number that passes IsNumber
		// below.
		ls_default = PBSystemFunctions.String(@default);
		PBString ls_wkname = name;
		if ((!(bool)(ls_wkname == "")))
		{
			ls_key = section + "\\" + name;
			getappobj().geterror().throwerror("loadsettingnumber", "The setting \"" + ls_key + "\" cannot be called using loadsettingnumber");
		}
		ls_ret = this.loadsetting(section, name, ls_default);
		// Stored "2.5" returns 2.5. Text that is not a number, such as "abc", returns the caller's
		// default rather than zero.
		if (((bool)PBSystemFunctions.IsNumber(ls_ret)))
		{
			return PBSystemFunctions.Double(ls_ret);
		}
		return @default;
	}

	[PBFunction("of_checkprofilefolderstructure", new string[]{"string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBInt of_checkprofilefolderstructure(PBString as_rootdir)
	{
		// If the root exists it returns at once, and any missing Cache, Reports or Settings
		// subfolders are not created.
		if (((bool)Sybase.PowerBuilder.PBSystemFunctions.DirectoryExists(as_rootdir)))
		{
			return new PBInt(1);
		}
		// The root is created first so the three subfolders below have a parent.
		Sybase.PowerBuilder.PBSystemFunctions.CreateDirectory(as_rootdir);
		Sybase.PowerBuilder.PBSystemFunctions.CreateDirectory(as_rootdir + "\\Cache\\");
		Sybase.PowerBuilder.PBSystemFunctions.CreateDirectory(as_rootdir + "\\Reports\\");
		Sybase.PowerBuilder.PBSystemFunctions.CreateDirectory(as_rootdir + "\\Settings\\");
		return new PBInt(1);
	}

	[PBFunction("old_getappkeyworddata", new string[]{"string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
	public virtual PBString old_getappkeyworddata(PBString keyword)
	{
		return "";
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

	public c__n_internal_profile()
	{
		this.ib_offline = new PBBoolean(false);
		// The settings object is created through the current session, so a session must be active
		// when this constructor runs.
		this.io_profilesettings = ((c__n_enum_profilesettings)(((IPBSession)PBSessionBase.GetCurrentSession()).CreateInstance(typeof(c__n_enum_profilesettings))));
		this.is_overridden_system_app_data_path = PBString.DefaultValue;
		this.is_hostname = PBString.DefaultValue;
		this.il_minprofileiniversion = new PBLong(699402);
		// Runs after the fields above are set, so _init sees these starting values.
		this._init();
	}

	protected PBBoolean ib_offline;

	[PBVariable(VariableTypeKind.kInstanceVar, "io_profilesettings", null, "n_internal_profile", null, null, PBModifier.Protected, "")]
	protected c__n_enum_profilesettings io_profilesettings;

	[PBVariable(VariableTypeKind.kInstanceVar, "is_overridden_system_app_data_path", null, "n_internal_profile", null, null, PBModifier.Protected, "")]
	protected PBString is_overridden_system_app_data_path;

	[PBVariable(VariableTypeKind.kInstanceVar, "is_hostname", null, "n_internal_profile", null, null, PBModifier.Protected, "")]
	protected PBString is_hostname;

	[PBVariable(VariableTypeKind.kInstanceVar, "il_minprofileiniversion", null, "n_internal_profile", 699402, typeof(PBLong), PBModifier.Protected, "= 699402")]
	protected PBLong il_minprofileiniversion;

	public static explicit operator c__n_internal_profile(PBAny v)
	{
		// When the value is an unbounded any array, a new profile is filled from it and null is
		// returned if FromUnboundedAnyArray reports no success. Any other value is cast directly,
		// so an object of another type raises an invalid cast.
		if(v.Value is PBUnboundedAnyArray)
		{
			PBUnboundedAnyArray tempArray = ((PBUnboundedAnyArray)v.Value);
			c__n_internal_profile instance = new c__n_internal_profile();
			if (instance.FromUnboundedAnyArray(tempArray) > 0)
				return instance;
			return null;
		}
		else
			return (c__n_internal_profile)v.Value;
	}
}
