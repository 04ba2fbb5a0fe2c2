/*
 * Cancels every save of its entity with a message naming the entity's real type, while deletes and
 * property changes keep the base behaviour.
 */
using WeldaVan.BusinessObjects.Attributes;
using WeldaVan.BusinessObjects.Data;

namespace WeldaVan.BusinessObjects.Logic
{
    public class ReadOnlyProvider : LogicProvider
    {
        protected override void OnEntitySaving(EntityChangingEventArgs e)
        {
            e.CancellationMessage = "The entity '" + Entity.Configuration.RealType.Name + "' is read-only.";
            e.Cancel = true;
            base.OnEntitySaving(e);
        }
    }
}
