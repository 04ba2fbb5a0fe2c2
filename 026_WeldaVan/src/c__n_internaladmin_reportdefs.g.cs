[Sybase.PowerBuilder.PBGroupAttribute("n_internaladmin_reportdefs", (Sybase.PowerBuilder.PBGroupType)2, "", "c:\\users\\administrator\\desktop\\powerbuilder repositories\\7.02.000\\7.02.000000 2017-10-02 plj 2. full build\\adminobj.pbl", (string)null, "dotnetxmlapi")]
internal class c__n_internaladmin_reportdefs : c__n_internaldataobj_admin
{	

#region Instance Variable Declarations
	[Sybase.PowerBuilder.PBVariableAttribute((Sybase.PowerBuilder.VariableTypeKind)2, "io_detail"
		, null
		, "n_internaladmin_reportdefs"
		, (System.Object)null
		, (System.Type)null
		, (Sybase.PowerBuilder.PBModifier)2
		, "")]
	protected c__n_comadmindata_reportdefs io_detail;

	[Sybase.PowerBuilder.PBConstantAttribute]
	[Sybase.PowerBuilder.PBVariableAttribute((Sybase.PowerBuilder.VariableTypeKind)2, "app_images_path_keyword"
		, null
		, "n_internaladmin_reportdefs"
		, (System.Object)"{AppImagesPath}"
		, typeof(Sybase.PowerBuilder.PBString)
		, (Sybase.PowerBuilder.PBModifier)1
		, "= '{AppImagesPath}'")]
	protected static Sybase.PowerBuilder.PBString app_images_path_keyword = new Sybase.PowerBuilder.PBString("{AppImagesPath}");

	[Sybase.PowerBuilder.PBVariableAttribute((Sybase.PowerBuilder.VariableTypeKind)2, "xmlapi_images_path_keyword"
		, null
		, "n_internaladmin_reportdefs"
		, (System.Object)"{XMLAPIImagesPath}"
		, typeof(Sybase.PowerBuilder.PBString)
		, (Sybase.PowerBuilder.PBModifier)1
		, "= '{XMLAPIImagesPath}'")]
	[Sybase.PowerBuilder.PBConstantAttribute]
	protected static Sybase.PowerBuilder.PBString xmlapi_images_path_keyword = new Sybase.PowerBuilder.PBString("{XMLAPIImagesPath}");
#endregion

	public c__n_internaladmin_reportdefs()
	{
		_init();
	}

	public static explicit operator c__n_internaladmin_reportdefs(Sybase.PowerBuilder.PBAny v)
	{
		if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray)
		{
			Sybase.PowerBuilder.PBUnboundedAnyArray values = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
			c__n_internaladmin_reportdefs result = new c__n_internaladmin_reportdefs();
			if (result.FromUnboundedAnyArray(values) > 0)
			{
				return result;
			}
			return null;
		}
		return (c__n_internaladmin_reportdefs)v.Value;
	}

#region Events
#region Constructor events
	[Sybase.PowerBuilder.PBEventAttribute("create")]
	public override void create ()
	{
		base.create();
	}	
#endregion


#region Destructor events
	[Sybase.PowerBuilder.PBEventAttribute("destroy")]
	public override void destroy ()
	{
		base.destroy();
	}	
#endregion

	[Sybase.PowerBuilder.PBEventAttribute("constructor")]
	[Sybase.PowerBuilder.PBEventTokenAttribute((Sybase.PowerBuilder.PBEventTokens)76)]
	public override Sybase.PowerBuilder.PBLong constructor ()
	{
		Sybase.PowerBuilder.PBLong ll_rc = Sybase.PowerBuilder.PBLong.DefaultValue;
		
		base.constructor();
		this.ids_data.DataObject= new Sybase.PowerBuilder.PBString("d_admin_reportdefs");
		
		return new Sybase.PowerBuilder.PBLong(0);
	}	
