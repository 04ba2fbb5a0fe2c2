/*
 * Hosts a span formatting editor and relays its change notifications to StyleDefinitionChanged
 * subscribers. SetCurrentStyleDefinition stores a style and hands it to that editor with
 * forwarding muted, so changes raised while the editor loads the style are not reported back.
 * Forwarding is enabled only once that method has completed at least once.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    [ToolboxItem(false)]
    public partial class CharacterProperties : UserControl
    {
        /// <summary>
        /// Starts false, so notifications from the span editor are dropped until
        /// SetCurrentStyleDefinition has completed once.
        /// </summary>
        private bool notSuspendStyleDefinitionChanged;
        private StyleDefinition styleDefinition;
        public EventHandler StyleDefinitionChanged;

        public CharacterProperties()
        {
            this.InitializeComponent();
            this.spanProperties1.StyleDefinitionChanged += new EventHandler(SpanPropertiesStyleDefinitionChanged);
        }

        public StyleDefinition StyleDefinition
        {
            get { return this.styleDefinition; }
            // Only stores the value; unlike SetCurrentStyleDefinition, it does not pass the style
            // to the span editor.
            set { this.styleDefinition = value; }
        }

        public Documents.UI.Extensibility.StyleFormattingPropertiesDialogContext Context { get; private set; }

        public void SetCurrentStyleDefinition(StyleDefinition styleDefinition)
        {
            // Mutes forwarding while the span editor is loaded, so its own change events are not
            // re-raised as user edits.
            this.notSuspendStyleDefinitionChanged = false;
            this.styleDefinition = styleDefinition;
            this.spanProperties1.SetCurrentStyleDefinition(styleDefinition);
            this.notSuspendStyleDefinitionChanged = true;
        }

        private void OnStyleDefinitionChanged()
        {
            if (this.notSuspendStyleDefinitionChanged && this.StyleDefinitionChanged != null)
            {
                this.StyleDefinitionChanged(this, EventArgs.Empty);
            }
        }

        private void SpanPropertiesStyleDefinitionChanged(object sender, EventArgs e)
        {
            this.OnStyleDefinitionChanged();
        }
    }
}
