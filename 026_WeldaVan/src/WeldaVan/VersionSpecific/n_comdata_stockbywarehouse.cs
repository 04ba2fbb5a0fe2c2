/*
 * Lets .NET callers load stock for an operating company, product and warehouse from an inner
 * c__n_comdata_stockbywarehouse object, and read or write quantities as formatted strings. Each
 * method enters the inner session, converts its arguments to PowerBuilder types, calls through and
 * restores the previous session. Int rows become PBLong and short style codes become PBInt.
 */
using Sybase.PowerBuilder;
using Sybase.PowerBuilder.Win;

namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_comdata_stockbywarehouse : n_comdataobj_detail
    {

        public n_comdata_stockbywarehouse()
        {
            c__dotnetxmlapi.InitAssembly();
            this.__nvo__ = 
                (c__n_comdata_stockbywarehouse)((PBSession)PBSession.CurrentSession).
                CreateInstance(typeof(c__n_comdata_stockbywarehouse),  GetType().Name == "n_comdata_stockbywarehouse");
            c__dotnetxmlapi.RestoreOldSession();
        }

        internal n_comdata_stockbywarehouse(c__n_comdata_stockbywarehouse nvo)
        {
            this.__nvo__ = nvo;
        }

        /// <summary>
        /// Returns the quantity at row and column as text shaped by formatstyle and roundingstyle;
        /// no formatting happens in this method, because the inner call produces the string.
        /// </summary>
        public virtual string getitemquantity(int row, string column, short formatstyle, short roundingstyle)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            string result;
            PBLong l_row = new PBLong( row);
            PBString l_column = new PBString( column);
            PBInt l_formatstyle = new PBInt( formatstyle);
            PBInt l_roundingstyle = new PBInt( roundingstyle);
            result = (string)((c__n_comdata_stockbywarehouse)__nvo__).getitemquantity( l_row, l_column, l_formatstyle, l_roundingstyle);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        /// <summary>
        /// Mirrors getitemquantity: the quantity arrives already formatted as text with the same
        /// two style codes, and the inner result is returned as int.
        /// </summary>
        public virtual int setitemquantity(int row, string column, string formattedquantity, short formatstyle, short roundingstyle)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            PBLong l_row = new PBLong( row);
            PBString l_column = new PBString( column);
            PBString l_formattedquantity = new PBString( formattedquantity);
            PBInt l_formatstyle = new PBInt( formatstyle);
            PBInt l_roundingstyle = new PBInt( roundingstyle);
            result = (int)((c__n_comdata_stockbywarehouse)__nvo__).setitemquantity( l_row, l_column, l_formattedquantity, l_formatstyle, l_roundingstyle);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

        /// <summary>
        /// The three keys are wrapped as PBString and passed in the order company, product,
        /// warehouse.
        /// </summary>
        public virtual int load(string operatingcompany, string product, string warehouse)
        {
            c__dotnetxmlapi.InitSession(this.__nvo__.Session);
            int result;
            PBString l_operatingcompany = new PBString( operatingcompany);
            PBString l_product = new PBString( product);
            PBString l_warehouse = new PBString( warehouse);
            result = (int)((c__n_comdata_stockbywarehouse)__nvo__).load( l_operatingcompany, l_product, l_warehouse);
            c__dotnetxmlapi.RestoreOldSession();
            return result;
        }

    } // end of n_comdata_stockbywarehouse

}
