using System.Runtime.CompilerServices;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The automation id of the editor's elements (layers, presenters), by which UI tests and
    /// accessibility tools find them.
    /// </summary>
    public static class AutomationProperties
    {
        private static readonly ConditionalWeakTable<object, string> AutomationIds = new ConditionalWeakTable<object, string>();

        public static void SetAutomationId(object element, string value)
        {
            if (element == null)
            {
                return;
            }

            AutomationIds.Remove(element);
            if (value != null)
            {
                AutomationIds.Add(element, value);
            }
        }

        public static string GetAutomationId(object element)
        {
            string value;
            return element != null && AutomationIds.TryGetValue(element, out value) ? value : null;
        }
    }
}
