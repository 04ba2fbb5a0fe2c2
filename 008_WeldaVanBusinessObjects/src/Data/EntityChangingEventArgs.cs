/*
 * Lets EntitySaving and EntityDeleting handlers cancel, optionally with a message.
 */
using System;

namespace WeldaVan.BusinessObjects.Data
{
    public class EntityChangingEventArgs : EventArgs
    {
        public string CancellationMessage { get; set; }
        public bool Cancel { get; set; }
    }
}
