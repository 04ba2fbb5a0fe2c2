/*
 * Adds optional behaviour to a PowerBuilder data store, driven by instance state: a transaction it
 * remembers only after binding succeeds, a base service object created on demand, and an append
 * flag that changes how a retrieve begins. The retrievestart event reads ib_append, so
 * of_setappend must be called before a retrieve for it to take effect. Lifecycle events chain
 * together: create fires constructor, destroy fires destructor, and destructor removes the base
 * service through of_setbase(false). The sqlpreview event sends each statement to a SQL spy,
 * reached dynamically from the remembered transaction's application debug service, which may pass
 * back a return code or rewrite the statement.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

    [PBGroup("pfc_n_ds", PBGroupType.PBObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\compfc.pbl", null, @"dotnetxmlapi")]
    internal partial class c__pfc_n_ds : Sybase.PowerBuilder.WinWebDataWindowCommon.PBDataStore
    {
        /// <summary>
        /// Base service object; it stays invalid until of_setbase(true) creates it, and
        /// of_setbase(false) destroys it.
        /// </summary>
        [PBVariable(VariableTypeKind.PBInstanceVariable, "inv_base", null, "pfc_n_ds", null, null, PBModifier.Public, "")]
        public c__n_cst_dssrv inv_base;

        /// <summary>
        /// Transaction bound by the last successful of_settransobject; sqlpreview starts from it to
        /// find the SQL spy, so spying is skipped while it is invalid.
        /// </summary>
        [PBVariable(VariableTypeKind.PBInstanceVariable, "itr_object", null, "pfc_n_ds", null, null, PBModifier.Public, "")]
        public c__n_tr itr_object;

        [PBFunction("of_settransobject", new string[] {"n_tr"}, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBInt of_settransobject(c__n_tr atr_object)
        {
            PBInt retVal = default(PBInt);

            // A null or invalid transaction returns -1 and leaves both the binding and itr_object
            // as they were.
            if(((bool) (PBSystemFunctions.IsNull(new PBAny((PBPowerObject)(c__n_tr)(object)PBSystemFunctions.PBCheckNull(atr_object))) | !PBSystemFunctions.IsValid(atr_object))))
            {
                return new PBInt(-1);
            }

            retVal = SetTransObject(atr_object);

            // itr_object changes only on success, so if SetTransObject returns -1, the earlier
            // transaction stays remembered.
            if(((bool) (retVal == new PBInt(1))))
            {
                itr_object = atr_object;
            }

            return retVal;
        }

        [PBFunction("of_setbase", new string[] {"boolean"}, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBInt of_setbase(PBBoolean ab_switch)
        {
            // A null switch returns -1 before anything is created or destroyed.
            if(((bool) PBSystemFunctions.IsNull((PBAny)ab_switch)))
            {
                return new PBInt(-1);
            }

            if(((bool) ab_switch))
            {
                // Creating only when none is valid keeps repeated of_setbase(true) calls from
                // replacing an existing service; the new service gets this data store as its
                // requestor.
                if(((bool) !PBSystemFunctions.IsValid(inv_base)))
                {
                    inv_base = (c__n_cst_dssrv)CreateInstance(typeof(c__n_cst_dssrv), new object[0]);
                    inv_base.of_setrequestor((c__n_ds)(c__pfc_n_ds)PBSystemFunctions.PBCheckNull(this));
                }
            } 
            else
            {
                // Destroying only a valid reference lets destructor call of_setbase(false) whether
                // or not the service was ever created.
                if(((bool) PBSystemFunctions.IsValid(inv_base)))
                {
                    ((IPBSession)PBSession.CurrentSession).DestroyObject(inv_base);
                }
            }

            // Returns 1 for either switch, including when there was nothing to do.
            return new PBInt(1);
        }
        /// <summary>
        /// Read by retrievestart at the start of each retrieve.
        /// </summary>
        [PBVariable(VariableTypeKind.PBInstanceVariable, "ib_append", null, "pfc_n_ds", null, null, PBModifier.Protected, "")]
        protected PBBoolean ib_append = PBBoolean.DefaultValue;

        [PBFunction("of_setappend", new string[] {"boolean"}, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBInt of_setappend(PBBoolean ab_append)
        {
            if(((bool) PBSystemFunctions.IsNull((PBAny)ab_append)))
            {
                return new PBInt(-1);
            }

            ib_append = ab_append;

            return new PBInt(1);
        }

        [PBFunction("of_getappend", new string[] {}, PBModifier.Public, PBFunctionType.Function)]
        public virtual PBBoolean of_getappend()
        {
            return ib_append;
        }
        [PBEvent("retrievestart")]
        [PBEventToken(PBEventTokens.retrievestart)]
        public override PBLong retrievestart()
        {
            PBLong retVal = PBLong.DefaultValue;

            // Returning 2 from retrievestart makes the data store keep its existing rows and add
            // the retrieved ones; otherwise the default value lets a normal retrieve reset the
            // rows.
            if(((bool) ib_append))
            {
                retVal = (PBLong)new PBInt(2);
            }

            return retVal;
        }

        [PBEvent("create")]
        public override void create()
        {
            // The base create runs first, so the object is set up before the constructor event
            // fires.
            base.create();
            TriggerEvent((PBString)"constructor");
        }
        [PBEvent("destroy")]
        public override void destroy()
        {
            // destructor fires before the base destroy, so of_setbase(false) can still reach
            // inv_base.
            TriggerEvent((PBString)"destructor");
            base.destroy();
        }
        [PBEvent("destructor")]
        [PBEventToken(PBEventTokens.destructor)]
        public override PBLong destructor()
        {
            of_setbase((PBBoolean)false);

            return new PBLong(0);
        }
        [PBEvent("sqlpreview")]
        [PBEventToken(PBEventTokens.sqlpreview)]
        public override PBLong sqlpreview(PBSQLPreviewFunctionValue request, PBSQLPreviewTypeValue sqltype, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row)
        {
            PBInt li_rc = default(PBInt);

            PBString ls_syntax = default(PBString);

            PBSQLPreviewFunctionValue lmpevt_request = default(PBSQLPreviewFunctionValue);

            PBSQLPreviewTypeValue lmpe_sqltype = default(PBSQLPreviewTypeValue);

            PBDWBufferValue lmpe_buffer = default(PBDWBufferValue);

            PBLong li_row = default(PBLong);

            // A null SQL type, syntax or buffer skips the spy and returns 0, so the statement goes
            // ahead unchanged.
            if(((bool) (PBSystemFunctions.IsNull(new PBAny(sqltype)) | PBSystemFunctions.IsNull((PBAny)sqlsyntax) | PBSystemFunctions.IsNull(new PBAny(buffer)))))
            {
                return new PBLong(0);
            }

            // Each link in the chain is checked in order, and the short-circuit && fetches a later
            // link only when the earlier one is valid; the spy is found by a dynamic call to
            // of_getsqlspy.
            if(((bool) PBSystemFunctions.IsValid(itr_object) && (bool) PBSystemFunctions.IsValid(itr_object.of_getapplication()) && (bool) PBSystemFunctions.IsValid(itr_object.of_getapplication().getdebugservice()) && (bool) PBSystemFunctions.IsValid((PBPowerObject)PBMethod.InvokeDynamic(itr_object.of_getapplication().getdebugservice(), "of_getsqlspy", new PBArgument[0], 0))))
            {
                // The spy receives copies by reference, so any change it makes leaves sqlsyntax
                // untouched, and the rewritten text can be compared with the original afterwards.
                ls_syntax = sqlsyntax;

                lmpevt_request = request;
                lmpe_sqltype = sqltype;

                lmpe_buffer = buffer;

                li_row = row;

                li_rc = (PBInt)Sybase_u002e_PowerBuilder_u002e_PBAny_of_s333729910(PBMethod.InvokeDynamic(itr_object.of_getapplication().getdebugservice(), "of_getsqlspy", new PBArgument[0], 0), ClassName(), ref lmpevt_request, ref lmpe_sqltype, ref ls_syntax, ref lmpe_buffer, ref li_row);
                // A spy result of 1 or 2 becomes the event's return value; in sqlpreview, 1 stops
                // processing and 2 skips the current statement.
                if(((bool) (li_rc == new PBInt(1) | li_rc == new PBInt(2))))
                {
                    return (PBLong)li_rc;
                }
                else if(((bool) (ls_syntax != sqlsyntax) && (bool) (SetSQLPreview(ls_syntax) == new PBInt(1))))
                {
                    return new PBLong(0);
                }
            }

            return new PBLong(0);
        }


        #region "Private Method Section"
        /// <summary>
        /// Calls of_sqlpreview on the spy by name with six arguments. Each argument from index 1
        /// onward whose style comes back as Reference is copied into the caller's ref variable. The
        /// class name at index 0 is never copied back.
        /// </summary>
        private PBAny Sybase_u002e_PowerBuilder_u002e_PBAny_of_s333729910(PBAny this__object, PBString temp_arg_name_0, ref PBSQLPreviewFunctionValue temp_arg_name_1, ref PBSQLPreviewTypeValue temp_arg_name_2, ref PBString temp_arg_name_3, ref PBDWBufferValue temp_arg_name_4, ref PBLong temp_arg_name_5)
        { 
        
            PBAny retVal = default(PBAny);
    
            PBArgument[] localArgs = new PBArgument[] {new PBArgument(temp_arg_name_0, ParameterStyle.Value, typeof(PBString)), new PBArgument(temp_arg_name_1, ParameterStyle.Value, typeof(PBSQLPreviewFunctionValue)), new PBArgument(temp_arg_name_2, ParameterStyle.Value, typeof(PBSQLPreviewTypeValue)), new PBArgument(temp_arg_name_3, ParameterStyle.Value, typeof(PBString)), new PBArgument(temp_arg_name_4, ParameterStyle.Value, typeof(PBDWBufferValue)), new PBArgument(temp_arg_name_5, ParameterStyle.Value, typeof(PBLong))};

            
            retVal = PBMethod.InvokeDynamic(this__object, "of_sqlpreview", ref localArgs);

                if (localArgs[1].Style == ParameterStyle.Reference)
                {
                    temp_arg_name_1 = (PBSQLPreviewFunctionValue) localArgs[1].Value;
                }
                if (localArgs[2].Style == ParameterStyle.Reference)
                {
                    temp_arg_name_2 = (PBSQLPreviewTypeValue) localArgs[2].Value;
                }
                if (localArgs[3].Style == ParameterStyle.Reference)
                {
                    temp_arg_name_3 = (PBString) localArgs[3].Value;
                }
                if (localArgs[4].Style == ParameterStyle.Reference)
                {
                    temp_arg_name_4 = (PBDWBufferValue) localArgs[4].Value;
                }
                if (localArgs[5].Style == ParameterStyle.Reference)
                {
                    temp_arg_name_5 = (PBLong) localArgs[5].Value;
                }

            return retVal;
        }
        #endregion

        public c__pfc_n_ds()
        {
                _init();
        }

        #region "Explicit conversion declaration"
        /// <summary>
        /// An unbounded any array builds a new data store and fills it from the array, giving null
        /// when FromUnboundedAnyArray returns 0 or less. Any other value is cast directly, which
        /// throws when it holds a different type.
        /// </summary>
        public static explicit operator c__pfc_n_ds(PBAny v)
        {
            if (v.Value is PBUnboundedAnyArray)
            {
                PBUnboundedAnyArray anyArray = (PBUnboundedAnyArray) v.Value;
                c__pfc_n_ds obj = new c__pfc_n_ds();
                return obj.FromUnboundedAnyArray(anyArray) > 0 ? obj : null;
            }
            else
            {
                return (c__pfc_n_ds) v.Value;
            }
        }
        #endregion    
    }

