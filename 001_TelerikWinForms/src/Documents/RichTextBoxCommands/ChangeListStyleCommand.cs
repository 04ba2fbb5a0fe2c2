/*
 * Applies a list style through the editor. The style may be given as a ListStyle object, or as an
 * id given directly as a string or held in a FrameworkElement's Tag. An id is tried first against
 * the registered default styles and then, if numeric, against the styles already in use in the
 * document. ExecuteOverride passes on a copy of any non-null resolved style, so the editor gets
 * its own instance rather than the one held by the caller, the registry or the document. A
 * parameter that resolves to nothing leaves the lists unchanged.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeListStyleCommand : RichTextBoxCommandBase
    {

        private ListStyle lastValue;

        #region Events

        public event EventHandler<StylePropertyChangedEventArgs<ListStyle>> ListStyleChangedChanged;

        #endregion

        #region Constructor

        public ChangeListStyleCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        #endregion

        #region Execution

        protected override void ExecuteOverride(object parameter)
        {
            ListStyle listStyle;      
            
            
            if (this.TryGetListStyle(parameter, out listStyle))
            {
                if (listStyle != null)
                {
                    // The copy keeps the instance stored in DefaultListStyles or ListStylesInUse
                    // apart from the one the editor works with.
                    listStyle = new ListStyle(listStyle);
                }
                this.AssociatedRichTextBox.ChangeListStyle(listStyle);
            }
        }

        private bool TryGetListStyle(object commandParameter, out ListStyle listStyle)
        {


            listStyle = commandParameter as ListStyle;
            if (listStyle != null)
            {
                return true;
            }

            string id;
            if (commandParameter is string)
            {
                id = (string)commandParameter;
            }
            else if (commandParameter is FrameworkElement)
            {
                // The Tag is expected to hold the id as a string.
                id = (string)((FrameworkElement)commandParameter).Tag;
            }
            else
            {
                return false;
            }

            // Registered default styles are looked up by id first. Only when that fails and the id
            // parses as an integer, for example "3", is the document's ListStylesInUse searched
            // with key 3; a null id fails both steps.
            bool converted = id != null && DefaultListStyles.RegisteredStyles.TryGetValue(id, out listStyle);
            int lsid;
            if (!converted && int.TryParse(id, out lsid))
            {
                converted = this.AssociatedRichTextBox.Document.ListStylesInUse.TryGetValue(lsid, out listStyle);
            }

            return converted;
        }

        protected override void UpdateSpanStyle()
        {
            ListStyle currentListStyle = null;

            // The object casts force a reference comparison, bypassing any equality operator
            // ListStyle may define.
            if ((object)this.lastValue != (object)currentListStyle)
            {
                OnListStyleChangedChanged(new StylePropertyChangedEventArgs<ListStyle>(this.lastValue, currentListStyle));
                this.lastValue = currentListStyle;
            }
        }

        #region Event Construction Helpers

        protected virtual void OnListStyleChangedChanged(StylePropertyChangedEventArgs<ListStyle> e)
        {
            if (ListStyleChangedChanged != null)
            {
                this.ListStyleChangedChanged(this, e);
            }
        }

        #endregion

        #endregion
    }
}
