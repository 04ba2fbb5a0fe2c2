/*
 * Routes application errors to one of four outcomes. throwerror stores the source and text, then,
 * depending on the current mode, stops there, appends to a log file, shows a message box or throws
 * a runtime error. setapplication seeds the mode and log options from defaults and registry
 * values. The setters can change them until settings are locked, and the getters read the stored
 * state back. senderrorreport passes a message object's items to COM objects for notification,
 * gated by a database query and registry flags. getlogfilelogger and trackexception each create a
 * COM helper on first use and keep it in a field for later calls.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using WinFunctions = Sybase.PowerBuilder.PBSystemFunctions;

	[PBGroup("n_internal_error", PBGroupType.NVO, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\intnlobj.pbl", null, "dotnetxmlapi")]
	internal partial class c__n_internal_error : c__n_internalobject
	{
		/// <summary>
		/// COM file logger, created lazily by getlogfilelogger and reused afterwards.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "io_logfilewriter", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBOleObject io_logfilewriter;	//Protected
		/// <summary>
		/// COM diagnostics helper, created lazily by trackexception and cleared again when its
		/// connection fails, so the next call retries.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "io_comdiagnostics", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBOleObject io_comdiagnostics;	//Protected
		[PBFunction("geterrorcode", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong geterrorcode()
		{
			// Only setapplication assigns this field, setting it to 0.
			return il_errorcode;
		}

		[PBFunction("geterrorsource", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBString geterrorsource()
		{
			return is_errorsource;
		}

		[PBFunction("geterrortext", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBString geterrortext()
		{
			return is_errortext;
		}

		[PBFunction("getmode", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong getmode()
		{
			return il_mode;
		}

		/// <summary>
		/// Returns -1 without changing anything once settings are locked, otherwise 1. The location
		/// is used as a folder prefix when multifiles is true and as the full file name when it is
		/// false.
		/// </summary>
		[PBFunction("setlogoptions", new string[] {"string", "boolean"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt setlogoptions(PBString loglocation, PBBoolean multifiles)
		{
			if (ib_settingslocked)
			{
				return -1;
			}
			ib_multiplelogs = multifiles;
			is_loglocation = loglocation;
			return 1;
		}

		[PBFunction("setmode", new string[] {"long"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt setmode(PBLong mode)
		{
			if (ib_settingslocked)
			{
				return -1;
			}
			// Accepts only the range 1..4 set by the constants below. For example, setmode(5)
			// returns -1 and the current mode stays as it was.
			if ((mode) < (min_error_mode) || (mode) > (max_error_mode))
			{
				return -1;
			}
			il_mode = mode;
			return 1;
		}

		/// <summary>
		/// Not guarded by the lock itself, so passing false unlocks the setters again.
		/// </summary>
		[PBFunction("setsettingslocked", new string[] {"boolean"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt setsettingslocked(PBBoolean ab_locked)
		{
			ib_settingslocked = ab_locked;
			return 1;
		}

		/// <summary>
		/// The source and text are stored before the mode check, so geterrorsource and geterrortext
		/// reflect the last call in every mode. A mode matching none of the four constants falls
		/// through and returns without acting.
		/// </summary>
		[PBFunction("throwerror", new string[] {"string", "string", "any"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual void throwerror(PBString source, PBString text, PBAny icon)
		{
			PBLong returned = new PBLong();
			PBString ls_logfilename = new PBString();
			PBRuntimeError lo_error = null;
			PBLong ll_mode;
			is_errorsource = source;
			is_errortext = text;
			ll_mode = il_mode;
			if (ll_mode == _u0023_error_mode_objectonly)
			{
				return;
			}
			else if (ll_mode == _u0023_error_mode_logfile)
			{
				if (ib_multiplelogs)
				{
					// Daily file: the location, then today's date as eight digits in yyyymmdd
					// order, then ".log". Each day's errors therefore go to a new file in the same
					// folder.
					ls_logfilename = (is_loglocation) + (PBSystemFunctions.String(PBSystemFunctions.Today(), "yyyymmdd")) + (new PBString(".log"));
				}
				else
				{
					ls_logfilename = is_loglocation;
				}
				// Append mode with a shared lock adds to any existing file rather than overwriting
				// it, and lets other writers open it at the same time.
				returned = (PBLong)WinFunctions.FileOpen(ls_logfilename, new PBFileModeValue(PBFileMode.LineMode), new PBFileAccessValue(PBFileAccess.Write), new PBFileLockValue(PBFileLock.Shared), new PBWriteModeValue(PBWriteMode.Append));
				// Each entry is a separator line, the current timestamp, "  :  " and the source,
				// another separator line, and then the text.
				WinFunctions.FileWrite((PBInt)returned, (((((new PBString("==================\r\n")) + (PBSystemFunctions.String(PBSystemFunctions.Now()))) + (new PBString("  :  "))) + (source)) + (new PBString("\r\n==================\r\n"))) + (text));
				WinFunctions.FileClose((PBInt)returned);
				return;
			}
			else if (ll_mode == _u0023_error_mode_messagebox)
			{
				// The icon is optional. The two-argument overload passes a null string here, which
				// selects the plain message box.
				if (!PBSystemFunctions.IsNull(icon))
				{
					WinFunctions.MessageBox(source, text, (PBIconValue)icon);
				}
				else
				{
					WinFunctions.MessageBox(source, text);
				}
				return;
			}
			else if (ll_mode == _u0023_error_mode_throw)
			{
				// Carries the text as the error message and the source as the object name, so a
				// catching caller can read both from the thrown error.
				lo_error = (PBRuntimeError)base.CreateInstance(typeof(PBRuntimeError));
				((PBThrowable)lo_error).Text = text;
				lo_error.ObjectName = source;
				throw new PBRuntimeErrorE(lo_error);
			}
		}

		[PBFunction("throwerror", new string[] {"string", "string"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual void throwerror(PBString source, PBString text)
		{
			// Forwards with a null icon so that message-box mode shows a box without an icon.
			PBString ls_null = new PBString();
			ls_null.SetNull();
			this.throwerror(source, text, (PBAny)ls_null);
		}

		[PBFunction("locksettings", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt locksettings()
		{
			// Locks settings by calling setsettingslocked(true), which blocks setlogoptions and
			// setmode until someone unlocks them.
			return setsettingslocked(true);
		}

		[PBFunction("getloglocation", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBString getloglocation()
		{
			return is_loglocation;
		}

		[PBFunction("getlogmultifiles", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBBoolean getlogmultifiles()
		{
			return ib_multiplelogs;
		}

		/// <summary>
		/// Returns 0 when notification is disabled, -1 when a COM step fails (after showing a
		/// message box), and 1 after the notify call completes.
		/// </summary>
		[PBFunction("senderrorreport", new string[] {"n_message"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBLong senderrorreport(c__n_message ao_message)
		{
			PBInt li_index = new PBInt();
			PBLong ll_returncode = new PBLong();
			PBString ls_itemname = new PBString();
			PBString ls_itemvalue = new PBString();
			PBString ls_version_major = new PBString();
			PBString ls_version_minor = new PBString();
			PBString ls_version_patch = new PBString();
			PBString ls_version_ebf = new PBString();
			PBString ls_profile = new PBString();
			PBString ls_userid = new PBString();
			PBString ls_customerid = new PBString();
			PBString ls_PSversion = new PBString();
			PBString ls_isNetworkServer = new PBString();
			PBInt li_datavalid = new PBInt();
			PBOleObject oleerrorsubmission = null;
			PBThrowable lpb_error = null;
			PBOleObject olenotify = null;
			PBThrowable lpb_notifyerror = null;
			IPBValue[] lpb_selectvalues;
			// Read once before the loop. The value "no" counts as a standalone install in the
			// gating check below.
			WinFunctions.RegistryGet(is_runningregkey, "isnetworkserver", new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_isNetworkServer);
			// Runs the query, then repeats it for as long as the system connection fails
			// validation. li_datavalid therefore comes from a run on a connection that passed the
			// check.
			do
			{
				lpb_selectvalues = new IPBValue[1];
				// The select writes its single integer column back into this array slot, which is
				// then read out after the call.
				lpb_selectvalues[0] = (IPBValue)li_datavalid;
				IntPtr lp_session = ((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis;
				DBStatement lo_statement = new DBStatement(new string[] { "select dba.db_isdemodb () from sys.dummy " }, null);
				DBOutputVarInfo[] lo_outputinfo = new DBOutputVarInfo[] { new DBOutputVarInfo(false) };
				PBSQL.Select(lp_session,
						new DBStatement(lo_statement, lo_outputinfo),
						null,
						lpb_selectvalues,
						new PBDataType[] { PBDataType.Int },
						(PBTransaction)getappobj().getconnectionmanager().getsystemconnection());
				li_datavalid = (PBInt)lpb_selectvalues[0];
			} while (!c__f_validateconnection.f_validateconnection(getappobj().getconnectionmanager().getsystemconnection()));
			// On a demo database (query result 1) or a non-network-server install, reporting
			// happens only when the per-user AlwaysNotifyErrors flag is "true" in any letter case.
			// Otherwise it returns 0 before contacting any COM object.
			if (li_datavalid == 1 || ls_isNetworkServer == "no")
			{
				ll_returncode = (PBLong)WinFunctions.RegistryGet(is_runningregkey, new PBString("AlwaysNotifyErrors"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_itemvalue);
				// A return of -1 means the value could not be read. It is then created as "false"
				// for later runs, but that new value is not read back during this call.
				if (ll_returncode == new PBInt(-1))
				{
					WinFunctions.RegistrySet(is_runningregkey, new PBString("AlwaysNotifyErrors"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), new PBString("false"));
				}
				if (PBSystemFunctions.Lower(ls_itemvalue) == new PBString("true"))
				{
					// Records the flag in the message, so it is sent along with the other items
					// below.
					ao_message.of_additem(new PBString("AlwaysNotifyErrors"), ls_itemvalue);
				}
				else
				{
					return new PBInt(0);
				}
			}
			try
			{
				try
				{
					oleerrorsubmission = (PBOleObject)base.CreateInstance(typeof(PBOleObject));
					oleerrorsubmission.connectToNewObject("EvtaRo.ErrorDetails");
					li_index = new PBInt(1);
					// Items are 1-based. Each name is looked up to get its value, and the
					// name/value pair is passed to the COM object's additem.
					for (; (li_index) <= (ao_message.of_getitemcount()); li_index = (PBInt)((li_index) + ((short)1)))
					{
						ls_itemname = ao_message.of_getitemname(li_index);
						ao_message.of_getitem(ls_itemname, ref ls_itemvalue);
						oleerrorsubmission.__invoke_method(new PBString("additem"), new PBUInt((ushort)2), new PBUnboundedAnyArray(new PBAny[] { (PBAny)ls_itemname, (PBAny)ls_itemvalue }), PBBoolean.True);
					}
				}
				catch (DivideByZeroException)
				{
					PBRuntimeError.Throw(RuntimeErrorCode.DivideByZero);
					throw new System.Exception();
				}
				catch (System.NullReferenceException)
				{
					PBRuntimeError.Throw(RuntimeErrorCode.InvalidUseOfNull);
					throw new System.Exception();
				}
				catch (System.IndexOutOfRangeException)
				{
					PBRuntimeError.Throw(RuntimeErrorCode.IndexOutOfRange);
					throw new System.Exception();
				}
			}
			catch (PBThrowableE ex)
			{
				lpb_error = ex.E;
				WinFunctions.MessageBox(new PBString("Error submitting details to WeldaVan"), new PBString("There was an error submitting error details to WeldaVan for analysis: \r\n") + lpb_error.Text);
				return -1;
			}
			WinFunctions.RegistryGet(is_runningregkey, new PBString("version_major"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_version_major);
			WinFunctions.RegistryGet(is_runningregkey, new PBString("version_minor"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_version_minor);
			WinFunctions.RegistryGet(is_runningregkey, new PBString("version_patch"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_version_patch);
			WinFunctions.RegistryGet(is_runningregkey, new PBString("version_ebf"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_version_ebf);
			WinFunctions.RegistryGet(is_runningregkey, new PBString("profile"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_profile);
			WinFunctions.RegistryGet(is_runningregkey, new PBString("userid"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_userid);
			WinFunctions.RegistryGet(is_runningregkey, new PBString("customerid"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref ls_customerid);
			// Builds major.minor.patch, for example "7", "2" and "0" give "7.2.0". A non-empty EBF
			// value then appends " EBF 3" to make "7.2.0 EBF 3".
			ls_PSversion = ls_version_major + (new PBString(".")) + ls_version_minor + (new PBString(".")) + ls_version_patch;
			if (ls_version_ebf > new PBString(""))
			{
				ls_PSversion = ls_PSversion + (new PBString(" EBF ")) + ls_version_ebf;
			}
			try
			{
				try
				{
					// Called before the notify object is created, and its result is not kept.
					getappobj().getlicensing();
					olenotify = (PBOleObject)base.CreateInstance(typeof(PBOleObject));
					olenotify.connectToNewObject(new PBString("EvtaRo.Notify"));
					// Hands over the submission object filled above, with a fixed product label,
					// in a single notifycrmerror call.
					olenotify.__invoke_method(new PBString("notifycrmerror"), new PBUInt((ushort)2), new PBUnboundedAnyArray(new PBAny[] { (PBAny)oleerrorsubmission, (PBAny)new PBString("WeldaVan CRM") }), PBBoolean.True);
				}
				catch (DivideByZeroException)
				{
					PBRuntimeError.Throw(RuntimeErrorCode.DivideByZero);
					throw new System.Exception();
				}
				catch (System.NullReferenceException)
				{
					PBRuntimeError.Throw(RuntimeErrorCode.InvalidUseOfNull);
					throw new System.Exception();
				}
				catch (System.IndexOutOfRangeException)
				{
					PBRuntimeError.Throw(RuntimeErrorCode.IndexOutOfRange);
					throw new System.Exception();
				}
			}
			catch (PBThrowableE ex)
			{
				lpb_notifyerror = ex.E;
				WinFunctions.MessageBox(new PBString("Error submitting details to WeldaVan"), new PBString("There was an error submitting error details to WeldaVan for analysis: \r\n") + lpb_notifyerror.Text);
				return -1;
			}
			return 1;
		}

		[PBFunction("setapplication", new string[] {"n_internal_application"}, PBModifier.Public, PBFunctionType.Function)]
		public override PBInt setapplication(c__n_internal_application ao_application)
		{
			PBInt returnvalue = new PBInt();
			PBString ls_null = new PBString();
			// The base call runs first. Its result is what this method returns, whatever the
			// registry reads below find.
			returnvalue = base.setapplication(ao_application);
			is_errortext = new PBString("");
			is_errorsource = new PBString("");
			il_errorcode = new PBInt(0);
			// Clears the lock, so calling setapplication again makes the settings editable.
			ib_settingslocked = new PBBoolean(false);
			il_mode = _u0023_error_mode_messagebox;
			ib_multiplelogs = new PBBoolean(true);
			// A machine-wide value sets the default log location, and the next check falls back to
			// a fixed folder when it is null or only whitespace.
			WinFunctions.RegistryGet(new PBString("HKEY_LOCAL_MACHINE\\SOFTWARE\\Wow6432Node\\WeldaVan\\WeldaVanFramework"), new PBString("SystemEnabledLogSections"), new PBRegistryValueTypeValue(PBRegistryValueType.RegString), ref is_loglocation);
			if (PBSystemFunctions.Trim(is_loglocation) == new PBString("") | PBSystemFunctions.IsNull(is_loglocation))
			{
				is_loglocation = new PBString("C:\\PSErrors\\");
			}
			// The same local is reused as the buffer for each per-user value. A per-user entry is
			// applied only when its RegistryGet returns 1.
			if (WinFunctions.RegistryGet(new PBString("hkey_current_user\\software\\prospectsoftcrm\\errorobj"), new PBString("mode"), ref ls_null) == new PBInt(1))
			{
				// Applied only if the text is numeric, and without the 1..4 check that setmode
				// applies.
				if (PBSystemFunctions.IsNumber(ls_null))
				{
					il_mode = PBSystemFunctions.Long(ls_null);
				}
			}
			if (WinFunctions.RegistryGet(new PBString("hkey_current_user\\software\\prospectsoftcrm\\errorobj"), new PBString("loglocation"), ref ls_null) == new PBInt(1))
			{
				is_loglocation = ls_null;
			}
			if (WinFunctions.RegistryGet(new PBString("hkey_current_user\\software\\prospectsoftcrm\\errorobj"), new PBString("multilog"), ref ls_null) == new PBInt(1))
			{
				// Any value other than "true" in some letter case turns multi-file logging off.
				if (PBSystemFunctions.Lower(ls_null) == new PBString("true"))
				{
					ib_multiplelogs = new PBBoolean(true);
				}
				else
				{
					ib_multiplelogs = new PBBoolean(false);
				}
			}
			return returnvalue;
		}

		/// <summary>
		/// The location is passed to the logger only when it is first created. Later setlogoptions
		/// calls don't change an existing logger.
		/// </summary>
		[PBFunction("getlogfilelogger", new string[] {  }, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBOleObject getlogfilelogger()
		{
			if (!PBSystemFunctions.IsValid(io_logfilewriter))
			{
				io_logfilewriter = (PBOleObject)base.CreateInstance(typeof(PBOleObject));
				io_logfilewriter.connectToNewObject("WeldaVan.Configuration.FileLogger");
				io_logfilewriter.__invoke_method(new PBString("setlogfile"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new PBAny[] { (PBAny)is_loglocation }), PBBoolean.True);
				io_logfilewriter.__invoke_method(new PBString("setlogenabled"), new PBUInt((ushort)1), new PBUnboundedAnyArray(new PBAny[] { (PBAny)new PBBoolean(true) }), PBBoolean.True);
			}
			return io_logfilewriter;
		}

		[PBFunction("trackexception", new string[] {"integer", "string", "string", "string", "integer", "string"}, PBModifier.Public, PBFunctionType.Function)]
		public virtual PBInt trackexception(PBInt errornumber, PBString errortext, PBString errorobject, PBString errorfunction, PBInt errorline, PBString errordetails)
		{
			PBInt li_rtn = new PBInt();
			if (!PBSystemFunctions.IsValid(io_comdiagnostics))
			{
				io_comdiagnostics = (PBOleObject)base.CreateInstance(typeof(PBOleObject));
				li_rtn = (PBInt)io_comdiagnostics.connectToNewObject("WeldaVan.Configuration.ComDiagnostics");
				// A non-zero connect result is reported through throwerror under the current mode.
				// The field is then cleared and -1 returned, so a later call tries to connect
				// again.
				if (li_rtn != 0)
				{
					this.throwerror(new PBString("Exception Manager"), new PBString("Failed to load Com Diagnostics"));
					io_comdiagnostics = null;
					return -1;
				}
			}
			// Sends the six arguments plus the current date and time, seven values in all,
			// matching the count passed.
			io_comdiagnostics.__invoke_method(new PBString("pbtraceexception"), new PBUInt((ushort)7), new PBUnboundedAnyArray(new PBAny[] { (PBAny)errornumber, (PBAny)errortext, (PBAny)errorobject, (PBAny)errorfunction, (PBAny)errorline, (PBAny)errordetails, (PBAny)PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now()) }), PBBoolean.True);
			return 1;
		}

		[PBEvent("create")]
		public override void create()
		{
			base.create();
			return;
		}

		[PBEvent("destroy")]
		public override void destroy()
		{
			base.destroy();
			return;
		}

		[PBVariable(VariableTypeKind.Instance, "is_errortext", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBString is_errortext = PBString.DefaultValue;
		[PBVariable(VariableTypeKind.Instance, "is_errorsource", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBString is_errorsource = PBString.DefaultValue;
		[PBVariable(VariableTypeKind.Instance, "il_errorcode", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBLong il_errorcode = PBLong.DefaultValue;
		[PBVariable(VariableTypeKind.Instance, "il_mode", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBLong il_mode = PBLong.DefaultValue;
		[PBVariable(VariableTypeKind.Instance, "is_loglocation", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBString is_loglocation = PBString.DefaultValue;
		[PBVariable(VariableTypeKind.Instance, "ib_multiplelogs", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBBoolean ib_multiplelogs = PBBoolean.DefaultValue;
		[PBVariable(VariableTypeKind.Instance, "ib_settingslocked", null, "n_internal_error", null, null, PBModifier.Protected, "")]
		protected PBBoolean ib_settingslocked = PBBoolean.DefaultValue;

		public c__n_internal_error()
		{
			this._init();
			return;
		}

		/// <summary>
		/// A PBAny holding an unbounded array is unpacked into a new instance, which is returned
		/// only when FromUnboundedAnyArray reports a positive count, and null otherwise. Any other
		/// content is cast directly.
		/// </summary>
		public static explicit operator c__n_internal_error (PBAny v)
		{
			if (v.Value is PBUnboundedAnyArray)
			{
				PBUnboundedAnyArray ar;
				ar = (PBUnboundedAnyArray)v.Value;
				var ret = new c__n_internal_error();
				if (ret.FromUnboundedAnyArray(ar) > 0)
				{
					return ret;
				}
				else
				{
					return null;
				}
			}
			return (c__n_internal_error)v.Value;
		}
		/// <summary>
		/// Per-user key that senderrorreport reads for the network-server and notify flags and for
		/// version and identity values.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "is_runningregkey", null, "n_internal_error", "HKEY_CURRENT_USER\\Software\\WeldaVanCRM\\AppRunning", typeof(PBString), 
			PBModifier.Private, "= 'HKEY_CURRENT_USER\\Software\\WeldaVanCRM\\AppRunning'")]
		[PBConstant]
		protected static PBString is_runningregkey = new PBString("HKEY_CURRENT_USER\\Software\\WeldaVanCRM\\AppRunning");
		/// <summary>
		/// Lower and upper bounds used by setmode, matching the first and last of the four mode
		/// constants below.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "min_error_mode", null, "n_internal_error", 1, typeof(PBInt), PBModifier.Protected, "= 1")]
		[PBConstant]
		protected static PBLong min_error_mode = 1;
		[PBVariable(VariableTypeKind.Instance, "max_error_mode", null, "n_internal_error", 4, typeof(PBInt), PBModifier.Protected, "= 4")]
		[PBConstant]
		protected static PBLong max_error_mode = 4;
		/// <summary>
		/// The four modes that throwerror acts on: 1 keeps the error on the object only, 2 writes
		/// it to the log file, 3 shows a message box, and 4 throws.
		/// </summary>
		[PBVariable(VariableTypeKind.Instance, "#error_mode_objectonly", null, "n_internal_error", 1, typeof(PBInt), PBModifier.Public, "= 1")]
		[PBConstant]
		public static PBLong _u0023_error_mode_objectonly = 1;
		[PBVariable(VariableTypeKind.Instance, "#error_mode_logfile", null, "n_internal_error", 2, typeof(PBInt), PBModifier.Public, "= 2")]
		[PBConstant]
		public static PBLong _u0023_error_mode_logfile = 2;
		[PBVariable(VariableTypeKind.Instance, "#error_mode_messagebox", null, "n_internal_error", 3, typeof(PBInt), PBModifier.Public, "= 3")]
		[PBConstant]
		public static PBLong _u0023_error_mode_messagebox = 3;
		[PBVariable(VariableTypeKind.Instance, "#error_mode_throw", null, "n_internal_error", 4, typeof(PBInt), PBModifier.Public, "= 4")]
		[PBConstant]
		public static PBLong _u0023_error_mode_throw = 4;
	}

