/*
 * Holds a child RadDocument as Body and raises BodyChanging and BodyChanged around each real
 * replacement; assigning the same document does nothing.
 */
using System;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public abstract class ChildDocumentContainer
    {
        private RadDocument body;

        public virtual RadDocument Body
        {
            get
            {
                return this.body;
            }
            set
            {
                if (this.body != value)
                {
                    this.OnBodyChanging();
                    this.body = value;
                    this.OnBodyChanged();
                }
            }
        }

        public event EventHandler BodyChanging;

        protected virtual void OnBodyChanging()
        {
            // The outgoing body is detached from its main document before listeners hear of the
            // change; a null body is skipped.
            if (this.Body != null)
            {
                this.Body.MainDocument = null;
            }

            if (this.BodyChanging != null)
            {
                this.BodyChanging(this, EventArgs.Empty);
            }
        }

        public event EventHandler BodyChanged;

        protected virtual void OnBodyChanged()
        {
            if (this.BodyChanged != null)
            {
                this.BodyChanged(this, EventArgs.Empty);
            }
        }
    }
}
