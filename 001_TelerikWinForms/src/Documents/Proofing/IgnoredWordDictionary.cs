using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// The words the user chose to ignore while spell checking (case-sensitive); raises
    /// CollectionChanged on every change so the document is checked again.
    /// </summary>
    public class IgnoredWordDictionary : IIgnoredWordDictionary, IEnumerable<string>
    {
        private readonly HashSet<string> words = new HashSet<string>(StringComparer.Ordinal);

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        public void AddWord(string word)
        {
            if (!string.IsNullOrEmpty(word) && this.words.Add(word))
            {
                this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, word));
            }
        }

        public bool RemoveWord(string word)
        {
            if (word == null || !this.words.Remove(word))
            {
                return false;
            }

            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, word));
            return true;
        }

        public bool ContainsWord(string word)
        {
            return word != null && this.words.Contains(word);
        }

        public void Clear()
        {
            if (this.words.Count == 0)
            {
                return;
            }

            this.words.Clear();
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        public IEnumerator<string> GetEnumerator()
        {
            return this.words.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            NotifyCollectionChangedEventHandler handler = this.CollectionChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }
    }
}
