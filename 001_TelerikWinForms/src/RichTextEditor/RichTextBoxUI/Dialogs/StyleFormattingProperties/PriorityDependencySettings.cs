namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    /// <summary>
    /// Pairs border settings with a priority.
    /// </summary>
    public class PriorityDependencySettings
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PriorityDependencySettings"/> class.
        /// </summary>
        /// <param name="settings">The settings.</param>
        /// <param name="priority">The priority.</param>
        public PriorityDependencySettings(BorderTypePredefinedSettings settings, int priority)
        {
            // The settings reference and the priority are stored as given. The priority is not
            // checked for range or duplicates.
            this.Settings = settings;
            this.Priority = priority;
        }

        /// <summary>
        /// Gets or sets the settings.
        /// </summary>
        /// <value>The settings.</value>
        public BorderTypePredefinedSettings Settings { get; set; }

        /// <summary>
        /// Gets or sets the priority.
        /// </summary>
        /// <value>The priority.</value>
        public int Priority { get; set; }
    }
}
