/*
 * Attaches business logic to a single entity: Initialise creates one provider per type registered
 * for the entity and hooks each to the entity's saving, deleting and property events. Property
 * events are routed by naming convention to public methods on the provider, while saving and
 * deleting go to overridable virtual methods. IfInvoke dispatches a named function either to an
 * exported public method or to a class-level CommonLogicAttribute, and all reflection data comes
 * from the shared per-type ReflectionCache.
 */
using WeldaVan.BusinessObjects.Attributes;
using WeldaVan.BusinessObjects.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using WeldaVan.BusinessObjects.Extensions;
using System.Data.Common;
using WeldaVan.OData.Configuration;

namespace WeldaVan.BusinessObjects.Logic
{
    /// <summary>
    /// Class-level CommonLogicAttribute instances such as this one are what attribMethods collects,
    /// keyed by their MethodName.
    /// </summary>
    [GetAncestors]
    public class LogicProvider : DynamicObject
    {
        public Entity Entity { get; private set; }
        /// <summary>
        /// The reflector describes the concrete provider type. Both lookup tables are lazy, so they
        /// are first built on the first IfInvoke call. Two exported overloads with the same name
        /// make ToDictionary throw ArgumentException on that first access.
        /// </summary>
        public LogicProvider()
        {
            reflector = ReflectionCache.Get(this);
            logicMethods = new Lazy<Dictionary<string, MethodInfo>>(() => reflector.PublicInstanceMethods.Where(m => m.GetCustomAttributes<ExportAttribute>().Any()).ToDictionary(m => m.Name, m => m));
            attribMethods = new Lazy<Dictionary<string, CommonLogicAttribute>>(() => reflector.GetAttribute<CommonLogicAttribute>().ToDictionary(a => a.MethodName, a => a));
        }

        /// <summary>
        /// Called only from Initialise. It ties the provider to the one entity it was created for,
        /// storing that entity as both Target and Entity before subscribing the handlers.
        /// </summary>
        private void Hook(Entity entity)
        {
            Target = entity;
            Entity = entity;
            entity.EntitySaving += Entity_EntitySaving;
            entity.EntityDeleting += Entity_EntityDeleting;
            entity.PropertyChanging += Entity_PropertyChanging;
            entity.PropertyChanged += Entity_PropertyChanged;
        }

        private Lazy<Dictionary<string, MethodInfo>> logicMethods;
        private Lazy<Dictionary<string, CommonLogicAttribute>> attribMethods;
        private ReflectionCache reflector;

        private void Entity_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Public handlers are looked up by convention on this provider's type and invoked on
            // this provider, e.g. OnNameChanged(PropertyChangedEventArgs).
            var handler = reflector.GetMethod("On" + e.PropertyName + "Changed", new Type[] { typeof(PropertyChangedEventArgs) });
            if (handler != null)
            {
                try
                {
                    handler.Invoke(this, new[] { e });
                }
                catch (TargetInvocationException ex)
                {
                    // Rethrowing the inner exception through ExceptionDispatchInfo keeps its own
                    // stack trace, so callers see the handler's exception instead of the
                    // reflection wrapper.
                    ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
                }
            }
        }

        private void Entity_PropertyChanging(object sender, PropertyChangingEventArgs e)
        {
            // This follows the same convention as the changed handler, e.g.
            // OnNameChanging(PropertyChangingEventArgs). A method must take exactly that one
            // parameter type to be found.
            var handler = reflector.GetMethod("On" + e.PropertyName + "Changing", new Type[] { typeof(PropertyChangingEventArgs) });
            if (handler != null)
            {
                try
                {
                    handler.Invoke(this, new[] { e });
                }
                catch (TargetInvocationException ex)
                {
                    ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
                }
            }
        }

        private void Entity_EntitySaving(object sender, EntityChangingEventArgs e)
        {
            OnEntitySaving(e);
        }
        private void Entity_EntityDeleting(object sender, EntityChangingEventArgs e)
        {
            OnEntityDeleting(e);
        }

        protected virtual void OnEntitySaving(EntityChangingEventArgs e)
        {
        }

        protected virtual void OnEntityDeleting(EntityChangingEventArgs e)
        {
            // The cascade runs only when the concrete provider type carries
            // CascadeDeleteAttribute. The entity key fills the single positional parameter, and a
            // real type named Order calls DBA.cascade_order_children(?).
            if (ReflectionCache.Get(this).GetAttribute<CascadeDeleteAttribute>().Any())
            {
                using (DbCommand command = Entity.Context.Database.Connection.CreateCommand())
                {
                    command.Parameters.AddWithValue("", Entity.Configuration.GetKey(Entity, true));
                    command.CommandText = $"CALL DBA.cascade_{Entity.Configuration.RealType.Name.ToLower()}_children(?)";
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Each provider is created through its parameterless constructor, in the order the
        /// repository lists the types. Unregistered entities still get a fallback type, so the
        /// result is never empty.
        /// </summary>
        public static IEnumerable<LogicProvider> Initialise(Entity entity)
        {
            var types = LogicProviderRepository.GetProviders(entity.Configuration.EntityName, entity.Configuration.IsCore);
            var providers = new List<LogicProvider>();
            foreach (Type type in types)
            {
                var provider = (LogicProvider)Activator.CreateInstance(type);
                provider.Hook(entity);
                providers.Add(provider);
            }
            return providers;
        }

        /// <summary>
        /// Exported methods win over attribute logic with the same name. Attribute logic receives
        /// args.Values in dictionary order rather than by name. When neither table knows the name,
        /// the method returns false with a null result.
        /// </summary>
        internal bool IfInvoke(string functionName, Dictionary<string, object> args, out object result)
        {
            if (logicMethods.Value.ContainsKey(functionName))
            {
                result = Invoke(logicMethods.Value[functionName], args);
                return true;
            }
            else if (attribMethods.Value.ContainsKey(functionName))
            {
                result = attribMethods.Value[functionName].Invoke(Entity, args.Values.ToArray());
                return true;
            }
            result = null;
            return false;
        }

        private object Invoke(MethodInfo method, Dictionary<string, object> args)
        {
            // Arguments are matched by parameter name and converted to each parameter's type. A
            // parameter with no entry in args throws KeyNotFoundException.
            return method.Invoke(this, method.GetParameters().Select(p => TypeHelper.ChangeType(args[p.Name], p.ParameterType)).ToArray());
        }
    }
}
