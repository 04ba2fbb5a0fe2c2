// Stand-in for Microsoft.Office.Tools.Common.dll (the Visual Studio Tools for Office runtime), its ribbon part: the
// factory an add-in's ribbons are made with, and the add-in's ribbon collection, which keeps one collection of the
// derived type per Office window. The add-ins here declare no ribbons, so the collections stay empty.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Microsoft.Office.Tools.Ribbon
{
    public class RibbonFactory { }

    public abstract class RibbonCollectionBase
    {
        private readonly RibbonFactory factory;
        private readonly Dictionary<object, RibbonCollectionBase> perWindow = new Dictionary<object, RibbonCollectionBase>();

        protected RibbonCollectionBase(RibbonFactory factory) { this.factory = factory; }

        /// <summary>The ribbons of one window (explorer or inspector), as a collection of the add-in's own type.</summary>
        protected T GetRibbonContextCollection<T>(object context) where T : RibbonCollectionBase
        {
            if (context == null) throw new ArgumentNullException("context");
            RibbonCollectionBase collection;
            if (!perWindow.TryGetValue(context, out collection))
            {
                collection = (T)Activator.CreateInstance(typeof(T), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { factory }, null);
                perWindow.Add(context, collection);
            }
            return (T)collection;
        }
    }
}
