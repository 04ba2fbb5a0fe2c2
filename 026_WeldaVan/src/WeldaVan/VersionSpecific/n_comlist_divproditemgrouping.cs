/*
 * Adds editing and saving to a list backed by an inner c__n_comlist_divproditemgrouping object.
 * setitem, setitemdatetime, setitemnumber and setitemnull address a row and column, and save takes
 * an autocommit flag. Each method forwards inside the inner object's session, wrapping the row as
 * PBLong, the column as PBString and any value in the PowerBuilder type matching its .NET type,
 * then restores the prior session.
 */
using System;
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comlist_divproditemgrouping : n_comdataobj_list
    {

        public n_comlist_divproditemgrouping()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comlist_divproditemgrouping)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comlist_divproditemgrouping),  GetType().Name == "n_comlist_divproditemgrouping");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comlist_divproditemgrouping(c__n_comlist_divproditemgrouping nvo)
        {
            this.__nvo__ = nvo;
        }

        public virtual short save(bool autocommit)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            // autocommit travels as a PBBoolean, and the inner save's result is narrowed to short.
            PBBoolean l_autocommit = new PBBoolean( autocommit);
            result = (short)((c__n_comlist_divproditemgrouping)__nvo__).save( l_autocommit);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short setitem(int row, string column, string value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBLong l_row = new PBLong( row);
            PBString l_column = new PBString( column);
            // The value is always sent as text here; setitemdatetime and setitemnumber send typed
            // values instead.
            PBString l_value = new PBString( value);
            result = (short)((c__n_comlist_divproditemgrouping)__nvo__).setitem( l_row, l_column, l_value);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short setitemdatetime(int row, string column, System.DateTime value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBLong l_row = new PBLong( row);
            PBString l_column = new PBString( column);
            // The System.DateTime is wrapped in a PBDateTime before the call.
            PBDateTime l_value = new PBDateTime( value);
            result = (short)((c__n_comlist_divproditemgrouping)__nvo__).setitemdatetime( l_row, l_column, l_value);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short setitemnull(int row, string column)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBLong l_row = new PBLong( row);
            PBString l_column = new PBString( column);
            // Only row and column are passed; this method has no value argument.
            result = (short)((c__n_comlist_divproditemgrouping)__nvo__).setitemnull( l_row, l_column);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        public virtual short setitemnumber(int row, string column, double value)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            short result;
            PBLong l_row = new PBLong( row);
            PBString l_column = new PBString( column);
            // The double is wrapped as PBDouble; like the other four methods in this class, it
            // returns short.
            PBDouble l_value = new PBDouble( value);
            result = (short)((c__n_comlist_divproditemgrouping)__nvo__).setitemnumber( l_row, l_column, l_value);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comlist_divproditemgrouping

}
