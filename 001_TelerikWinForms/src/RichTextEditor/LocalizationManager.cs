using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// The editor's user interface texts by key (e.g. "Documents_SaveCommand_UnableToSaveFile"). Texts set with
    /// SetString win; otherwise the English text is spelt out from the key's last part
    /// ("UnableToSaveFile" gives "Unable to save file").
    /// </summary>
    public static class LocalizationManager
    {
        private static readonly Dictionary<string, string> strings = new Dictionary<string, string>();

        public static void SetString(string key, string value)
        {
            lock (strings)
            {
                strings[key] = value;
            }
        }

        public static string GetString(string key)
        {
            if (string.IsNullOrEmpty(key))
            {
                return string.Empty;
            }

            lock (strings)
            {
                string value;
                if (strings.TryGetValue(key, out value))
                {
                    return value;
                }
            }

            string name = key.Substring(key.LastIndexOf('_') + 1);
            StringBuilder text = new StringBuilder();
            for (int i = 0; i < name.Length; i++)
            {
                char c = name[i];
                bool wordStart = i > 0 && char.IsUpper(c) && (char.IsLower(name[i - 1]) || (i + 1 < name.Length && char.IsLower(name[i + 1])));
                if (wordStart)
                {
                    text.Append(' ');
                }

                text.Append(i == 0 ? c : (wordStart && i + 1 < name.Length && char.IsLower(name[i + 1]) ? char.ToLower(c, CultureInfo.InvariantCulture) : c));
            }

            return text.ToString();
        }
    }
}
