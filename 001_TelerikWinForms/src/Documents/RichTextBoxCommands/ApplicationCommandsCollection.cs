/*
 * Holds an ordered list of routed UI commands and raises a collection-changed notification after
 * each add, each remove that finds its item, and each clear, so bound listeners can follow the
 * registered set. Enumeration hands out the inner list's own enumerator, so changing the
 * collection while it is being enumerated throws, as with any List.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Windows.Input;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ApplicationCommandsCollection : IEnumerable<RoutedUICommand>, INotifyCollectionChanged
    {
        #region Fields

        /// <summary>
        /// Backing store; order of registration is kept and duplicates are allowed.
        /// </summary>
        private readonly List<RoutedUICommand> registeredApplicationCommands;

        #endregion

        #region Constructor

        internal ApplicationCommandsCollection()
            : this(Enumerable.Empty<RoutedUICommand>())
        {
        }

        internal ApplicationCommandsCollection(IEnumerable<RoutedUICommand> commands)
        {
            // The sequence is copied into a new list, so later changes to the source sequence
            // don't reach this collection.
            this.registeredApplicationCommands = new List<RoutedUICommand>(commands);
        }

        #endregion

        #region Events

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        #endregion

        #region Methods

        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (this.CollectionChanged != null)
            {
                this.CollectionChanged(this, e);
            }
        }

        #endregion

        public void Add(RoutedUICommand applicationCommand)
        {
            // No duplicate check: the same command can be added twice, and each add raises its own
            // notification.
            this.registeredApplicationCommands.Add(applicationCommand);
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, applicationCommand));
        }

        public bool Remove(RoutedUICommand applicationCommand)
        {
            // An event is raised only when the list removed something; a missing command returns
            // false silently. List.Remove drops only the first match, so one copy of a duplicate
            // stays.
            if (this.registeredApplicationCommands.Remove(applicationCommand))
            {
                OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, applicationCommand));

                return true;
            }

            return false;
        }

        public void Clear()
        {
            this.registeredApplicationCommands.Clear();
            // Reset is raised even when the list was already empty.
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        public bool Contains(RoutedUICommand applicationCommand)
        {
            return this.registeredApplicationCommands.Contains(applicationCommand);
        }

        #region IEnumerable<RoutedUICommand> Members

        public IEnumerator<RoutedUICommand> GetEnumerator()
        {
            return this.registeredApplicationCommands.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.registeredApplicationCommands.GetEnumerator();
        }

        #endregion
    }
}
