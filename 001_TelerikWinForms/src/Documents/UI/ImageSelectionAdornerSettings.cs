/*
 * Holds the rotate, drag and resize switches for the image selection adorner, all true by default.
 * It raises ImageSelectionAdornerShowing with event args that carry those switches.
 */
using System;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// Lets a property grid expand this object into its three switches.
    /// </summary>
    [System.ComponentModel.TypeConverter(typeof(System.ComponentModel.ExpandableObjectConverter))]
    public class ImageSelectionAdornerSettings
    {
        public ImageSelectionAdornerSettings()
        {
            // Matches the DefaultValue(true) attributes, so designer serialization treats
            // untouched switches as defaults.
            this.CanRotate = true;
            this.CanDrag = true;
            this.CanResize = true;
        }

        public event EventHandler<ImageSelectionAdornerShowingEventArgs> ImageSelectionAdornerShowing;

        /// <summary>
        /// Internal, so only code in this assembly raises the event. It does nothing when no
        /// handler is attached.
        /// </summary>
        internal void OnImageSelectionAdornerShowing(ImageSelectionAdornerShowingEventArgs e)
        {
            if (this.ImageSelectionAdornerShowing != null)
                this.ImageSelectionAdornerShowing(this, e);
        }

        [System.ComponentModel.DefaultValue(true)]
        public bool CanRotate { get; set; }
        [System.ComponentModel.DefaultValue(true)]
        public bool CanDrag { get; set; }
        [System.ComponentModel.DefaultValue(true)]
        public bool CanResize { get; set; }
    }   

    /// <summary>
    /// The values start as constructor arguments, and each property has a public setter, so a
    /// handler can change them.
    /// </summary>
    public class ImageSelectionAdornerShowingEventArgs : EventArgs
    {
        public ImageSelectionAdornerShowingEventArgs(bool canRotate, bool canDrag, bool canResize)
        {
            this.CanRotate = canRotate;
            this.CanDrag = canDrag;
            this.CanResize = canResize;
        }

        public bool CanRotate { get; set; }

        public bool CanDrag { get; set; }

        public bool CanResize { get; set; }
    }
}
