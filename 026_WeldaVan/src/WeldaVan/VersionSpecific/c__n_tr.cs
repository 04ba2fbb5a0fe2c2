/*
 * Wraps a database transaction object and adds helpers on top of the inherited connect, user, name
 * and copy logic. Every SQL statement passes through sqlpreview, which stamps the last query date
 * and time. of_getidletime uses those stamps to report seconds since the last query. of_connect
 * counts successful connects, and of_isconnectionlive can run a configured probe statement and
 * drop the connection when it fails. of_setuser and of_setname rewrite the UID, PWD and CON
 * entries inside DBParm before the inherited properties are set.
 */
using System;
using System.Collections;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;
using Sybase.PowerBuilder.Win;
using PowerBuilderArray = System.Collections.ArrayList;

/// <summary>
/// Transaction class that builds on c__pfc_n_tr; the attribute ties it to the n_tr group it is
/// registered under.
/// </summary>
[Sybase.PowerBuilder.PBGroupAttribute ( "n_tr", Sybase.PowerBuilder.PBGroupType.Datastore, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 dev 2. full build\combase.pbl", null, "dotnetxmlapi" )]
internal class c__n_tr : c__pfc_n_tr {
    /// <summary>
    /// Time of the most recent SQL statement, paired with id_lastquerydate; both are set in the
    /// constructor and again in sqlpreview.
    /// </summary>
    [Sybase.PowerBuilder.PBVariableAttribute ( Sybase.PowerBuilder.VariableTypeKind.kInstanceVar, "it_lastquerytime", null, "n_tr", null, null, Sybase.PowerBuilder.PBModifier.Protected, "" )]
    protected Sybase.PowerBuilder.PBTime it_lastquerytime = Sybase.PowerBuilder.PBTime.DefaultValue; //Variables

    /// <summary>
    /// Date half of the last-query stamp; of_getidletime needs it so an idle period that crosses
    /// midnight is counted correctly.
    /// </summary>
    [Sybase.PowerBuilder.PBVariableAttribute ( Sybase.PowerBuilder.VariableTypeKind.kInstanceVar, "id_lastquerydate", null, "n_tr", null, null, Sybase.PowerBuilder.PBModifier.Protected, "" )]
    protected Sybase.PowerBuilder.PBDate id_lastquerydate = Sybase.PowerBuilder.PBDate.DefaultValue;

    /// <summary>
    /// Probe statement run by of_isconnectionlive; while it is empty the probe is skipped.
    /// </summary>
    [Sybase.PowerBuilder.PBVariableAttribute ( Sybase.PowerBuilder.VariableTypeKind.kInstanceVar, "is_livenesstestsql", null, "n_tr", null, null, Sybase.PowerBuilder.PBModifier.Protected, "" )]
    protected Sybase.PowerBuilder.PBString is_livenesstestsql = Sybase.PowerBuilder.PBString.DefaultValue;

    /// <summary>
    /// Count of connects whose inherited result was 0 or higher; reset to 0 in the constructor and
    /// never decremented.
    /// </summary>
    [Sybase.PowerBuilder.PBVariableAttribute ( Sybase.PowerBuilder.VariableTypeKind.kInstanceVar, "ii_connectionincrement", null, "n_tr", null, null, Sybase.PowerBuilder.PBModifier.Protected, "" )]
    protected Sybase.PowerBuilder.PBInt ii_connectionincrement = Sybase.PowerBuilder.PBInt.DefaultValue;

    /// <summary>
    /// Value stored by of_setopco and returned to no caller in this class.
    /// </summary>
    [Sybase.PowerBuilder.PBVariableAttribute ( Sybase.PowerBuilder.VariableTypeKind.kInstanceVar, "is_opco", null, "n_tr", null, null, Sybase.PowerBuilder.PBModifier.Protected, "" )]
    protected Sybase.PowerBuilder.PBString is_opco = Sybase.PowerBuilder.PBString.DefaultValue;

    /// <summary>
    /// Starts a transaction by sending the literal statement through of_execute and returns
    /// whatever of_execute returns.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_begin", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public override Sybase.PowerBuilder.PBLong of_begin() {
        return of_execute( new Sybase.PowerBuilder.PBString( "begin transaction" ) );
    }

    /// <summary>
    /// Ends the current transaction with the matching literal statement, passed through of_execute
    /// the same way as of_begin.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_end", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public override Sybase.PowerBuilder.PBLong of_end() {
        return of_execute( new Sybase.PowerBuilder.PBString( "end transaction" ) );
    }

    /// <summary>
    /// Seconds since the last SQL statement: the same-day time difference plus whole days times
    /// 86400. Example: last query yesterday at 23:59:50, now 00:00:10. SecondsAfter gives -86380
    /// and DaysAfter gives 1, so -86380 + 86400 = 20 seconds.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_getidletime", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBLong of_getidletime() {
        Sybase.PowerBuilder.PBLong llt_idletime = Sybase.PowerBuilder.PBLong.DefaultValue;
        llt_idletime = Sybase.PowerBuilder.PBSystemFunctions.SecondsAfter( it_lastquerytime, Sybase.PowerBuilder.PBSystemFunctions.Now() );
        // Adds whole days in seconds (24*60*60), which makes up for SecondsAfter comparing only
        // times of day.
        llt_idletime = llt_idletime+Sybase.PowerBuilder.PBSystemFunctions.DaysAfter( id_lastquerydate, Sybase.PowerBuilder.PBSystemFunctions.Today() )*((Sybase.PowerBuilder.PBLong)new PBInt( 24 ))*((Sybase.PowerBuilder.PBLong)new PBInt( 60 ))*((Sybase.PowerBuilder.PBLong)new PBInt( 60 ));
        // A negative total, for example when the clock has moved backwards, is replaced by
        // 999999999 instead of being returned.
        if ( (bool)( llt_idletime < ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            llt_idletime = new Sybase.PowerBuilder.PBLong( 999999999 );
        }
        return llt_idletime;
    }

    /// <summary>
    /// Appends up to al_max distinct values of one column, sorted ascending, to as_values and
    /// returns the final SQLCode. The loop ends on the first non-zero code, so a run that finishes
    /// normally returns that end-of-data code, not 0. Entries already in as_values are kept, and
    /// new values go after the current upper bound.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_distinctvalues", new string[] { "string", "string", "ref string", "long" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBLong of_distinctvalues_4_345252223( Sybase.PowerBuilder.PBString as_table, Sybase.PowerBuilder.PBString as_column, [Sybase.PowerBuilder.PBArrayAttribute(typeof(Sybase.PowerBuilder.PBString))]ref Sybase.PowerBuilder.PBArray as_values, Sybase.PowerBuilder.PBLong al_max ) {
        Sybase.PowerBuilder.PBLong ll_rc = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBString ls_tmp = Sybase.PowerBuilder.PBString.DefaultValue, ls_syntax = Sybase.PowerBuilder.PBString.DefaultValue;
        Sybase.PowerBuilder.PBDynamicStagingArea lsa_staging = null;
        Sybase.PowerBuilder.PBDynamicDescriptionArea lda_description = null;
        Sybase.PowerBuilder.DB.DBCursor lc_values_cursor = null;
        // Example: al_max 5, as_table "x", as_column "y" gives "SELECT DISTINCT TOP 5 y FROM x
        // order by y asc". The table and column text is inserted exactly as given.
        ls_syntax = new Sybase.PowerBuilder.PBString( "SELECT DISTINCT TOP " )+Sybase.PowerBuilder.PBSystemFunctions.String( al_max )+new Sybase.PowerBuilder.PBString( " " )+as_column+new Sybase.PowerBuilder.PBString( " FROM " )+as_table+new Sybase.PowerBuilder.PBString( " order by " )+as_column+new Sybase.PowerBuilder.PBString( " asc" ) ;
        // Dynamic SQL needs a staging area for the prepared statement and a description area for
        // the result columns and fetched values.
        lsa_staging = ((Sybase.PowerBuilder.PBDynamicStagingArea)CreateInstance(typeof(Sybase.PowerBuilder.PBDynamicStagingArea)));
        lda_description = ((Sybase.PowerBuilder.PBDynamicDescriptionArea)CreateInstance(typeof(Sybase.PowerBuilder.PBDynamicDescriptionArea)));
        // Prepares the statement against this transaction object, then Describe fills
        // lda_description with the output column types that the loop below reads.
        Sybase.PowerBuilder.DB.PBSQL.Prepare( ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, lsa_staging, ls_syntax.Value, this ) ;
        Sybase.PowerBuilder.DB.PBSQL.Describe( ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, lsa_staging, lda_description ) ;
        lc_values_cursor = new Sybase.PowerBuilder.DB.DBCursor( "__DBVARPrefix_c_values_cursor", lsa_staging ) ;
        if ( (object)lc_values_cursor == null ) {
            lc_values_cursor = new Sybase.PowerBuilder.DB.DBCursor( "__DBVARPrefix_c_values_cursor", lsa_staging ) ;
        }
        // Opens the cursor using the described output area. The first Fetch primes SQLCode for the
        // while test.
        Sybase.PowerBuilder.DB.PBSQL.OpenDynamically4( ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, lc_values_cursor, new Sybase.PowerBuilder.DB.DBStatement( "__DBVARPrefix_c_values_cursor" ), lda_description ) ;
        Sybase.PowerBuilder.DB.PBSQL.Fetch( ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, lc_values_cursor, new Sybase.PowerBuilder.DB.DBStatement( "__DBVARPrefix_c_values_cursor", DBFetchDirection.Forward ), lda_description ) ;
        ll_rc = SQLCode;
        while ( (bool)( SQLCode == ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            // Only column 1 is read. Its described type decides which typed getter is used, and
            // each result is turned into a string.
            Sybase.PowerBuilder.PBParmTypeValue lpt_type = ((Sybase.PowerBuilder.PBParmTypeValue)((Sybase.PowerBuilder.PBArray)lda_description.OutParmType)[((Sybase.PowerBuilder.PBLong)new PBInt( 1 ))]) ;
            if ( (bool)( lpt_type == new Sybase.PowerBuilder.PBParmTypeValue( Sybase.PowerBuilder.PBParmType.String ) ) ) {
                ls_tmp = lda_description.GetDynamicString( ((Sybase.PowerBuilder.PBInt)new Sybase.PowerBuilder.PBInt( 1 )) ) ;
            }else if ( (bool)( lpt_type == new Sybase.PowerBuilder.PBParmTypeValue( Sybase.PowerBuilder.PBParmType.Date ) ) ) {
                ls_tmp = Sybase.PowerBuilder.PBSystemFunctions.String( lda_description.GetDynamicDate( ((Sybase.PowerBuilder.PBInt)new Sybase.PowerBuilder.PBInt( 1 )) ) ) ;
            }else if ( (bool)( lpt_type == new Sybase.PowerBuilder.PBParmTypeValue( Sybase.PowerBuilder.PBParmType.Time ) ) ) {
                ls_tmp = Sybase.PowerBuilder.PBSystemFunctions.String( lda_description.GetDynamicTime( ((Sybase.PowerBuilder.PBInt)new Sybase.PowerBuilder.PBInt( 1 )) ) ) ;
            }else if ( (bool)( lpt_type == new Sybase.PowerBuilder.PBParmTypeValue( Sybase.PowerBuilder.PBParmType.DateTime ) ) ) {
                ls_tmp = Sybase.PowerBuilder.PBSystemFunctions.String( lda_description.GetDynamicDateTime( ((Sybase.PowerBuilder.PBInt)new Sybase.PowerBuilder.PBInt( 1 )) ) ) ;
            } else {
                ls_tmp = Sybase.PowerBuilder.PBSystemFunctions.String( lda_description.GetDynamicNumber( ((Sybase.PowerBuilder.PBInt)new Sybase.PowerBuilder.PBInt( 1 )) ) );
            }
            // Extend grows the array to one past its current upper bound and returns that new
            // upper bound, which is then used as the index for the value.
            as_values[ (int)as_values.Extend( ((int)Sybase.PowerBuilder.PBSystemFunctions.UpperBound( as_values ) )+1 ) ]=ls_tmp ;
            // Fetches the next row; ll_rc tracks SQLCode so the last fetch result becomes the
            // return value.
            Sybase.PowerBuilder.DB.PBSQL.Fetch( ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, lc_values_cursor, new Sybase.PowerBuilder.DB.DBStatement( "__DBVARPrefix_c_values_cursor", DBFetchDirection.Forward ), lda_description ) ;
            ll_rc = SQLCode;
        }
        // The cursor is closed after the loop ends, whatever fetch code ended it.
        Sybase.PowerBuilder.DB.PBSQL.Close( ((Sybase.PowerBuilder.PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, lc_values_cursor ) ;
        return ll_rc;
    }

    /// <summary>
    /// Returns whether the object is still connected, after trying a probe when one is configured.
    /// With no connection or no probe SQL, it only reports of_isconnected. A probe that sets
    /// SQLCode to -1 causes a disconnect, so the return value becomes false.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_isconnectionlive", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBBoolean of_isconnectionlive() {
        Sybase.PowerBuilder.PBString ls_sql = Sybase.PowerBuilder.PBString.DefaultValue;
        if ( (bool)(of_isconnected()) && (bool)( is_livenesstestsql>new PBString( "" ) ) ) {
            // The probe goes through of_adjustsqlforopco first. In this class that returns the
            // text unchanged, but a subclass can override it.
            ls_sql = of_adjustsqlforopco( is_livenesstestsql ) ;
            of_execute( ls_sql ) ;
            if ( (bool)( SQLCode == ((Sybase.PowerBuilder.PBLong)new PBInt( -1 )) ) ) {
                of_disconnect() ;
            }
        }
        return of_isconnected();
    }

    /// <summary>
    /// Stores the probe statement used by of_isconnectionlive; an empty string turns probing off.
    /// Always returns 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_setlivenesstestsql", new string[] { "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBInt of_setlivenesstestsql( Sybase.PowerBuilder.PBString as_sql ) {
        is_livenesstestsql = as_sql ;
        return ((Sybase.PowerBuilder.PBInt)new PBInt( 1 ));
    }

    /// <summary>
    /// Runs the inherited copy and then also copies the application setting to the target. The
    /// return value comes from the inherited copy only.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_copyto", new string[] { "n_tr" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public override Sybase.PowerBuilder.PBInt of_copyto( c__n_tr atr_target ) {
        Sybase.PowerBuilder.PBInt li_return = Sybase.PowerBuilder.PBInt.DefaultValue;
        li_return = base.of_copyto( atr_target ) ;
        atr_target.of_setapplication( of_getapplication() ) ;
        return li_return;
    }

    /// <summary>
    /// Always returns true. It is virtual, so a subclass can change the answer.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_forceownerprefix", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBBoolean of_forceownerprefix() {
        return new PBBoolean( true );
    }

    /// <summary>
    /// Puts the new user and password into DBParm and then sets UserID and DBPass. When the
    /// password is empty, DBParm gets an empty UID, but UserID still receives as_userid.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_setuser", new string[] { "string", "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public override void of_setuser( Sybase.PowerBuilder.PBString as_userid, Sybase.PowerBuilder.PBString as_password ) {
        Sybase.PowerBuilder.PBString ls_parm = Sybase.PowerBuilder.PBString.DefaultValue, ls_user = Sybase.PowerBuilder.PBString.DefaultValue;
        Sybase.PowerBuilder.PBLong ll_pos = Sybase.PowerBuilder.PBLong.DefaultValue, ll_semi = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBString ls_uidkey = new PBString( "UID=" ) ;
        Sybase.PowerBuilder.PBString ls_pwdkey = new PBString( "PWD=" ) ;
        Sybase.PowerBuilder.PBString ls_semicolon = new PBString( ";" ) ;
        Sybase.PowerBuilder.PBString ls_quote = new PBString( "'" ) ;
        if ( (bool)( as_password==new PBString( "" ) ) ) {
            ls_user = new PBString( "" ) ;
        } else {
            ls_user = as_userid;
        }
        // Each key is found with a 1-based Pos. Its value runs up to the next semicolon or, if
        // there is none, the next quote. Example: "ConnectString='UID=old;PWD=x'" with user "new"
        // and password "pw" becomes "ConnectString='UID=new;PWD=pw'".
        ls_parm = base.DBParm;
        ll_pos = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_parm, ls_uidkey );
        if ( (bool)( ll_pos > ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            ll_semi = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_parm, ls_semicolon, ll_pos );
            if ( (bool)( ll_semi == ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
                ll_semi = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_parm, ls_quote, ll_pos );
            }
            // When neither a semicolon nor a quote follows the key, that key is left unchanged.
            if ( (bool)( ll_semi > ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
                ls_parm = Sybase.PowerBuilder.PBSystemFunctions.Replace( ls_parm, ll_pos, ll_semi-ll_pos, ls_uidkey+ls_user );
            }
        }
        // The PWD= entry is handled the same way as UID=, but it always uses as_password.
        ll_pos = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_parm, ls_pwdkey );
        if ( (bool)( ll_pos > ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            ll_semi = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_parm, ls_semicolon, ll_pos );
            if ( (bool)( ll_semi == ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
                ll_semi = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_parm, ls_quote, ll_pos );
            }
            if ( (bool)( ll_semi > ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
                ls_parm = Sybase.PowerBuilder.PBSystemFunctions.Replace( ls_parm, ll_pos, ll_semi-ll_pos, ls_pwdkey+as_password );
            }
        }
        // DBParm is written back only when the result is non-empty, so an empty DBParm is never
        // assigned again.
        if ( (bool)( Sybase.PowerBuilder.PBSystemFunctions.Len( ls_parm )>((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            base.DBParm = ls_parm;
        }
        UserID = as_userid;
        DBPass = as_password;
    }

    /// <summary>
    /// Sets the name and rewrites the CON= entry of DBParm. A null name returns -1 and changes
    /// nothing. An empty name is stored and returns 1 without touching DBParm. Any other name
    /// returns 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_setname", new string[] { "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public override Sybase.PowerBuilder.PBInt of_setname( Sybase.PowerBuilder.PBString as_name ) {
        Sybase.PowerBuilder.PBString ls_name = Sybase.PowerBuilder.PBString.DefaultValue, ls_param = Sybase.PowerBuilder.PBString.DefaultValue;
        Sybase.PowerBuilder.PBLong ll_pos = Sybase.PowerBuilder.PBLong.DefaultValue, ll_semi = Sybase.PowerBuilder.PBLong.DefaultValue;
        Sybase.PowerBuilder.PBString ls_parameter = new PBString( "CON=" ) ;
        Sybase.PowerBuilder.PBString ls_semicolon = new PBString( ";" ) ;
        Sybase.PowerBuilder.PBString ls_quote = new PBString( "'" ) ;
        Sybase.PowerBuilder.PBString ls_sqlca = new PBString( "SQLCA" ) ;
        Sybase.PowerBuilder.PBString ls_pscrm = new PBString( "PSCRM" ) ;
        if ( (bool)( Sybase.PowerBuilder.PBSystemFunctions.IsNull( as_name ) ) ) {
            return ((Sybase.PowerBuilder.PBInt)new PBInt( -1 ));
        }
        is_name = as_name;
        if ( (bool)( Sybase.PowerBuilder.PBSystemFunctions.Len( as_name )==((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            return ((Sybase.PowerBuilder.PBInt)new PBInt( 1 ));
        }
        // Only the first "SQLCA" in the name is replaced by "PSCRM", and only in the DBParm value;
        // is_name keeps the name as passed. Example: "SQLCA_main" gives "CON=PSCRM_main".
        ll_pos = Sybase.PowerBuilder.PBSystemFunctions.Pos( as_name, ls_sqlca );
        if ( (bool)( ll_pos>((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            ls_name = Sybase.PowerBuilder.PBSystemFunctions.Replace( as_name, ll_pos, Sybase.PowerBuilder.PBSystemFunctions.Len( ls_sqlca ), ls_pscrm );
        } else {
            ls_name = as_name;
        }
        ls_param = base.DBParm;
        // Finds the CON= value using the same semicolon-then-quote end rule as of_setuser.
        ll_pos = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_param, ls_parameter );
        if ( (bool)( ll_pos > ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            ll_semi = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_param, ls_semicolon, ll_pos );
            if ( (bool)( ll_semi == ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
                ll_semi = Sybase.PowerBuilder.PBSystemFunctions.Pos( ls_param, ls_quote, ll_pos );
            }
            if ( (bool)( ll_semi > ((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
                ls_param = Sybase.PowerBuilder.PBSystemFunctions.Replace( ls_param, ll_pos, ll_semi-ll_pos, ls_parameter+ls_name );
            }
        }
        if ( (bool)( Sybase.PowerBuilder.PBSystemFunctions.Len( ls_param )>((Sybase.PowerBuilder.PBLong)new PBInt( 0 )) ) ) {
            base.DBParm = ls_param;
        }
        return ((Sybase.PowerBuilder.PBInt)new PBInt( 1 ));
    }

    /// <summary>
    /// Connects through the inherited logic and adds one to the connection counter when the result
    /// is greater than -1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_connect", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public override Sybase.PowerBuilder.PBLong of_connect() {
        Sybase.PowerBuilder.PBInt li_return = Sybase.PowerBuilder.PBInt.DefaultValue;
        // The inherited long result is narrowed to an int here and widened back on return.
        li_return = ((Sybase.PowerBuilder.PBInt)base.of_connect()) ;
        if ( (bool)( ((Sybase.PowerBuilder.PBLong)li_return) > ((Sybase.PowerBuilder.PBLong)new PBInt( -1 )) ) ) {
            ii_connectionincrement = ii_connectionincrement+((Sybase.PowerBuilder.PBInt)new PBInt( 1 ));
        }
        return ((Sybase.PowerBuilder.PBLong)li_return);
    }

    /// <summary>
    /// Returns the counter maintained by of_connect and cleared in the constructor.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_getconnectionincrement", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBInt of_getconnectionincrement() {
        return ii_connectionincrement;
    }

    /// <summary>
    /// Turns three database error codes read from the message object into user-facing text. For any
    /// other code, as_message and ab_senderrorreport are left as they were. Always returns 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_processerror", new string[] { "ref n_message", "ref string", "ref boolean" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBInt of_processerror_3_735973070<T0>( ref T0 ao_message, ref Sybase.PowerBuilder.PBString as_message, ref Sybase.PowerBuilder.PBBoolean ab_senderrorreport  ) where T0 : c__n_message {
        Sybase.PowerBuilder.PBString ls_sqlcode = Sybase.PowerBuilder.PBString.DefaultValue, ls_dataobject = Sybase.PowerBuilder.PBString.DefaultValue;
        // Both items are read as strings, so the codes below are compared as text, for example
        // "-198" and not the number -198.
        ao_message.of_getitem( new PBString( "sqldbcode" ), ref ls_sqlcode ) ;
        ao_message.of_getitem( new PBString( "dataobject" ), ref ls_dataobject ) ;
        if ( (bool)( ls_sqlcode == new PBString( "-198" ) ) ) {
            as_message = new PBString( "You cannot delete or change the key column for this item because it is referred to by a record in another table.\r\n" ) ;
            // Data objects whose names start with "d_admin" get advice about the Obsolete column,
            // and error reporting is turned off for them.
            if ( (bool)( Sybase.PowerBuilder.PBSystemFunctions.Left( ls_dataobject, ((Sybase.PowerBuilder.PBLong)new PBInt( 7 )) )==new PBString( "d_admin" ) ) ) {
                as_message = as_message+new PBString( "It may be possible to tick the 'Obsolete' column to hide it from dropdown lists preventing future use." ) ;
                ab_senderrorreport = new PBBoolean( false );
            } else {
                as_message = as_message+new PBString( "If you still wish to delete this record you must first remove any record that refers to it." ) ;
            }
        } else if ( (bool)( ls_sqlcode == new PBString( "-193" ) ) ) {
            // In this branch the error-report flag is never changed, whatever the data object is.
            as_message = new PBString( "You cannot add this item as there is a duplicate key.\r\n" )+new PBString("If you entered the data in a list, then ensure that you do not duplicate entries.")+new PBString("If this is a system generated key then please contact your administrator for support.") ;
        } else if ( (bool)( ls_sqlcode == new PBString( "-121" ) ) ) {
            // Permission errors from "d_admin" data objects also turn off error reporting; the
            // message text is the same either way.
            if ( (bool)( Sybase.PowerBuilder.PBSystemFunctions.Left( ls_dataobject, ((Sybase.PowerBuilder.PBLong)new PBInt( 7 )) )==new PBString( "d_admin" ) ) ) {
                ab_senderrorreport = new PBBoolean( false );
            }
            as_message = new PBString( "You do not have database permissions to perform this operation.\r\n" )+new PBString("Database permissions are set by your Database Administrator.")+new PBString("Check with your DBA if you think you should have these permissions.") ;
        }
        return ((Sybase.PowerBuilder.PBInt)new PBInt( 1 ));
    }

    /// <summary>
    /// Commits, disconnects and connects again, in that order, so pending work is committed before
    /// the connection closes. The reconnect goes through of_connect, so it also raises the
    /// connection counter. Returns the result of that reconnect.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_reset", new string[] {  }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBInt of_reset() {
        of_commit() ;
        of_disconnect() ;
        return ((Sybase.PowerBuilder.PBInt)of_connect());
    }

    /// <summary>
    /// Stores the value in is_opco and returns 1.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_setopco", new string[] { "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBInt of_setopco( Sybase.PowerBuilder.PBString opco ) {
        is_opco = opco ;
        return ((Sybase.PowerBuilder.PBInt)new PBInt( 1 ));
    }

    /// <summary>
    /// Hook for rewriting SQL. In this class it returns the text unchanged; of_isconnectionlive
    /// calls it before running the probe.
    /// </summary>
    [Sybase.PowerBuilder.PBFunctionAttribute ( "of_adjustsqlforopco", new string[] { "string" }, Sybase.PowerBuilder.PBModifier.Public, Sybase.PowerBuilder.PBFunctionType.TextFunc )]
    public virtual Sybase.PowerBuilder.PBString of_adjustsqlforopco( Sybase.PowerBuilder.PBString as_sqlsyntax ) {
        return as_sqlsyntax;
    }

    [Sybase.PowerBuilder.PBEvent ( "create" )]
    public override void create() {
        base.create();
    }

    [Sybase.PowerBuilder.PBEvent ( "destroy" )]
    public override void destroy() {
        base.destroy();
    }

    /// <summary>
    /// Runs the inherited handler and then stamps the current date and time, which is what
    /// of_getidletime measures from. Always returns 0, whatever the inherited handler returned.
    /// </summary>
    [Sybase.PowerBuilder.PBEvent ( "sqlpreview" )]
    [Sybase.PowerBuilder.PBEventToken ( Sybase.PowerBuilder.PBEventTokens.eSqlpreview )]
    public override Sybase.PowerBuilder.PBLong sqlpreview( Sybase.PowerBuilder.PBSQLFunctionValue sqlfunc, Sybase.PowerBuilder.PBString sqlsyntax ) {
        base.sqlpreview( sqlfunc, sqlsyntax );
        id_lastquerydate = Sybase.PowerBuilder.PBSystemFunctions.Today() ;
        it_lastquerytime = Sybase.PowerBuilder.PBSystemFunctions.Now() ;
        return ((Sybase.PowerBuilder.PBLong)new PBLong( 0 ));
    }

    [Sybase.PowerBuilder.PBEventToken ( Sybase.PowerBuilder.PBEventTokens.eConstructor )]
    [Sybase.PowerBuilder.PBEvent ( "constructor" )]
    public override Sybase.PowerBuilder.PBLong constructor() {
        base.constructor();
        id_lastquerydate = Sybase.PowerBuilder.PBSystemFunctions.Today() ;
        it_lastquerytime = Sybase.PowerBuilder.PBSystemFunctions.Now() ;
        ii_connectionincrement = ((Sybase.PowerBuilder.PBInt)new PBInt( 0 )) ;
        return ((Sybase.PowerBuilder.PBLong)new PBLong( 0 ));
    }

    public c__n_tr() {
        _init();
    }

    /// <summary>
    /// Conversion from PBAny. An unbounded any array is loaded into a new instance, giving null
    /// when FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, so a value
    /// of another type throws InvalidCastException.
    /// </summary>
    public static explicit operator c__n_tr(Sybase.PowerBuilder.PBAny v) {
        if (v.Value is Sybase.PowerBuilder.PBUnboundedAnyArray) {
            Sybase.PowerBuilder.PBUnboundedAnyArray la_array = (Sybase.PowerBuilder.PBUnboundedAnyArray)v.Value;
            c__n_tr ltr_new = new c__n_tr();
            return (((Sybase.PowerBuilder.PBNonVisualObject)ltr_new).FromUnboundedAnyArray((Sybase.PowerBuilder.PBUnboundedAnyArray)la_array) > 0 ? ltr_new : null);
        }
        return ((c__n_tr)v.Value);
    }
} // End of class

