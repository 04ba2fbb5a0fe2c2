/*
 * Manages web sessions stored in dba.contact_e_sessions, the passwords and impersonation tied to
 * them, and the open quote basket for a contact, all over the application's system connection.
 * login checks credentials by email and password or by token, writes the session row and moves
 * quotes made anonymously under that session onto the contact. authenticatesession later reloads
 * that row into the shared ids_sessiondata datastore, refreshes lastaction and turns the stored
 * flags into numeric result codes. Each embedded SQL statement runs inside a loop that repeats it
 * until f_validateconnection accepts the connection, and is then committed. The constructor must
 * create ids_sessiondata, and setapplication must bind it to the connection, before
 * retrievesession or getsessiondata can return rows.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.DB;

/// <summary>
/// Registers the class with the PowerBuilder runtime as the user object n_internal_cmssession.
/// </summary>
[PBGroup("n_internal_cmssession", PBGroupType.UserObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 abc 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
internal class c__n_internal_cmssession : c__n_internalobject {
    /// <summary>
    /// Holds the session row last loaded by retrievesession. getsessiondata reads row 1 of it, so
    /// its values belong to whichever session id was retrieved most recently.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "ids_sessiondata", null, "n_internal_cmssession", null, null, PBModifier.None, "")]
    public c__n_ds_internalobj ids_sessiondata;

    /// <summary>
    /// Result codes: 0 = no session row, 2 = on hold flag "1", 3 = on hold flag "2", 4 = password
    /// change forced, 5 = authority too low or CRM user missing, 1 = accepted. The checks run in
    /// this order, so the first match decides the code.
    /// </summary>
    [PBFunction("authenticatesession", new string[] {"string", "decimal", "boolean"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt authenticatesession(PBString sessionid, PBDecimal requiredauthority, PBBoolean requirecrmuser) {
        c__n_tr systemconnection;
        PBLong sessioncount;
        PBString onhold;
        PBString forcepasschange;
        PBString authoritylevel;
        PBString usercode;
        PBString sessioncontno;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        // Loads the session into ids_sessiondata. Every getsessiondata call below reads from this
        // retrieve, so it must come first.
        sessioncount = (PBLong)retrievesession(sessionid);
        // A count of zero or less, including a failed retrieve, skips straight to returning 0.
        if ((bool)(sessioncount > (PBLong)0)) {
            onhold = getsessiondata((PBString)("contact_extranet_onhold"));
            forcepasschange = getsessiondata((PBString)("contact_extranet_forcepasschange"));
            authoritylevel = getsessiondata((PBString)("contact_extranet_authoritylevel"));
            usercode = getsessiondata((PBString)("user_usercode"));
            // The contact number comes from the session row itself, so the lastaction update below
            // touches only this contact's row for this session.
            sessioncontno = getsessiondata((PBString)("contact_e_sessions_contno"));
            // On-hold sessions are rejected before lastaction is refreshed, so they do not extend
            // their own activity time.
            if ((bool)(onhold == (PBString)("1"))) {
                return (PBInt)2;
            }
            if ((bool)(onhold == (PBString)("2"))) {
                return (PBInt)3;
            }
            // Refreshes lastaction only after the on-hold checks pass. A session that must change
            // its password still gets its activity time updated before code 4 is returned.
            do
            {
                PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update    dba.contact_e_sessions set lastaction = now ()   where sessionid = ", " and contno = ", "    "}, new IPBValue[] {(IPBValue)(object)sessionid, (IPBValue)(object)sessioncontno}), new IPBValue[] {(IPBValue)(object)sessionid, (IPBValue)(object)sessioncontno}, (PBTransaction)systemconnection);
            } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
            systemconnection.of_commit();
            if ((bool)(forcepasschange == (PBString)("1"))) {
                return (PBInt)4;
            }
            // A requiredauthority of 0 or less turns this check off. Example: requiredauthority 3
            // with a stored level of "2" gives Dec 2 < 3, so 5 is returned.
            if ((bool)(requiredauthority > (PBDecimal)(decimal)0) && (bool)(PBSystemFunctions.Dec((PBAny)(authoritylevel)) < requiredauthority)) {
                return (PBInt)5;
            }
            // Uses the same code 5 as the authority check, so callers cannot tell the two failures
            // apart. An empty or null user_usercode fails only when requirecrmuser is true.
            if ((bool)(requirecrmuser & (((usercode == (PBString)("")) | PBSystemFunctions.IsNull((PBAny)(usercode)))))) {
                return (PBInt)5;
            }
            return (PBInt)1;
        }
        return (PBInt)0;
    }

    /// <summary>
    /// Removes every row for this session id and commits. It always returns 1, whether or not a row
    /// existed.
    /// </summary>
    [PBFunction("logout", new string[] {"string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt logout(PBString sessionid) {
        c__n_tr systemconnection;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        do
        {
            PBSQL.Delete(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"delete from dba.contact_e_sessions    Where dba.contact_e_sessions.sessionid = ", "    "}, new IPBValue[] {(IPBValue)(object)sessionid}), new IPBValue[] {(IPBValue)(object)sessionid}, (PBTransaction)systemconnection);
        } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
        systemconnection.of_commit();
        return (PBInt)1;
    }

    /// <summary>
    /// Returns the quote number of the first open basket for the contact, or "" when none is found
    /// or the unidentified contact cannot be found. An empty contno means an anonymous caller,
    /// whose basket belongs to the configured unidentified contact for opco.
    /// </summary>
    [PBFunction("getopenbasket", new string[] {"string", "string", "string", "boolean", "string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBString getopenbasket(PBString contno, PBString opco, PBString baskettype, PBBoolean useshared, PBString sessionid) {
        PBString basketcontact;
        c__n_tr systemconnection;
        c__n_ds_internalobj openbaskets;
        PBString sharedflag;
        PBString unidentifiedflag;
        PBLong basketcount;
        PBString quoteno;
        PBDateTime enddate;
        c__n_comdata_quote quote;
        c__n_comlist_quoteline quotelines;
        PBLong row;
        PBLong lineid;
        PBLong linecount;
        c__n_comdata_quoteline quoteline;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        if ((bool)(contno != (PBString)(""))) {
            basketcontact = contno;
        }
        else {
            // Empty contno switches to the shared unidentified basket contact looked up through
            // the cached system option.
            basketcontact = getunidentifiedbasketcontact(opco);
            if ((bool)((((basketcontact == (PBString)("")) | PBSystemFunctions.IsNull((PBAny)(basketcontact))))))
            {
                // Raises the error through the application's error object and then returns "", so
                // callers must treat "" as no basket.
                getappobj().geterror().throwerror((PBString)("Get Open Basket Error"), (PBString)("Unidentified basket contact is not specified or could not be retrieved."));
                return (PBString)"";
            }
        }
        // Uses a local datastore so that the shared ids_sessiondata row is left as it was.
        openbaskets = (c__n_ds_internalobj)CreateInstance(typeof(c__n_ds_internalobj), new object[0]);
        openbaskets.of_setbase((PBBoolean)true);
        openbaskets.DataObject = (PBString)("d_list_cmssession_openbaskets");
        openbaskets.of_settransobject(systemconnection);
        // The four retrieve arguments are basket contact, shared flag, session id and unidentified
        // flag. Flags are passed as the strings "1" and "0".
        if ((bool)useshared) {
            sharedflag = (PBString)("1");
        }
        else {
            sharedflag = (PBString)("0");
        }
        if ((bool)(contno == (PBString)(""))) {
            unidentifiedflag = (PBString)("1");
        }
        else {
            unidentifiedflag = (PBString)("0");
        }
        // Argument order must match the retrieval arguments of d_list_cmssession_openbaskets.
        basketcount = (PBLong)of_saferetrieve_1_1875022546_1583897533(openbaskets, ((PBUnboundedAnyArray)(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 4}, false), new PBString[] {basketcontact, sharedflag, sessionid, unidentifiedflag}).ToUnbounded(typeof(PBAny)))));
        if ((bool)(basketcount > (PBLong)0)) {
            // Row 1 is kept as the open basket. Which quote that is depends on the ordering the
            // data object applies.
            quoteno = openbaskets.inv_base.of_getitemunformatted((PBLong)1, (PBString)("quotehdr_quoteno"));
            // Cleanup runs only when more than one basket came back and a real contact number was
            // passed. Anonymous callers' extra baskets are left untouched here.
            if ((bool)(basketcount > (PBLong)1 & contno != (PBString)(""))) {
                // First update: other open quotes of this contact with temporder 3 or 100 and no
                // line in status A or Q get statusflag 'D'. The kept quoteno is excluded.
                do
                {
                    PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update dba.quotehdr Set quotehdr.statusflag ='D'    Where    quotehdr.temporder in (3,100)And    quotehdr.quoteno not in (select quotelne.quoteno from dba.quotelne where dba.quotelne.quoteno = quotehdr.quoteno and quotelne.statusflag in ('A','Q'))And    quotehdr.statusflag in ('A','Q')And    quotehdr.contno = ", " And    quotehdr.quoteno <> ", "    "}, new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)quoteno}), new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)quoteno}, (PBTransaction)systemconnection);
                } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
                // Second update: the contact's other open quotes that do have A or Q lines get
                // temporder 101. This removes them from the temporder 3/100 set without changing
                // their status. Both updates are committed together below.
                do
                {
                    PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update dba.quotehdr Set quotehdr.temporder = 101    From dba.quotehdr,dba.quotelne    Where    quotehdr.temporder in (3,100)And    quotelne.quoteno = quotehdr.quoteno And    quotelne.statusflag in ('A','Q')And    quotehdr.contno = ", " And    quotehdr.quoteno <> ", "    "}, new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)quoteno}), new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)quoteno}, (PBTransaction)systemconnection);
                } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
                systemconnection.of_commit();
            }
            // The end date is read unformatted and converted to a datetime so it can be compared
            // with the current date and time.
            enddate = PBSystemFunctions.DateTime((PBAny)(openbaskets.inv_base.of_getitemunformatted((PBLong)1, (PBString)("quotehdr_enddate"))));
            // An end date in the past triggers repricing. login sets enddate to yesterday on
            // quotes it moves to a contact, so the first getopenbasket after login always
            // recalculates that basket.
            if ((bool)(enddate < PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now()))) {
                quote = getappobj().getobjectfactory().getquote();
                quote.load(PBSystemFunctions.Long((PBAny)(quoteno)));
                // Header defaults are recalculated and saved before the lines, and again after
                // them below, so the totals reflect the repriced lines.
                quote.calculatedefaults((PBLong)1);
                quote.save((PBBoolean)true);
                quotelines = getappobj().getobjectfactory().getquotelinelist();
                // Selects only lines of this quote whose status is A or Q, matching the open-line
                // rule used in the cleanup updates.
                quotelines.addselectcriteria((PBString)("quotelne.quoteno"), quoteno, (PBInt)1);
                quotelines.addselectcriteriasql((PBString)("quotelne.statusflag in ('A', 'Q')"));
                linecount = quotelines.retrieve();
                // One quoteline object is reused for every row. Each load replaces its contents
                // before the price and discount are recalculated and saved.
                quoteline = getappobj().getobjectfactory().getquoteline();
                for (row = (PBLong)1; (bool)(row <= linecount); row += (PBLong)1) {
                    lineid = (PBLong)quotelines.getitemnumber(row, (PBString)("quotelne_lineid"));
                    quoteline.load(lineid);
                    quoteline.calculateprice((PBLong)1);
                    quoteline.calculatediscount((PBLong)1);
                    quoteline.save((PBBoolean)true);
                }
                ((IPBSession)Sybase.PowerBuilder.Win.PBSession.CurrentSession).DestroyObject(quotelines);
                quote.calculatedefaults((PBLong)1);
                quote.calculatetotals((PBLong)1);
                quote.save((PBBoolean)true);
            }
        }
        else {
            return (PBString)"";
        }
        return quoteno;
    }

    /// <summary>
    /// The cache is filled on the first call that yields a non-empty value. It is not keyed by
    /// opco, so later calls with another opco get that same cached contact.
    /// </summary>
    [PBFunction("getunidentifiedbasketcontact", new string[] {"string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBString getunidentifiedbasketcontact(PBString opco) {
        if ((bool)(((is_unidentifiedbasketcontact == (PBString)("")) | PBSystemFunctions.IsNull((PBAny)(is_unidentifiedbasketcontact))))) {
            is_unidentifiedbasketcontact = getappobj().getsystemoption((PBString)("unidentified basket contact"), opco);
        }
        return is_unidentifiedbasketcontact;
    }

    /// <summary>
    /// Returns "" when no session row is loaded. The value is unformatted text from row 1, and
    /// callers convert it themselves, as authenticatesession does with Dec.
    /// </summary>
    [PBFunction("getsessiondata", new string[] {"string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBString getsessiondata(PBString column) {
        if ((bool)(ids_sessiondata.RowCount() > (PBLong)0)) {
            return ids_sessiondata.inv_base.of_getitemunformatted((PBLong)1, column);
        }
        return (PBString)"";
    }

    /// <summary>
    /// Returns the retrieve result for ids_sessiondata with the session id as its only argument.
    /// That result is the row count, or a negative value on failure.
    /// </summary>
    [PBFunction("retrievesession", new string[] {"string"}, PBModifier.Private, PBFunctionType.Public)]
    public virtual PBInt retrievesession(PBString sessionid) {
        return of_saferetrieve_1_1875022546_1583897533(ids_sessiondata, ((PBUnboundedAnyArray)(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 1}, false), new PBString[] {sessionid}).ToUnbounded(typeof(PBAny)))));
    }

    [PBFunction("setapplication", new string[] {"n_internal_application"}, PBModifier.None, PBFunctionType.Public)]
    public override PBInt setapplication(c__n_internal_application ao_application) {
        PBInt result;
        c__n_tr systemconnection;
        result = base.setapplication(ao_application);
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        ids_sessiondata.of_settransobject(systemconnection);
        return result;
    }

    /// <summary>
    /// Reads the stored XML for the session and commits.
    /// </summary>
    [PBFunction("getsessionxml", new string[] {"string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBString getsessionxml(PBString sessionid) {
        c__n_tr systemconnection;
        PBString sessionxml = PBString.DefaultValue;
        IPBValue[] outputs;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        do
        {
            outputs = new IPBValue[] {(IPBValue)(object)sessionxml};
            PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] {"select sessionxml  from dba.contact_e_sessions    Where dba.contact_e_sessions.sessionid = ", "    "}, new IPBValue[] {(IPBValue)(object)sessionid}), new DBOutputVarInfo[] {new DBOutputVarInfo(false)}), new IPBValue[] {(IPBValue)(object)sessionid}, outputs, new PBDataType[] {(PBDataType)PBDataType.StringType}, (PBTransaction)systemconnection);
            sessionxml = (PBString)(object)outputs[0];
        } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
        systemconnection.of_commit();
        return sessionxml;
    }

    /// <summary>
    /// Overwrites the XML for every row with this session id and always returns 1.
    /// </summary>
    [PBFunction("setsessionxml", new string[] {"string", "string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt setsessionxml(PBString sessionid, PBString sessionxml) {
        c__n_tr systemconnection;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        do
        {
            PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update dba.contact_e_sessions set sessionxml = ", "    Where dba.contact_e_sessions.sessionid = ", "    "}, new IPBValue[] {(IPBValue)(object)sessionxml, (IPBValue)(object)sessionid}), new IPBValue[] {(IPBValue)(object)sessionxml, (IPBValue)(object)sessionid}, (PBTransaction)systemconnection);
        } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
        systemconnection.of_commit();
        return (PBInt)1;
    }

    /// <summary>
    /// Result codes: 0 = credentials not found, 2 or 3 = on hold, 4 = password change forced, -1 =
    /// session save failed, 1 = logged in. A non-empty token replaces the email and password check.
    /// </summary>
    [PBFunction("login", new string[] {"string", "string", "long", "string", "string", "string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt login(PBString emailaddress, PBString password, PBLong timeout, PBString opco, PBString sessionid, PBString token) {
        PBString impersonator = PBString.DefaultValue;
        c__n_tr systemconnection;
        c__n_ds_internalobj credentials;
        PBInt found;
        PBString contactno;
        PBString onhold;
        PBString forcepasschange;
        PBString opcompany;
        c__n_comdata_contact_e_sessions contactsession;
        PBInt saveresult;
        // The new session row is written with a null impersonator, so a fresh login is never an
        // impersonated one.
        impersonator.SetNull();
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        // Any existing row for this session id is removed first, so reusing an id always starts a
        // clean session.
        do
        {
            PBSQL.Delete(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"delete from dba.contact_e_sessions where contact_e_sessions.sessionid = ", " "}, new IPBValue[] {(IPBValue)(object)sessionid}), new IPBValue[] {(IPBValue)(object)sessionid}, (PBTransaction)systemconnection);
        } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
        systemconnection.of_commit();
        credentials = (c__n_ds_internalobj)CreateInstance(typeof(c__n_ds_internalobj), new object[0]);
        credentials.of_setbase((PBBoolean)true);
        if ((bool)(token != (PBString)(""))) {
            credentials.DataObject = (PBString)("d_list_cmssession_validatecredentialsbytoken");
            credentials.of_settransobject(systemconnection);
            // Token lookup passes token and opco as the data object's two arguments.
            found = of_saferetrieve_1_1875022546_1583897533(credentials, ((PBUnboundedAnyArray)(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 2}, false), new PBString[] {token, opco}).ToUnbounded(typeof(PBAny)))));
            // Clears the token from every contact_extranet comment that holds it, whether or not a
            // match was found. A token therefore works only once.
            do
            {
                PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update dba.contact_extranet set contact_extranet.\"comment\" ='' where \"comment\" = ", " "}, new IPBValue[] {(IPBValue)(object)token}), new IPBValue[] {(IPBValue)(object)token}, (PBTransaction)systemconnection);
            } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
            systemconnection.of_commit();
        }
        else {
            credentials.DataObject = (PBString)("d_list_cmssession_validatecredentials");
            credentials.of_settransobject(systemconnection);
            // Password lookup passes email, password and opco, in that order.
            found = of_saferetrieve_1_1875022546_1583897533(credentials, ((PBUnboundedAnyArray)(new PBBoundedStringArray(new PBArray.ArrayBounds(new int[] {1, 3}, false), new PBString[] {emailaddress, password, opco}).ToUnbounded(typeof(PBAny)))));
        }
        if ((bool)((PBLong)found > (PBLong)0)) {
            // Values are read with of_getitem, unlike the unformatted reads elsewhere in this
            // class.
            contactno = credentials.inv_base.of_getitem((PBLong)1, (PBString)("contact_contno"));
            onhold = credentials.inv_base.of_getitem((PBLong)1, (PBString)("contact_extranet_onhold"));
            forcepasschange = credentials.inv_base.of_getitem((PBLong)1, (PBString)("contact_extranet_forcepasschange"));
            opcompany = credentials.inv_base.of_getitem((PBLong)1, (PBString)("division_opcompany"));
            // On-hold contacts are turned away before any session row is written.
            if ((bool)(onhold == (PBString)("1"))) {
                return (PBInt)2;
            }
            if ((bool)(onhold == (PBString)("2"))) {
                return (PBInt)3;
            }
            contactsession = getappobj().getobjectfactory().getcontactesessions();
            // Session rows are loaded by contact number. If the contact has none, a new record is
            // started and given the contact number, so row 1 always exists before the setitem
            // calls.
            contactsession.load(PBSystemFunctions.Long((PBAny)(contactno)));
            if ((bool)(contactsession.rowcount() == (PBLong)0)) {
                contactsession.newrecord();
                contactsession.setitem((PBLong)1, (PBString)("contact_e_sessions_contno"), contactno);
            }
            contactsession.setitem((PBLong)1, (PBString)("contact_e_sessions_sessionid"), sessionid);
            contactsession.setitemdatetime((PBLong)1, (PBString)("contact_e_sessions_lastaction"), PBSystemFunctions.DateTime(PBSystemFunctions.Today(), PBSystemFunctions.Now()));
            // The timeout is stored as text converted from the long argument.
            contactsession.setitem((PBLong)1, (PBString)("contact_e_sessions_timeout"), PBSystemFunctions.String((PBAny)(timeout)));
            contactsession.setitem((PBLong)1, (PBString)("contact_e_sessions_impersonator"), impersonator);
            saveresult = contactsession.save((PBBoolean)true);
            if ((bool)((PBLong)saveresult < (PBLong)0)) {
                // Reports the database error text from the system connection and returns -1. The
                // quote handover below is skipped in that case.
                getappobj().geterror().throwerror((PBString)("Session Error"), (PBString)("Unable to save session record. ") + systemconnection.SQLErrText);
                return (PBInt)(-1);
            }
            // Moves quotes made under this session by the unidentified basket contact of the
            // contact's operating company onto the contact. It also sets their end date to
            // yesterday, which makes getopenbasket reprice them.
            do
            {
                PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update dba.quotehdr    Set quotehdr.contno = ", ",quotehdr.createdcontact = ", ",quotehdr.enddate = today ()- 1,quotehdr.deliverynotes2 =''    Where quotehdr.sessionid = ", " And quotehdr.contno = \"dba\".\"admin_get_option\" (\'unidentified basket contact\',", ")   "}, new IPBValue[] {(IPBValue)(object)contactno, (IPBValue)(object)contactno, (IPBValue)(object)sessionid, (IPBValue)(object)opcompany}), new IPBValue[] {(IPBValue)(object)contactno, (IPBValue)(object)contactno, (IPBValue)(object)sessionid, (IPBValue)(object)opcompany}, (PBTransaction)systemconnection);
            } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
            systemconnection.of_commit();
            // A forced password change is reported only after the session and quotes have been
            // saved, so the session is already valid when 4 is returned.
            if ((bool)(forcepasschange == (PBString)("1"))) {
                return (PBInt)4;
            }
            return (PBInt)1;
        }
        return (PBInt)0;
    }

    [PBFunction("login", new string[] {"string", "string", "long", "string", "string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt login(PBString emailaddress, PBString password, PBLong timeout, PBString opco, PBString sessionid) {
        return login(emailaddress, password, timeout, opco, sessionid, (PBString)(""));
    }

    [PBFunction("alterpassword", new string[] {"long", "string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt alterpassword(PBLong contno, PBString password) {
        c__n_tr systemconnection;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        do
        {
            PBSQL.Update(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"update dba.contact_extranet set password = dba.e_hash_contact_extranet_password (", ")where contno = ", "    "}, new IPBValue[] {(IPBValue)(object)password, (IPBValue)(object)contno}), new IPBValue[] {(IPBValue)(object)password, (IPBValue)(object)contno}, (PBTransaction)systemconnection);
        } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
        systemconnection.of_commit();
        return (PBInt)1;
    }

    [PBFunction("verifypassword", new string[] {"long", "string"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt verifypassword(PBLong contno, PBString password) {
        PBInt matchcount;
        c__n_tr systemconnection;
        IPBValue[] outputs;
        matchcount = (PBInt)(-1);
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        do
        {
            outputs = new IPBValue[] {(IPBValue)(object)matchcount};
            PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] {"select count (*) from dba.contact_extranet where contno = ", " and password = dba.e_hash_contact_extranet_password (", ")   "}, new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)password}), new DBOutputVarInfo[] {new DBOutputVarInfo(false)}), new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)password}, outputs, new PBDataType[] {(PBDataType)PBDataType.IntType}, (PBTransaction)systemconnection);
            matchcount = (PBInt)(object)outputs[0];
        } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
        systemconnection.of_commit();
        return matchcount;
    }

    [PBFunction("setimpersonate", new string[] {"string", "long"}, PBModifier.None, PBFunctionType.Public)]
    public virtual PBInt setimpersonate(PBString sessionid, PBLong targetcontact) {
        c__n_tr systemconnection;
        PBLong contno = PBLong.DefaultValue;
        PBLong impersonator = PBLong.DefaultValue;
        PBLong timeout = PBLong.DefaultValue;
        PBLong noimpersonator = PBLong.DefaultValue;
        IPBValue[] outputs;
        systemconnection = getappobj().getconnectionmanager().getsystemconnection();
        noimpersonator.SetNull();
        // Example: if session S belongs to contact 100 with impersonator 200, the old row is
        // replaced by (100... ) — more precisely, by a row with contact 200, session S, a null
        // impersonator and the same timeout.
        if ((bool)(targetcontact == (PBLong)0)) {
            do
            {
                outputs = new IPBValue[] {(IPBValue)(object)impersonator, (IPBValue)(object)timeout};
                PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] {"select impersonator,timeout  from dba.contact_e_sessions where sessionid = ", " "}, new IPBValue[] {(IPBValue)(object)sessionid}), new DBOutputVarInfo[] {new DBOutputVarInfo(false), new DBOutputVarInfo(false)}), new IPBValue[] {(IPBValue)(object)sessionid}, outputs, new PBDataType[] {(PBDataType)PBDataType.LongType, (PBDataType)PBDataType.LongType}, (PBTransaction)systemconnection);
                impersonator = (PBLong)(object)outputs[0];
                timeout = (PBLong)(object)outputs[1];
                // When the session is not an impersonation, nothing is deleted or inserted and the
                // row stays as it is.
                if ((bool)!PBSystemFunctions.IsNull((PBAny)(impersonator))) {
                    PBSQL.Delete(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"delete from dba.contact_e_sessions where sessionid = ", " "}, new IPBValue[] {(IPBValue)(object)sessionid}), new IPBValue[] {(IPBValue)(object)sessionid}, (PBTransaction)systemconnection);
                    PBSQL.Insert(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"insert into dba.contact_e_sessions (contno,sessionid,lastaction,impersonator,timeout)values (", ",", ",now (),", ",", ")"}, new IPBValue[] {(IPBValue)(object)impersonator, (IPBValue)(object)sessionid, (IPBValue)(object)noimpersonator, (IPBValue)(object)timeout}), new IPBValue[] {(IPBValue)(object)impersonator, (IPBValue)(object)sessionid, (IPBValue)(object)noimpersonator, (IPBValue)(object)timeout}, (PBTransaction)systemconnection);
                }
            } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
            systemconnection.of_commit();
        }
        else {
            do
            {
                // Clears every session of the target contact, so the target ends up with only the
                // impersonated session.
                PBSQL.Delete(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"delete from dba.contact_e_sessions where contno = ", " "}, new IPBValue[] {(IPBValue)(object)targetcontact}), new IPBValue[] {(IPBValue)(object)targetcontact}, (PBTransaction)systemconnection);
            } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
            do
            {
                outputs = new IPBValue[] {(IPBValue)(object)contno, (IPBValue)(object)timeout};
                // Reads the real owner of this session, which becomes the impersonator of the new
                // row.
                PBSQL.Select(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new DBStatement(new string[] {"select contno,timeout  from dba.contact_e_sessions where sessionid = ", " "}, new IPBValue[] {(IPBValue)(object)sessionid}), new DBOutputVarInfo[] {new DBOutputVarInfo(false), new DBOutputVarInfo(false)}), new IPBValue[] {(IPBValue)(object)sessionid}, outputs, new PBDataType[] {(PBDataType)PBDataType.LongType, (PBDataType)PBDataType.LongType}, (PBTransaction)systemconnection);
                contno = (PBLong)(object)outputs[0];
                timeout = (PBLong)(object)outputs[1];
                PBSQL.Delete(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"delete from dba.contact_e_sessions where sessionid = ", " "}, new IPBValue[] {(IPBValue)(object)sessionid}), new IPBValue[] {(IPBValue)(object)sessionid}, (PBTransaction)systemconnection);
                // Example: if session S belongs to contact 100 and targetcontact is 200, the row
                // becomes contact 200, session S, impersonator 100, with the old timeout. Calling
                // with 0 later restores contact 100.
                PBSQL.Insert(((PBSessionBase)Sybase.PowerBuilder.Win.PBSession.CurrentSession).RTThis, new DBStatement(new string[] {"insert into dba.contact_e_sessions (contno,sessionid,lastaction,impersonator,timeout)values (", ",", ",now (),", ",", ")"}, new IPBValue[] {(IPBValue)(object)targetcontact, (IPBValue)(object)sessionid, (IPBValue)(object)contno, (IPBValue)(object)timeout}), new IPBValue[] {(IPBValue)(object)targetcontact, (IPBValue)(object)sessionid, (IPBValue)(object)contno, (IPBValue)(object)timeout}, (PBTransaction)systemconnection);
            } while ((bool)!c__f_validateconnection.f_validateconnection(systemconnection));
            systemconnection.of_commit();
        }
        return (PBInt)1;
    }

    [PBEvent("create")]
    public override void create() {
        base.create();
    }

    [PBEvent("destroy")]
    public override void destroy() {
        base.destroy();
    }

    /// <summary>
    /// Resets the cache and builds ids_sessiondata with its base service and data object. The
    /// transaction is attached later by setapplication.
    /// </summary>
    [PBEventToken(PBEventTokens.Constructor)]
    [PBEvent("constructor")]
    public override PBLong constructor() {
        base.constructor();
        is_unidentifiedbasketcontact = (PBString)("");
        ids_sessiondata = (c__n_ds_internalobj)CreateInstance(typeof(c__n_ds_internalobj), new object[0]);
        ids_sessiondata.of_setbase((PBBoolean)true);
        ids_sessiondata.DataObject = (PBString)("d_list_cmssession_sessiondata");
        return (PBLong)0;
    }

    /// <summary>
    /// Copies args into a fresh unbounded any array and passes it to this__object's
    /// of_saferetrieve_1_1875022546, returning that result unchanged.
    /// </summary>
    public PBInt of_saferetrieve_1_1875022546_1583897533(c__n_ds this__object, PBArray args) {
        PBArray localArgs = new PBUnboundedAnyArray();
        localArgs.AssignFrom(args);
        PBInt result = this__object.of_saferetrieve_1_1875022546(localArgs);
        return result;
    }

    [PBVariable(VariableTypeKind.Instance, "is_unidentifiedbasketcontact", null, "n_internal_cmssession", null, null, PBModifier.None, "")]
    public PBString is_unidentifiedbasketcontact = PBString.DefaultValue;

    /// <summary>
    /// Runs _init for every new instance.
    /// </summary>
    public c__n_internal_cmssession() {
        _init();
    }

    /// <summary>
    /// An any that wraps an unbounded any array is turned into a new instance filled from that
    /// array. The result is null when FromUnboundedAnyArray returns 0 or less. Any other value is
    /// cast directly.
    /// </summary>
    public static explicit operator c__n_internal_cmssession(PBAny v) {
        if (v.Value is PBUnboundedAnyArray unboundedAnyArray) {
            c__n_internal_cmssession result = new c__n_internal_cmssession();
            return result.FromUnboundedAnyArray(unboundedAnyArray) > 0 ? result : null;
        }
        return ((c__n_internal_cmssession)v.Value);
    }
}
