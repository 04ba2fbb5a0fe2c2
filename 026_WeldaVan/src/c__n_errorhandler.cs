/*
 * Turns a database error into a structured error message and a text shown to the user. The
 * seven-argument of_processdatabaseerror collects the error details into a new n_message. It then
 * lets the transaction object add to that message and choose the text to show. Finally it hands
 * both to the application's error object, which can send a report and raise the message. The
 * two-argument overloads take the code and text from a transaction and delegate to it, and
 * getlasterror hands out the io_message field.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Sybase.PowerBuilder;
using NetXlib = Sybase.PowerBuilder.Xlib;
using NetXlib2 = Sybase.PowerBuilder.Xlib.Win;

[PBGroup("n_errorhandler", PBGroupType.NonVisualObject, "", @"c:\users\administrator\desktop\powerbuilder repositories\7.02.000\7.02.000000 2017-10-02 plj 2. full build\intnlobj.pbl", null, "dotnetxmlapi")]
partial class c__n_errorhandler : PBNonVisualObject 
{
    /// <summary>
    /// This is the message that getlasterror passes back to its caller.
    /// </summary>
    [PBVariable(VariableTypeKind.Instance, "io_message", null, "n_errorhandler", null, null, PBModifier.None, "")]
    public c__n_message io_message;

    [PBFunction("of_processdatabaseerror", new[] {"long", "string", "string", "dwbuffer", "long", "string", "ref n_tr"}, PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBLong of_processdatabaseerror_7_1438818035<T6>(PBLong sqldbcode, PBString sqlerrtext, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row, PBString dataobject, ref T6 transaction)
        where T6 : c__n_tr
    {
        // The transaction may fill ls_activity by reference. If it is still empty or null
        // afterwards, a default text is built further down.
        PBString ls_activity = PBString.DefaultValue;
        PBString ls_object = PBString.DefaultValue;
        PBString ls_timestamp = PBString.DefaultValue;
        PBBoolean lbn_haveerror;
        c__n_message ln_message;
        // The flag starts as true, so a report is sent unless the transaction's of_processerror
        // sets it to false.
        lbn_haveerror = new PBBoolean(true);
        ln_message = null;
        ln_message = (c__n_message) CreateInstance(typeof(c__n_message), new object[0]);
        // The timestamp has the form year-month-day, then a space and Now(). The parts are not
        // zero-padded, so month 3 and day 5 give "-3-5".
        ls_timestamp = PBSystemFunctions.String(PBSystemFunctions.Year(PBSystemFunctions.Today())) + new PBString("-") + PBSystemFunctions.String(PBSystemFunctions.Month(PBSystemFunctions.Today())) + new PBString("-") + PBSystemFunctions.String(PBSystemFunctions.Day(PBSystemFunctions.Today())) + new PBString(" ") + PBSystemFunctions.String(PBSystemFunctions.Now());
        // A null dataobject becomes an empty string, so neither the message item nor the default
        // text ever carries a null.
        if ((bool) PBSystemFunctions.IsNull(dataobject))
        {
            ls_object = new PBString("");
        }
        else
        {
            ls_object = dataobject;
        }
        ln_message.of_additem(new PBString("errortype"), new PBAny(new PBString("databaseerror")));
        ln_message.of_additem(new PBString("errortime"), new PBAny(ls_timestamp));
        ln_message.of_additem(new PBString("dataobject"), new PBAny(ls_object));
        // The code and the row are stored as strings, like every other item value added here.
        ln_message.of_additem(new PBString("sqldbcode"), new PBAny(PBSystemFunctions.String(sqldbcode)));
        ln_message.of_additem(new PBString("sqlerrtext"), new PBAny(sqlerrtext));
        ln_message.of_additem(new PBString("sqlsyntax"), new PBAny(sqlsyntax));
        ln_message.of_additem(new PBString("row"), new PBAny(PBSystemFunctions.String(row)));
        // Only a valid transaction can add its name and run of_processerror. That call receives
        // the message, the activity text and the report flag by reference and may change all
        // three.
        if ((bool) PBSystemFunctions.IsValid(transaction))
        {
            ln_message.of_additem(new PBString("transaction"), new PBAny(transaction.of_getname()));
            transaction.of_processerror_3_735973070<c__n_message>(ref ln_message, ref ls_activity, ref lbn_haveerror);
        }
        else
        {
            ln_message.of_additem(new PBString("transaction"), new PBAny(new PBString("Transaction not set")));
        }
        // The default text is used when nothing was supplied. For example, an empty dataobject
        // with code 100 and text "x" gives "A database error has occurred.", three line breaks,
        // "Datawindow Name:  ", two line breaks, "Database error code:  100", two line breaks,
        // then "Database error message:", a line break and "x".
        if ((bool) (ls_activity == new PBString("") | PBSystemFunctions.IsNull(ls_activity)))
        {
            ls_activity = new PBString("A database error has occurred.\r\n\r\n\r\n") + new PBString("Datawindow Name:  ") + ls_object + new PBString("\r\n\r\n") + new PBString("Database error code:  ") + PBSystemFunctions.String(sqldbcode) + new PBString("\r\n\r\n") + new PBString("Database error message:\r\n") + sqlerrtext;
        }
        // The transaction, its application and that application's error object must all be valid.
        // If any one of them is not, nothing is reported or shown, and the function still returns
        // 1.
        if ((bool) PBSystemFunctions.IsValid(transaction) && (bool) PBSystemFunctions.IsValid(transaction.of_getapplication()) && (bool) PBSystemFunctions.IsValid(transaction.of_getapplication().geterror()))
        {
            // The report depends on the flag, but throwerror runs whenever this block is entered.
            if ((bool) lbn_haveerror)
            {
                transaction.of_getapplication().geterror().senderrorreport(ln_message);
            }
            transaction.of_getapplication().geterror().throwerror(new PBString("WeldaVan CRM"), ls_activity, new PBAny(new PBIconValue(PBIcon.Information)));
        }
        // The function returns 1 on every path.
        return new PBInt(1);
    }

    [PBFunction("of_processdatabaseerror", new[] {"ref n_tr", "string"}, PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBLong of_processdatabaseerror_2_1438818035<T0>(ref T0 ao_tr, PBString as_dataobject)
        where T0 : c__n_tr
    {
        // Reports the transaction's own SQLDBCode and SQLErrText with row 0, the primary buffer
        // and empty strings for the syntax and the dataobject.
        return this.of_processdatabaseerror_7_1438818035<T0>(ao_tr.SQLDBCode, ao_tr.SQLErrText, new PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), PBSystemFunctions.Long(new PBInt(0)), new PBString(""), ref ao_tr);
    }

    [PBFunction("of_processdatabaseerror", new[] {"ref n_ds", "string"}, PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBLong of_processdatabaseerror_2_1438817508<T0>(ref T0 ao_ds, PBString as_dataobject)
        where T0 : c__n_ds
    {
        // The transaction comes from the current application's n_ds.itr_object, not from ao_ds. It
        // is passed on by reference so that the call can work on it.
        c__n_tr lo_tr = null;
        lo_tr = c__dotnetxmlapi.GetCurrentApplication().n_ds.itr_object;
        return this.of_processdatabaseerror_7_1438818035<c__n_tr>(lo_tr.SQLDBCode, lo_tr.SQLErrText, new PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), PBSystemFunctions.Long(new PBInt(0)), new PBString(""), ref lo_tr);
    }

    [PBFunction("getlasterror", new[] {"ref n_message"}, PBModifier.None, PBFunctionType.PublicFunction)]
    public virtual PBInt getlasterror_1_735973070<T0>(ref T0 ao_message)
        where T0 : c__n_message
    {
        // The caller gets io_message through a runtime cast to T0. If io_message is null, the
        // caller gets null.
        ao_message = (T0) io_message;
        return new PBInt(1);
    }

    [PBEvent("create")]
    public override void create()
    {
        base.create();
        TriggerEvent(new PBString("constructor"));
    }

    [PBEvent("destroy")]
    public override void destroy()
    {
        TriggerEvent(new PBString("destructor"));
        base.destroy();
    }

    public c__n_errorhandler()
    {
        _init();
    }

    /// <summary>
    /// Works like the other conversions: an unbounded array fills a new instance, or gives null if
    /// filling fails, and any other value is cast directly.
    /// </summary>
    public static explicit operator c__n_errorhandler(PBAny v)
    {
        if (v.Value is PBUnboundedAnyArray)
        {
            PBUnboundedAnyArray arr = (PBUnboundedAnyArray)(v.Value);
            c__n_errorhandler ent = new c__n_errorhandler();

            if (ent.FromUnboundedAnyArray(arr) > 0)
                return ent;
            else
                return null;
        }
        else
        {
            return (c__n_errorhandler)v.Value;
        }
    }
}
