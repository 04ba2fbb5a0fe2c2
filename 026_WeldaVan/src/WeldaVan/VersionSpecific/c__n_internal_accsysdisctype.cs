/*
 * Works out an integer discount setting for an opco from the database system configured for the
 * 'quotation_sop' module, read through the application's system connection. A data source of
 * "exchequer" (any case) gives -1, and any other value except "odbc" gives 1. For "odbc" a second
 * query counts plugin register rows whose lowercased initialisation object is
 * 'pscrmsageint.plugin': 1 when there are none, 0 otherwise. Each select is re-run for as long as
 * f_validateconnection returns false for the connection.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using System.Windows.Forms;

[PBGroupAttribute("n_internal_accsysdisctype", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_internal_accsysdisctype : c__n_internalobject
{
	public c__n_internal_accsysdisctype()
	{
		_init();
	}

    // functions
		[PBFunctionAttribute("of_getcompoundoveralldiscountvalue", new string[] {"string"}, PBModifier.Public, PBFunctionType.kUserFunction)]
		public virtual PBInt of_getcompoundoveralldiscountvalue(PBString as_opco)
		{
			c__n_tr useSQL=null;

			PBString ls_dataSource=PBString.DefaultValue;
			PBLong ll_cnt=PBLong.DefaultValue;
			PBLong procstatus;



			useSQL = getappobj().getconnectionmanager().getsystemconnection();
			do {
				ProxySQL.MigrationSelect(this, new PBTransaction(useSQL), out procstatus,  "select \"system_dbconnections\".\"dbsystem\" " +
																							   " from \"dba\".\"system_moduleconnections\",\"dba\".\"system_dbconnections\"    " +
																							   "WHERE \"system_moduleconnections\".\"connection_name\" = \"system_dbconnections\".\"connection_name\" AND    " +
																							   "\"system_moduleconnections\".\"module\" ='quotation_sop' AND    " +
																							   "\"system_moduleconnections\".\"opco\" = ", as_opco, 
																							   "    " 
	                     ,  out ls_dataSource);
			} while(!c__f_validateconnection.f_validateconnection((useSQL)));
			// Lower makes the match case-insensitive, so "Exchequer" and "EXCHEQUER" both return
			// -1 here.
			if((PBSystemFunctions.Lower(ls_dataSource)==new PBString("exchequer")))
			{
				return new PBInt(-1);
			}
			else{
				if((PBSystemFunctions.Lower(ls_dataSource)!=new PBString("odbc")))
				{
					return  (new PBInt(1));
				}
				
			}
			do {
				ProxySQL.MigrationSelect(this, new PBTransaction(useSQL), out procstatus,  "select count (*) from \"dba\".\"system_COMpluginregister\" " +
																							   "   WHERE lcase (\"system_COMpluginregister\".\"initialisationobject\")='pscrmsageint.plugin'    "
	                     ,  out ll_cnt);
			} while(!c__f_validateconnection.f_validateconnection((useSQL)));
			// Only the "odbc" case reaches this point; a count of 0 returns 1 and any positive
			// count returns 0.
			if((ll_cnt==(new PBInt(0))))
			{
				
				return  (new PBInt(1));
				
			}
			else{
				return  (new PBInt(0));
				
			}
		}

		[PBEventAttribute("create")]
		public override void create()
		{
			base.create();
		}

		[PBEventAttribute("destroy")]
		public override void destroy()
		{
			base.destroy();
		}


		/// <summary>
		/// An array payload builds a fresh instance filled by FromUnboundedAnyArray, giving null
		/// unless that returns more than 0. Any other payload is cast directly, so a null value
		/// yields null and an object of another type makes the cast throw.
		/// </summary>
		public static explicit operator c__n_internal_accsysdisctype(PBAny v) // downcast
		{
			if (v.Value is PBUnboundedAnyArray) { // array
				PBUnboundedAnyArray a = (PBUnboundedAnyArray)v.Value;
				c__n_internal_accsysdisctype result = new c__n_internal_accsysdisctype();
				if (result.FromUnboundedAnyArray(a) > 0) return result;
				else return null;
			}
			else {
				return (c__n_internal_accsysdisctype)(v.Value); // return reference to object
			}
		}
}