#endregion

	[Sybase.PowerBuilder.PBFunctionAttribute("getdefaultruntimelibrary"
		, new string[] {
		}
		, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual Sybase.PowerBuilder.PBString getdefaultruntimelibrary ()
{
	Sybase.PowerBuilder.PBString ls_path = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBInt li_version = Sybase.PowerBuilder.PBInt.DefaultValue;
	Sybase.PowerBuilder.PBEnvironment env = (Sybase.PowerBuilder.PBEnvironment)((Sybase.PowerBuilder.IPBSession)Sybase.PowerBuilder.PBSessionBase.GetCurrentSession()).CreateInstance( typeof( Sybase.PowerBuilder.PBEnvironment ) );
	Sybase.PowerBuilder.PBInt li_rc = Sybase.PowerBuilder.PBInt.DefaultValue;
	
	li_rc = Sybase.PowerBuilder.PBSystemFunctions.GetEnvironment<Sybase.PowerBuilder.PBEnvironment>( ref env );
	if ((bool)(li_rc != new Sybase.PowerBuilder.PBInt(1)))
	{
		return new Sybase.PowerBuilder.PBString("");
	}
	li_version = env.pbMajorRevision;
	//Get profile path
	ls_path = c__f_addbackslashtopath.f_addbackslashtopath(getappobj().getdotnetprofile().getappkeyworddata(new Sybase.PowerBuilder.PBString("ProfileReportsPath")));
	if ((bool)(li_version == new Sybase.PowerBuilder.PBInt(9)))
	{
		ls_path += new Sybase.PowerBuilder.PBString("report9.pbd");
	}
	else
	{
		ls_path += new Sybase.PowerBuilder.PBString("report.pbd");
	}
	return ls_path;
}
[Sybase.PowerBuilder.PBFunctionAttribute("libraryexport"
	, new string[] {
	"long", "string", "boolean"}
	, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual Sybase.PowerBuilder.PBInt libraryexport (Sybase.PowerBuilder.PBLong row, Sybase.PowerBuilder.PBString reportlibrary, Sybase.PowerBuilder.PBBoolean checkdate)
{
	Sybase.PowerBuilder.PBLong rlrow = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBLong rowstart = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBLong rowend = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBLong rccode = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBLong tagrc = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBString reportid = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString retrc = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString reportdef = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString comment = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString full_reportlibrary_path = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString errorlist = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString ls_temp1 = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString ls_temp2 = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString app_images_path = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString xmlapi_images_path = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBArray errorarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
	Sybase.PowerBuilder.PBArray objectarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
	Sybase.PowerBuilder.PBArray emptyarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
	Sybase.PowerBuilder.PBDate lastwritedate = Sybase.PowerBuilder.PBDate.DefaultValue;
	Sybase.PowerBuilder.PBTime lastwritetime = Sybase.PowerBuilder.PBTime.DefaultValue;
	Sybase.PowerBuilder.PBDateTime lastwritedatetime = Sybase.PowerBuilder.PBDateTime.DefaultValue;
	Sybase.PowerBuilder.PBDateTime lastupdate = Sybase.PowerBuilder.PBDateTime.DefaultValue;
	c__n_comadmindata_reportdefs ldo_detail = null;
	c__n_ds lds_definition = null;
	c__n_cst_string cstr_str = (c__n_cst_string)((Sybase.PowerBuilder.IPBSession)Sybase.PowerBuilder.PBSessionBase.GetCurrentSession()).CreateInstance( typeof( c__n_cst_string ) );
	c__n_cst_filesrv filesrv = null;
	Sybase.PowerBuilder.PBLong startpos = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBLong endpos = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBThrowable throwreturn = null;
	
	try
	{
		try
		{
			filesrv = (c__n_cst_filesrvwin32)(((Sybase.PowerBuilder.IPBSession)SessionInstance).CreateInstance( typeof( c__n_cst_filesrvwin32 ) ));
			lds_definition = (c__n_ds)(((Sybase.PowerBuilder.IPBSession)SessionInstance).CreateInstance( typeof( c__n_ds ) ));
			lds_definition.of_setbase( new Sybase.PowerBuilder.PBBoolean(true) );
			if ((bool)(row < (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0) | row > rowcount()))
			{
				return new Sybase.PowerBuilder.PBInt(-1);
			}
			app_images_path = getappobj().getinstallation().getinstallationstringbyname(new Sybase.PowerBuilder.PBString("appimagespath"));
			xmlapi_images_path = getappobj().getinstallation().getinstallationstringbyname(new Sybase.PowerBuilder.PBString("xmlapiimagespath"));
			full_reportlibrary_path = this.of_fullreportlibrarypath(reportlibrary);
			if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.FileExists(full_reportlibrary_path)))
			{
				//Get the last update time of the library
				rccode = (Sybase.PowerBuilder.PBLong)(filesrv.of_getlastwritedatetime(full_reportlibrary_path, ref lastwritedate, ref lastwritetime));
				if ((bool)(rccode != (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))
				{
					errorlist = new Sybase.PowerBuilder.PBString("A problem was encountered reading the exported report library.");
				}
				lastwritedatetime = Sybase.PowerBuilder.PBSystemFunctions.DateTime(lastwritedate, lastwritetime);
			}
			else
			{
				//Create a new, empty library
				rccode = (Sybase.PowerBuilder.PBLong)(Sybase.PowerBuilder.PBSystemFunctions.LibraryCreate(full_reportlibrary_path));
				if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNull(rccode)))
				{
					rccode = new Sybase.PowerBuilder.PBInt(-1);
				}
				if ((bool)(rccode != (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))
				{
					errorlist = new Sybase.PowerBuilder.PBString("A problem was encountered creating a new exported report library.");
				}
				lastwritedatetime = Sybase.PowerBuilder.PBSystemFunctions.DateTime((Sybase.PowerBuilder.PBAny)new Sybase.PowerBuilder.PBString("1900-01-01"));
			}
			if ((bool)(rccode == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))
			{
				if ((bool)(row == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
				{
					rowstart = new Sybase.PowerBuilder.PBInt(1);
					rowend = rowcount();
				}
				else
				{
					rowstart = row;
					rowend = row;
				}
				ldo_detail = this.getdetailobj();
				for (rlrow = rowstart; (bool)(rlrow <= rowend); rlrow += (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1))
				{
					lastupdate = this.ids_data.GetItemDateTime(rlrow, new Sybase.PowerBuilder.PBString("lastupdatedtimestamp"));
					if ((bool)(lastupdate >= lastwritedatetime | checkdate == new Sybase.PowerBuilder.PBBoolean(false)))
					{
						objectarray.AssignFrom(emptyarray);
						reportid = this.ids_data.GetItemString(rlrow, new Sybase.PowerBuilder.PBString("reportid"));
						comment = this.ids_data.GetItemString(rlrow, new Sybase.PowerBuilder.PBString("memo"));
						if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNull(comment)))
						{
							comment = new Sybase.PowerBuilder.PBString("");
						}
						//Read in the complete report definition
						rccode = (Sybase.PowerBuilder.PBLong)(ldo_detail.load(reportid));
						if ((bool)(rccode != (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))
						{
							errorarray[errorarray.Extend(System.Convert.ToInt32(Sybase.PowerBuilder.PBSystemFunctions.UpperBound(errorarray) + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))] = reportid;
						}
						else
						{
							reportdef = ldo_detail.getreportdefinition(new Sybase.PowerBuilder.PBInt(1));
							//Embed extra info for import functions if applicable
							//This algorithm will wreck tokens not containing both a left and a right square bracket
							if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Pos(reportdef, new Sybase.PowerBuilder.PBString("[[")) > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
							{
								lds_definition.Create(reportdef);
								this.of_getobjects_4_345252223_4_pf2020001210(lds_definition.inv_base, ref objectarray, new Sybase.PowerBuilder.PBString("*"), new Sybase.PowerBuilder.PBString("*"), new Sybase.PowerBuilder.PBBoolean(true));
								for (tagrc = new Sybase.PowerBuilder.PBInt(1); (bool)(tagrc <= Sybase.PowerBuilder.PBSystemFunctions.UpperBound(objectarray)); tagrc += (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1))
								{
									ls_temp2 = lds_definition.Describe((Sybase.PowerBuilder.PBString)(objectarray[tagrc]) + new Sybase.PowerBuilder.PBString(".Tooltip.Tip"));
									startpos = Sybase.PowerBuilder.PBSystemFunctions.Pos(ls_temp2, new Sybase.PowerBuilder.PBString("[[")) + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
									endpos = Sybase.PowerBuilder.PBSystemFunctions.Pos(ls_temp2, new Sybase.PowerBuilder.PBString("]]")) - (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
									if ((bool)(startpos < endpos))
									{
										ls_temp1 = Sybase.PowerBuilder.PBSystemFunctions.Mid(ls_temp2, (Sybase.PowerBuilder.PBLong)(startpos + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)), endpos - startpos);
										ls_temp2 = Sybase.PowerBuilder.PBSystemFunctions.Left(ls_temp2, (Sybase.PowerBuilder.PBLong)(startpos - (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2))) + Sybase.PowerBuilder.PBSystemFunctions.Right(ls_temp2, Sybase.PowerBuilder.PBSystemFunctions.Len(ls_temp2) - (endpos + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2)));
										lds_definition.Modify((Sybase.PowerBuilder.PBString)(objectarray[tagrc]) + new Sybase.PowerBuilder.PBString(".Tooltip.Tip='") + ls_temp2 + new Sybase.PowerBuilder.PBString("'"));
										if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Right(ls_temp1, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)) != new Sybase.PowerBuilder.PBString(";")))
										{
											ls_temp1 = ls_temp1 + new Sybase.PowerBuilder.PBString(";");
										}
										lds_definition.Modify((Sybase.PowerBuilder.PBString)(objectarray[tagrc]) + new Sybase.PowerBuilder.PBString(".Tag='") + ls_temp1 + new Sybase.PowerBuilder.PBString("'"));
									}
								}
								reportdef = lds_definition.Describe(new Sybase.PowerBuilder.PBString("DataWindow.Syntax"));
							}
							reportdef = cstr_str.of_globalreplace(reportdef, app_images_path_keyword, app_images_path);
							reportdef = cstr_str.of_globalreplace(reportdef, xmlapi_images_path_keyword, xmlapi_images_path);
							if ((bool)(!Sybase.PowerBuilder.PBSystemFunctions.IsNull(new Sybase.PowerBuilder.PBAny((Sybase.PowerBuilder.PBPowerObject)(c__n_abs_uifeedbackcontroller)(Sybase.PowerBuilder.PBSystemFunctions.PBCheckNull(getappobj().getuifeedbackcontroller()))))))
							{
								getappobj().getuifeedbackcontroller().of_setmicrohelp((Sybase.PowerBuilder.PBString)(new Sybase.PowerBuilder.PBString("Exporting report ") + Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)rlrow)) + new Sybase.PowerBuilder.PBString(" of ") + Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)rowend) + new Sybase.PowerBuilder.PBString(": ") + reportid);
							}
							do
							{
							}
							while ((bool)Sybase.PowerBuilder.PBSystemFunctions.Yield());
							rccode = (Sybase.PowerBuilder.PBLong)(Sybase.PowerBuilder.PBSystemFunctions.LibraryImport(full_reportlibrary_path, reportid, new Sybase.PowerBuilder.PBLibImportTypeValue(Sybase.PowerBuilder.PBLibImportType.ImportDataWindow), reportdef, ref retrc, comment));
							if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNull(rccode)))
							{
								rccode = new Sybase.PowerBuilder.PBInt(-1);
							}
							if ((bool)(rccode != (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1) | retrc > new Sybase.PowerBuilder.PBString("")))
							{
								errorarray[errorarray.Extend(System.Convert.ToInt32(Sybase.PowerBuilder.PBSystemFunctions.UpperBound(errorarray) + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)))] = reportid;
							}
							if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Pos(reportid, new Sybase.PowerBuilder.PBString("@")) > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
							{
								reportdef = cstr_str.of_globalreplace(reportdef, new Sybase.PowerBuilder.PBString("detail("), new Sybase.PowerBuilder.PBString("detail(height.autosize=yes "));
								rccode = (Sybase.PowerBuilder.PBLong)(Sybase.PowerBuilder.PBSystemFunctions.LibraryImport(full_reportlibrary_path, 
									(Sybase.PowerBuilder.PBString)(Sybase.PowerBuilder.PBSystemFunctions.Left(reportid, Sybase.PowerBuilder.PBSystemFunctions.Len(reportid) - (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2))) , new Sybase.PowerBuilder.PBLibImportTypeValue(Sybase.PowerBuilder.PBLibImportType.ImportDataWindow), reportdef, ref retrc, comment));
							}
						}
					}
				}
			}
			((Sybase.PowerBuilder.IPBSession)SessionInstance).DestroyObject(filesrv);
			if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Len(errorlist) > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
			{
				getappobj().geterror().throwerror(getappobj().getappname(), errorlist);
				return new Sybase.PowerBuilder.PBInt(-1);
			}
			if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.UpperBound(errorarray) > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
			{
				this.of_arraytostring_3_345252223_31881964709(cstr_str, (Sybase.PowerBuilder.PBUnboundedStringArray)errorarray.ToUnbounded( typeof( Sybase.PowerBuilder.PBString ) ), new Sybase.PowerBuilder.PBString(", "), ref errorlist);
				errorlist = new Sybase.PowerBuilder.PBString("Problems were encountered exporting the following ") + Sybase.PowerBuilder.PBSystemFunctions.String((Sybase.PowerBuilder.PBAny)Sybase.PowerBuilder.PBSystemFunctions.UpperBound(errorarray)) + new Sybase.PowerBuilder.PBString(" reports:\r\n") + errorlist;
				getappobj().geterror().throwerror(getappobj().getappname(), errorlist);
				return new Sybase.PowerBuilder.PBInt(-1);
			}
			return new Sybase.PowerBuilder.PBInt(1);
		}
		catch (System.DivideByZeroException)
		{
			Sybase.PowerBuilder.PBRuntimeError.Throw((Sybase.PowerBuilder.RuntimeErrorCode)Sybase.PowerBuilder.RuntimeErrorCode.ExceptionDivideByZero);
			throw new System.Exception();
		}
		catch (System.NullReferenceException)
		{
			Sybase.PowerBuilder.PBRuntimeError.Throw((Sybase.PowerBuilder.RuntimeErrorCode)Sybase.PowerBuilder.RuntimeErrorCode.ExceptionNullObjectReference);
			throw new System.Exception();
		}
		catch (System.IndexOutOfRangeException)
		{
			Sybase.PowerBuilder.PBRuntimeError.Throw((Sybase.PowerBuilder.RuntimeErrorCode)Sybase.PowerBuilder.RuntimeErrorCode.ExceptionSubscriptOutOfRange);
			throw new System.Exception();
		}
	}
	catch (Sybase.PowerBuilder.PBThrowableE __ex)
	{
		throwreturn = __ex.E;
		getappobj().geterror().throwerror(new Sybase.PowerBuilder.PBString("Error exporting reports"), throwreturn.Text);
	}
	return new Sybase.PowerBuilder.PBInt(-1);
}
[Sybase.PowerBuilder.PBFunctionAttribute("librarygetreport"
	, new string[] {
	"string", "string"}
	, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual Sybase.PowerBuilder.PBString librarygetreport (Sybase.PowerBuilder.PBString reportlibrary, Sybase.PowerBuilder.PBString reportname)
{
	Sybase.PowerBuilder.PBString reportdef = Sybase.PowerBuilder.PBString.DefaultValue;
	
	if ((bool)(reportname == new Sybase.PowerBuilder.PBString("") | Sybase.PowerBuilder.PBSystemFunctions.IsNull(reportname)))
	{
		return new Sybase.PowerBuilder.PBString("");
	}
	//Add full path to library
	reportlibrary = this.of_fullreportlibrarypath(reportlibrary);
	reportdef = Sybase.PowerBuilder.PBSystemFunctions.LibraryExport(reportlibrary, reportname, new Sybase.PowerBuilder.PBLibExportTypeValue(Sybase.PowerBuilder.PBLibExportType.ExportDataWindow));
	return reportdef;
}
[Sybase.PowerBuilder.PBFunctionAttribute("librarysetreport"
	, new string[] {
	"string", "string", "string", "string", "ref string"}
	, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual Sybase.PowerBuilder.PBInt librarysetreport (Sybase.PowerBuilder.PBString reportlibrary, Sybase.PowerBuilder.PBString reportname, Sybase.PowerBuilder.PBString reportdefinition, Sybase.PowerBuilder.PBString comments, ref Sybase.PowerBuilder.PBString errors)
{
	Sybase.PowerBuilder.PBInt libcode = Sybase.PowerBuilder.PBInt.DefaultValue;
	
	if ((bool)(reportname == new Sybase.PowerBuilder.PBString("") | Sybase.PowerBuilder.PBSystemFunctions.IsNull(reportname)))
	{
		return new Sybase.PowerBuilder.PBInt(-1);
	}
	if ((bool)(reportdefinition == new Sybase.PowerBuilder.PBString("") | Sybase.PowerBuilder.PBSystemFunctions.IsNull(reportdefinition)))
	{
		return new Sybase.PowerBuilder.PBInt(-1);
	}
	if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.IsNull(comments)))
	{
		comments = new Sybase.PowerBuilder.PBString("");
	}
	//Add full path to library
	reportlibrary = this.of_fullreportlibrarypath(reportlibrary);
	if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.FileExists(reportlibrary)))
	{
		libcode = new Sybase.PowerBuilder.PBInt(1);
	}
	else
	{
		libcode = Sybase.PowerBuilder.PBSystemFunctions.LibraryCreate(reportlibrary);
	}
	if ((bool)(libcode == new Sybase.PowerBuilder.PBInt(1)))
	{
		libcode = Sybase.PowerBuilder.PBSystemFunctions.LibraryImport(reportlibrary, reportname, new Sybase.PowerBuilder.PBLibImportTypeValue(Sybase.PowerBuilder.PBLibImportType.ImportDataWindow), reportdefinition, ref errors, comments);
	}
	return libcode;
}
[Sybase.PowerBuilder.PBFunctionAttribute("of_fullreportlibrarypath"
	, new string[] {
	"string"}
	, (Sybase.PowerBuilder.PBModifier)2, (Sybase.PowerBuilder.PBFunctionType)4)]
