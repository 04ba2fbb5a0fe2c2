/*
 * Builds a MEF part catalog once, when it is constructed, from the assemblies loaded in the
 * current AppDomain at that moment. An assembly is scanned only if it is the editor's own assembly
 * or names it, by simple name, among its references. The types it yields are filtered by namespace
 * prefix and wrapped in a TypeCatalog, and Parts passes that catalog's parts through. Assemblies
 * loaded after construction are not seen.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using System.ComponentModel.Composition.Primitives;
using System.Linq;
using System.Reflection;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    /// <summary>
    /// The default composition catalog: the types in namespaces under the given one, from the editor's assembly
    /// and the loaded assemblies that reference it (so an application's own providers and dictionaries are found).
    /// </summary>
    internal class DependencyCatalog : ComposablePartCatalog
    {
        private readonly TypeCatalog types;

        public DependencyCatalog(string namespacePrefix)
        {
            Assembly editorAssembly = typeof(DependencyCatalog).Assembly;
            string editorName = editorAssembly.GetName().Name;
            List<Type> found = new List<Type>();
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (assembly.IsDynamic)
                {
                    continue;
                }

                // The reference test compares simple names only, so a reference to any version of
                // the editor assembly qualifies.
                if (assembly != editorAssembly && !assembly.GetReferencedAssemblies().Any(reference => reference.Name == editorName))
                {
                    continue;
                }

                // The prefix is matched ordinally with no separator check: prefix "A.B" keeps
                // namespaces "A.B" and "A.B.C" but also "A.BC". Types with no namespace (Namespace
                // null) are dropped.
                found.AddRange(GetTypes(assembly).Where(type => type.Namespace != null && type.Namespace.StartsWith(namespacePrefix, StringComparison.Ordinal)));
            }

            this.types = new TypeCatalog(found);
        }

        public override IQueryable<ComposablePartDefinition> Parts
        {
            get { return this.types.Parts; }
        }

        private static IEnumerable<Type> GetTypes(Assembly assembly)
        {
            try
            {
                return assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException e)
            {
                // When some types of an assembly cannot be loaded, Types holds null in their
                // places; the loadable ones are kept, so one failing dependency does not drop the
                // whole assembly from the scan.
                return e.Types.Where(type => type != null);
            }
        }
    }
}
