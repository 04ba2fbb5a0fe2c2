/*
 * DynamicObject over an Entity that can also hand back the first logic provider of a requested
 * type, or null when none exists.
 */
using System.Linq;
using WeldaVan.BusinessObjects.Logic;

namespace WeldaVan.BusinessObjects.Data
{
    public class WrappedEntity : DynamicObject
    {
        public WrappedEntity(Entity target) : base(target) { }

        public TLogic Logic<TLogic>()
            where TLogic : LogicProvider
        {
            return ((Entity)Target).LogicProviders.OfType<TLogic>().FirstOrDefault();
        }
    }
}
