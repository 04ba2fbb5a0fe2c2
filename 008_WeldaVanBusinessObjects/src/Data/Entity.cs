using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using WeldaVan.BusinessObjects.Attributes;
using WeldaVan.BusinessObjects.Logic;
using System.Resources;
using System.Collections.Concurrent;

namespace WeldaVan.BusinessObjects.Data
{
    /// <summary>
    /// Base class for all data entities. It applies default values on construction and routes save,
    /// delete and property-change events. Custom functions are dispatched to the attached logic
    /// providers.
    /// </summary>
    public class Entity
    {
        //Used to handle the setting of a current context within the generic business object layer.
        //As context is, by design, independent from the logical objects we need a place to put certain
        //information relevant only to the current runtime.
        //Intended ONLY for use within the Core.BusinessObjects and any extending logic!
        //Do NOT use where not required!
        [ThreadStatic]
        public static DbContext ThreadContext;


        /// <summary>
        /// Offers an entity type sensible interface to its meta-attributes.
        /// </summary>
        /// <remarks>
        /// This should really never be used directly outside of the BusinessObject assembly, even within, use with caution.
        /// </remarks>
        [NotMapped]
        public EntityConfiguration Configuration { get { return EntityConfiguration.Of(GetType()); } }

        /// <summary>
        /// Not stored on the entity. It returns whatever context the current thread has set, or
        /// null.
        /// </summary>
        [NotMapped]
        public DbContext Context { get { return ThreadContext; } }

        internal LogicProvider[] LogicProviders { get; private set; }

        public Entity()
        {
            // Logic providers are created before the defaults are applied, so a provider exists
            // when defaulted property setters run.
            LogicProviders = LogicProvider.Initialise(this).ToArray();
            //Table defaulting:
            foreach (PropertyInfo pInfo in Configuration.Reflector.PublicInstanceProperties)
            {
                // A DynamicDefaultValueAttribute takes precedence over a DefaultValueAttribute on
                // the same property.
                DynamicDefaultValueAttribute dynAttrib = pInfo.GetCustomAttribute<DynamicDefaultValueAttribute>();
                object value = null;
                if (dynAttrib != null)
                {
                    // With an Argument, the public static method is looked up by the runtime type
                    // of that argument, so an overload with a different parameter type is not
                    // found. Without one, a public static property is read instead.
                    if (dynAttrib.Argument != null)
                        value = dynAttrib.TargetType.GetMethod(dynAttrib.TargetName, BindingFlags.Static | BindingFlags.Public, null, new Type[] { dynAttrib.Argument.GetType() }, null).Invoke(null, new object[] { dynAttrib.Argument });
                    else
                        value = dynAttrib.TargetType.GetProperty(dynAttrib.TargetName, BindingFlags.Static | BindingFlags.Public).GetValue(null);
                }
                else
                    value = pInfo.GetCustomAttribute<DefaultValueAttribute>()?.Value;
                // A null default leaves the property untouched, so its initialiser or type default
                // stays in place.
                if (value != null)
                    pInfo.SetValue(this, TypeHelper.ChangeType(value, pInfo.PropertyType));
            }
        }

        /// <summary>
        /// Save only raises EntitySaving. A handler that cancels the save makes this throw
        /// OperationCanceledException.
        /// </summary>
        public void Save()
        {
            OnEntitySaving();
        }

        /// <summary>
        /// This is a soft delete. A "statusflag" property is preferred and set to "D". Otherwise an
        /// "obsolete" property is set to "1". Returns false if a handler cancels silently or if
        /// neither property exists.
        /// </summary>
        public bool Delete()
        {
            if (!OnEntityDeleting())
            {
                PropertyInfo propInfo = Configuration.Reflector.GetProperty("statusflag");
                if (propInfo != null)
                {
                    propInfo.SetValue(this, "D");
                    return true;
                }
                else if ((propInfo = Configuration.Reflector.GetProperty("obsolete")) != null)
                {
                    propInfo.SetValue(this, "1");
                    return true;
                }
            }
            return false;
        }

