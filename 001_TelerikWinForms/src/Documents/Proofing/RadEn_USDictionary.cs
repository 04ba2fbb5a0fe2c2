/*
 * An English (United States) spelling dictionary whose word list is read from a .tdf file embedded
 * in this assembly. EnsureDictionaryLoadedOverride does the loading, and a shared instance is
 * created lazily on first access to Instance.
 */
using Telerik.WinControls.UI;
namespace Telerik.WinForms.Documents.Proofing
{
    [WordDictionaryMetadata("")]
    public class RadEn_USDictionary : RadDictionary
    {
        private static RadEn_USDictionary instance;
        public RadEn_USDictionary()
        {
        }
        public static RadEn_USDictionary Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new RadEn_USDictionary();
                }
                return instance;
            }
        }
        protected override void EnsureDictionaryLoadedOverride()
        {
            // The resource name is prefixed with RadRichTextEditor.DEFAULT_NAMESPACE. If no
            // resource matches, the stream is null and is passed to Load as is.
            string dictionaryResourceName = RadRichTextEditor.DEFAULT_NAMESPACE+ 
                ".Documents.WPF.Flow.Proofing.Dictionaries.En_US.en-US.tdf";
            System.IO.Stream resourceStream = typeof(RadEn_USDictionary).Assembly.GetManifestResourceStream(dictionaryResourceName);
            this.Load(resourceStream);
        }
    }
}
