using System;
using System.ComponentModel.Composition;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Used to decorate an IWordDictionary instance. It provides additional information about the dictionary.
    /// </summary>
    /// <example>
    /// <code>
    /// [Export(typeof(IWordDictionary))]
    /// [WordDictionaryMetadata("en-US")]
    /// public class RadEn_USDictionary : RadDictionary
    /// {
    /// }
    /// </code>
    /// </example>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = false)]
    [MetadataAttribute]
    public class WordDictionaryMetadataAttribute : InheritedExportAttribute, IWordDictionaryMetadata
    {
        /// <summary>
        /// Gets the name of the culture for the dictionary.
        /// </summary>
        /// <value>The name of the culture.</value>
        public string CultureName { get; protected set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="WordDictionaryMetadataAttribute" /> class.
        /// </summary>
        /// <param name="cultureName">Name of the culture.</param>
        public WordDictionaryMetadataAttribute(string cultureName)
            : base(typeof(IWordDictionary))
        {
            // CultureName becomes the culture key in DocumentSpellChecker, which builds it with
            // new CultureInfo(CultureName), so an unknown name throws when dictionaries are
            // loaded.
            CultureName = cultureName;
        }
    }
}
