// Stand-in for Microsoft.Office.Tools.Outlook.dll (the Visual Studio Tools for Office runtime, Outlook part): the
// factory the host hands an Outlook add-in when it loads it, and the form region collections. The add-ins here declare
// no form regions, so the lists they are given are empty.
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Microsoft.Office.Tools.Outlook
{
    /// <summary>What the host gives an add-in to make its Office objects with.</summary>
    public class Factory
    {
        private readonly Microsoft.Office.Tools.Ribbon.RibbonFactory ribbonFactory = new Microsoft.Office.Tools.Ribbon.RibbonFactory();

        public Microsoft.Office.Tools.Ribbon.RibbonFactory GetRibbonFactory() { return ribbonFactory; }
    }

    /// <summary>A form region shown in an Outlook window.</summary>
    public interface IFormRegion { }

    public abstract class FormRegionCollectionBase : ReadOnlyCollection<IFormRegion>
    {
        protected FormRegionCollectionBase(IList<IFormRegion> list) : base(list) { }
    }
}
