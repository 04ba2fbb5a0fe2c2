/*
 * Keeps a process-wide map from entity name to the LogicProvider subclasses registered for it.
 * Assembly scans fill the map, and LogicProvider.Initialise reads it through GetProviders.
 */
using WeldaVan.BusinessObjects.Attributes;
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Linq;
using System.Reflection;

namespace WeldaVan.BusinessObjects.Logic
{
    public static class LogicProviderRepository
    {
        static ConcurrentDictionary<Assembly, bool> registeredAssemblies = new ConcurrentDictionary<Assembly, bool>();
        static ConcurrentDictionary<string, List<Type>> businessLayers = new ConcurrentDictionary<string, List<Type>>();

        /// <summary>
        /// Scans each assembly at most once and returns true only for the call that ran the scan.
        /// Every LogicProvider subclass found must carry a named EntityAttribute, otherwise an
        /// AggregateException lists those types. Types for one entity from several assemblies are
        /// appended to a single list.
        /// </summary>
        public static bool ReigsterAssembly(Assembly assembly)
        {
            bool added = false;
            registeredAssemblies.GetOrAdd(assembly, asm =>
            {
                foreach (var group in assembly.GetTypes().Where(t => t.IsSubclassOf(typeof(LogicProvider))).GroupBy(t => t.GetCustomAttribute<EntityAttribute>()?.EntityName))
                {
                    if (group.Key == null)
                    {
                        throw new AggregateException("Missing or invalid EntityAttribute on types found in " + assembly.FullName + ".", group.Select(t => new CustomAttributeFormatException("Missing or invalid EntityAttribute on type '" + t.Name)).ToArray());
                    }
                    var list = group.ToList();
                    businessLayers.AddOrUpdate(group.Key, list, (k, v) => { v.AddRange(list); return v; });
                }
                added = true;
                return true;
            });
            return added;
        }

        /// <summary>
        /// Unregistered entities fall back to a default provider. A core entity gets
        /// ReadOnlyProvider unless its name ends in Xtra, so a core Customer is read-only while
        /// CustomerXtra gets a plain LogicProvider.
        /// </summary>
        public static IEnumerable<Type> GetProviders(string entityName, bool core)
        {
            if (businessLayers.TryGetValue(entityName, out var value))
            {
                return value;
            }
            if (core && !entityName.EndsWith("Xtra"))
            {
                return new[] { typeof(ReadOnlyProvider) };
            }
            return new[] { typeof(LogicProvider) };
        }
    }
}