private Sybase.PowerBuilder.PBString of_fullreportlibrarypath (Sybase.PowerBuilder.PBString reportlibrary)
{
	if ((bool)(reportlibrary == new Sybase.PowerBuilder.PBString("") | Sybase.PowerBuilder.PBSystemFunctions.IsNull(reportlibrary)))
	{
		reportlibrary = this.getdefaultruntimelibrary();
	}
	if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Pos(reportlibrary, new Sybase.PowerBuilder.PBString("\\")) == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
	{
		reportlibrary = c__f_addbackslashtopath.f_addbackslashtopath((Sybase.PowerBuilder.PBString)((Sybase.PowerBuilder.PBExtObject)getappobj().getprofile().getdotnetobject()).__invoke_method(new Sybase.PowerBuilder.PBString("getappkeyworddata"), new Sybase.PowerBuilder.PBUInt((ushort)1), new Sybase.PowerBuilder.PBUnboundedAnyArray(new Sybase.PowerBuilder.PBAny[] { (Sybase.PowerBuilder.PBAny)new Sybase.PowerBuilder.PBString("ProfileReportsPath") }), Sybase.PowerBuilder.PBBoolean.True)) + reportlibrary;
	}
	if (!(bool)(Sybase.PowerBuilder.PBSystemFunctions.Right(reportlibrary, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(4)) == new Sybase.PowerBuilder.PBString(".pbl") | Sybase.PowerBuilder.PBSystemFunctions.Right(reportlibrary, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(4)) == new Sybase.PowerBuilder.PBString(".pbd")))
	{
		reportlibrary += new Sybase.PowerBuilder.PBString(".pbl");
	}
	return reportlibrary;
}
[Sybase.PowerBuilder.PBFunctionAttribute("getdetailobj"
	, new string[] {
	}
	, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual c__n_comadmindata_reportdefs getdetailobj ()
{
	if ((bool)(!Sybase.PowerBuilder.PBSystemFunctions.IsValid(io_detail)))
	{
		// getcomobject creates the same class as CreateInstance(typeof(c__n_comadmindata_reportdefs)) and also hands it the
		// internal application, without which libraryexport stops with a null object reference.
		io_detail = (c__n_comadmindata_reportdefs)getappobj().getcomobject(new Sybase.PowerBuilder.PBString("reportdefs"), new Sybase.PowerBuilder.PBInt(2));
	}
	return io_detail;
}
[Sybase.PowerBuilder.PBFunctionAttribute("librarygetcomment"
	, new string[] {
	"string", "string"}
	, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual Sybase.PowerBuilder.PBString librarygetcomment (Sybase.PowerBuilder.PBString reportlibrary, Sybase.PowerBuilder.PBString reportname)
{
	Sybase.PowerBuilder.PBString result = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString ls_entry = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString report_info = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBArray reportlist = new Sybase.PowerBuilder.PBUnboundedStringArray();
	Sybase.PowerBuilder.PBArray reportinfo = new Sybase.PowerBuilder.PBUnboundedStringArray();
	Sybase.PowerBuilder.PBLong li_reports = Sybase.PowerBuilder.PBLong.DefaultValue;
	c__n_cst_string lo_strings = (c__n_cst_string)((Sybase.PowerBuilder.IPBSession)Sybase.PowerBuilder.PBSessionBase.GetCurrentSession()).CreateInstance( typeof( c__n_cst_string ) );
	
	result = new Sybase.PowerBuilder.PBString("");
	if ((bool)(reportname == new Sybase.PowerBuilder.PBString("") | Sybase.PowerBuilder.PBSystemFunctions.IsNull(reportname)))
	{
		return new Sybase.PowerBuilder.PBString("");
	}
	//Add full path to library
	reportlibrary = this.of_fullreportlibrarypath(reportlibrary);
	ls_entry = Sybase.PowerBuilder.PBSystemFunctions.LibraryDirectoryEx(reportlibrary, new Sybase.PowerBuilder.PBLibDirTypeValue(Sybase.PowerBuilder.PBLibDirType.DirDataWindow));
	this.of_parsetoarray_4_345252223_4_877135576(lo_strings, ls_entry, new Sybase.PowerBuilder.PBString("\n"), ref reportlist, new Sybase.PowerBuilder.PBBoolean(false));
	for (li_reports = new Sybase.PowerBuilder.PBInt(1); (bool)(li_reports <= Sybase.PowerBuilder.PBSystemFunctions.UpperBound(reportlist)); li_reports += (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1))
	{
		report_info = (Sybase.PowerBuilder.PBString)(reportlist[li_reports]);
		this.of_parsetoarray_4_345252223_4_877135576(lo_strings, report_info, new Sybase.PowerBuilder.PBString("\t"), ref reportinfo, new Sybase.PowerBuilder.PBBoolean(false));
		if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.UpperBound(reportinfo) == (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(4)) && (bool)(Sybase.PowerBuilder.PBSystemFunctions.Lower((Sybase.PowerBuilder.PBString)(reportinfo[(Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)])) == Sybase.PowerBuilder.PBSystemFunctions.Lower(reportname)))
		{
			result = (Sybase.PowerBuilder.PBString)(reportinfo[(Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(3)]);
			break;
		}
	}
	return result;
}
[Sybase.PowerBuilder.PBFunctionAttribute("movetooltiptags"
	, new string[] {
	"string"}
	, (Sybase.PowerBuilder.PBModifier)0, (Sybase.PowerBuilder.PBFunctionType)4)]
public virtual Sybase.PowerBuilder.PBString movetooltiptags (Sybase.PowerBuilder.PBString as_reportdef)
{
	Sybase.PowerBuilder.PBString reportdef = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBArray objectarray = new Sybase.PowerBuilder.PBUnboundedStringArray();
	Sybase.PowerBuilder.PBString ls_temp1 = Sybase.PowerBuilder.PBString.DefaultValue;
	Sybase.PowerBuilder.PBString ls_temp2 = Sybase.PowerBuilder.PBString.DefaultValue;
	c__n_ds lds_definition = null;
	Sybase.PowerBuilder.PBInt i = Sybase.PowerBuilder.PBInt.DefaultValue;
	Sybase.PowerBuilder.PBLong startpos = Sybase.PowerBuilder.PBLong.DefaultValue;
	Sybase.PowerBuilder.PBLong endpos = Sybase.PowerBuilder.PBLong.DefaultValue;
	
	reportdef = as_reportdef;
	//Embed extra info for import functions if applicable
	//This algorithm will wreck tokens not containing both a left and a right square bracket
	if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Pos(reportdef, new Sybase.PowerBuilder.PBString("[[")) > (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(0)))
	{
		lds_definition = (c__n_ds)(((Sybase.PowerBuilder.IPBSession)SessionInstance).CreateInstance( typeof( c__n_ds ) ));
		lds_definition.of_setbase( new Sybase.PowerBuilder.PBBoolean(true) );
		lds_definition.Create(reportdef);
		this.of_getobjects_4_345252223_4_pf2020001210(lds_definition.inv_base, ref objectarray, new Sybase.PowerBuilder.PBString("*"), new Sybase.PowerBuilder.PBString("*"), new Sybase.PowerBuilder.PBBoolean(true));
		for (i = new Sybase.PowerBuilder.PBInt(1); (bool)(i <= (Sybase.PowerBuilder.PBInt)Sybase.PowerBuilder.PBSystemFunctions.UpperBound(objectarray)); i += (Sybase.PowerBuilder.PBInt)(short)1)
		{
			ls_temp2 = lds_definition.Describe((Sybase.PowerBuilder.PBString)(objectarray[(Sybase.PowerBuilder.PBLong)i]) + new Sybase.PowerBuilder.PBString(".Tooltip.Tip"));
			startpos = Sybase.PowerBuilder.PBSystemFunctions.Pos(ls_temp2, new Sybase.PowerBuilder.PBString("[[")) + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
			endpos = Sybase.PowerBuilder.PBSystemFunctions.Pos(ls_temp2, new Sybase.PowerBuilder.PBString("]]")) - (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1);
			if ((bool)(startpos < endpos))
			{
				ls_temp1 = Sybase.PowerBuilder.PBSystemFunctions.Mid(ls_temp2, (Sybase.PowerBuilder.PBLong)(startpos + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)), endpos - startpos);
				ls_temp2 = Sybase.PowerBuilder.PBSystemFunctions.Left(ls_temp2, (Sybase.PowerBuilder.PBLong)(startpos - (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2))) + Sybase.PowerBuilder.PBSystemFunctions.Right(ls_temp2, Sybase.PowerBuilder.PBSystemFunctions.Len(ls_temp2) - (endpos + (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(2)));
				lds_definition.Modify((Sybase.PowerBuilder.PBString)(objectarray[(Sybase.PowerBuilder.PBLong)i]) + new Sybase.PowerBuilder.PBString(".Tooltip.Tip='") + ls_temp2 + new Sybase.PowerBuilder.PBString("'"));
				if ((bool)(Sybase.PowerBuilder.PBSystemFunctions.Right(ls_temp1, (Sybase.PowerBuilder.PBLong)new Sybase.PowerBuilder.PBInt(1)) != new Sybase.PowerBuilder.PBString(";")))
				{
					ls_temp1 = ls_temp1 + new Sybase.PowerBuilder.PBString(";");
				}
				lds_definition.Modify((Sybase.PowerBuilder.PBString)(objectarray[(Sybase.PowerBuilder.PBLong)i]) + new Sybase.PowerBuilder.PBString(".Tag='") + ls_temp1 + new Sybase.PowerBuilder.PBString("'"));
			}
		}
		reportdef = lds_definition.Describe(new Sybase.PowerBuilder.PBString("DataWindow.Syntax"));
	}
	return reportdef;
}

public Sybase.PowerBuilder.PBInt of_getobjects_4_345252223_4_pf2020001210(c__pfc_n_cst_dssrv this__object, ref Sybase.PowerBuilder.PBArray as_objlist, Sybase.PowerBuilder.PBString as_objtype, Sybase.PowerBuilder.PBString as_band, Sybase.PowerBuilder.PBBoolean ab_visibleonly)
{
	Sybase.PowerBuilder.PBInt li_result = this__object.of_getobjects_4_345252223( ref as_objlist, as_objtype, as_band, ab_visibleonly );
	
	return li_result;
}

public Sybase.PowerBuilder.PBLong of_arraytostring_3_345252223_31881964709(c__pfc_n_cst_string this__object, Sybase.PowerBuilder.PBArray as_source, Sybase.PowerBuilder.PBString as_delimiter, ref Sybase.PowerBuilder.PBString as_ref_string)
{
	Sybase.PowerBuilder.PBArray la_source = new Sybase.PowerBuilder.PBUnboundedStringArray();
	la_source.AssignFrom(as_source);
	Sybase.PowerBuilder.PBLong ll_result = this__object.of_arraytostring_3_345252223( la_source, as_delimiter, ref as_ref_string );
	
	return ll_result;
}

public Sybase.PowerBuilder.PBLong of_parsetoarray_4_345252223_4_877135576(c__pfc_n_cst_string this__object, Sybase.PowerBuilder.PBString as_source, Sybase.PowerBuilder.PBString as_delimiter, ref Sybase.PowerBuilder.PBArray as_array, Sybase.PowerBuilder.PBBoolean ab_casesensitive)
{
	Sybase.PowerBuilder.PBLong ll_result = this__object.of_parsetoarray_4_345252223( as_source, as_delimiter, ref as_array, ab_casesensitive );
	
	return ll_result;
}
}
