/*
 * Wraps a PowerBuilder nonvisual object: the public constructor has the current session create
 * one, and the internal constructor adopts an existing instance.
 */
using Sybase.PowerBuilder;
namespace WeldaVan.VersionSpecific
{
    [System.Diagnostics.DebuggerStepThrough]
    public class n_com_proditemquantity : n_comobj
    {
        public n_com_proditemquantity()
        {
            c__dotnetxmlapi.InitAssembly();
            // The second argument is true only when this exact class, not a subclass, is being
            // constructed.
            __nvo__ =
                (c__n_com_proditemquantity)Sybase.PowerBuilder.Win.PBSession.CurrentSession.
                    CreateInstance(typeof(c__n_com_proditemquantity),
                                          this.GetType().Name ==
                                          "n_com_proditemquantity");
            c__dotnetxmlapi.RestoreOldSession();
        }
        internal n_com_proditemquantity(c__n_com_proditemquantity nvo)
        {
            __nvo__ = nvo;
        }
    }
}