        public object Invoke(string functionName, Dictionary<string, object> args)
        {
            object retVal;
            // Providers are asked in the order they were initialised, and the first one that
            // handles the function supplies the result.
            foreach (LogicProvider logic in LogicProviders)
            {
                try
                {
                    if (logic.IfInvoke(functionName, args, out retVal))
                        return retVal;
                }
                catch (TargetInvocationException e)
                {
                    // Rethrows the provider's own exception with its original stack trace, instead
                    // of the reflection wrapper.
                    ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                }
            }
            //Will only get to here if no logic provider handles the function.
            throw new MissingMethodException($"Method '{functionName}' not found on entity '{Configuration.RealType.Name}.");
        }

        #region Events
        public event EventHandler<PropertyChangingEventArgs> PropertyChanging;
        public event EventHandler<PropertyChangedEventArgs> PropertyChanged;
        public event EventHandler<EntityChangingEventArgs> EntitySaving;
        public event EventHandler<EntityChangingEventArgs> EntityDeleting;

        internal void OnEntitySaving()
        {
            EntityChangingEventArgs eArgs = new EntityChangingEventArgs();
            // With no subscribers the save is never cancelled.
            EntitySaving?.Invoke(this, eArgs);
            if (eArgs.Cancel)
                throw new OperationCanceledException(eArgs.CancellationMessage);
        }

        internal bool OnEntityDeleting()
        {
            EntityChangingEventArgs eArgs = new EntityChangingEventArgs();
            EntityDeleting?.Invoke(this, eArgs);
            if (eArgs.Cancel)
            {
                // A cancellation with a message throws. A cancellation without a message only
                // returns true, so Delete can stop quietly.
                if (eArgs.CancellationMessage != null)
                    throw new OperationCanceledException(eArgs.CancellationMessage);
                else
                    return true;
            }
            return false;
        }
        #endregion

        #region Property Change Functionality
        /// <summary>
        /// Used as the `getter` of a specific property on the entity, this method ensures the logic provider
        /// provides final say over property ownership.
        /// For global properties, simply using <code>Configuration.Reflector.GetProperty</code> 
        /// for <code>propertyName</code> is adequate, but will only get you what is on the entity.
        /// Should a logic provider extend the object the requested value must first be retreived through this method.
        /// </summary>
        protected TValue Get<TValue, TLogicProvider>(string propertyName)
            where TLogicProvider : LogicProvider
        {
            // First throws if no provider of this type is attached to the entity.
            TLogicProvider logic = LogicProviders.OfType<TLogicProvider>().First();
            return TypeHelper.ChangeType<TValue>(ReflectionCache.Get<TLogicProvider>().GetProperty(propertyName).GetValue(logic));
        }

        /// <summary>
        /// Used as the core of a property `setter` in an entity and/or logic layer, this method ensures events are fired.
        /// If set to cancel the base <code>LogicProvider</code> will set any managed fields to their cached value.
        /// For global properties, simply using <code>Configuration.Reflector.GetProperty</code>  for <code>propertyName</code> 
        /// is adequate, but will only get you what is on the entity.
        /// Should a logic provider extend the object the set must first be retreived through this method.
        /// </summary>
        protected static void Set<T>(Entity source, ref T currentValue, T newValue, string propertyName)
        {
            // Equal values are ignored, so no events fire when a property is set to its current
            // value.
            if (!Object.Equals(currentValue, newValue))
            {
                if (source.PropertyChanging != null)
                {
                    PropertyChangingEventArgs e = new PropertyChangingEventArgs(propertyName, currentValue, newValue);
                    source.PropertyChanging(source, e);
                    // A cancelled change leaves the field unchanged and does not raise
                    // PropertyChanged.
                    if (e.Cancel)
                        return;
                    // A PropertyChanging handler may replace the new value. The replacement must
                    // be castable to T, or this throws.
                    newValue = (T)e.NewValue;
                }
                currentValue = newValue;
                source.PropertyChanged?.Invoke(source, new PropertyChangedEventArgs(propertyName, currentValue));
            }
        }
        #endregion
    }
}
