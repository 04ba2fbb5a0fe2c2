using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    /// <remarks>
    /// This class has no function from an executional context.
    /// It is used by external framework operations to easily and quickly translate between our
    /// object model pattern and that used by the Dynamics core services (Microsoft Dynamics CRM).
    /// </remarks>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = true)]
    public class EntityAttribute : Attribute
    {
        public string EntityName { get; private set; }

        /// <summary>
        /// The name is stored as given. Nothing in this code reads it at run time.
        /// </summary>
        public EntityAttribute(string entityName)
        {
            this.EntityName = entityName;
        }
    }
}
