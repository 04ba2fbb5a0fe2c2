using System;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// Performs a combination of Begin and End commands.
    /// Takes care of the situations when EndUpdate is unnecessarily invoked.
    /// </summary>
    internal class BeginEndCounter
    {
        private int beginUpdateCount;

        public bool IsUpdateInProgress
        {
            get
            {
                return this.beginUpdateCount > 0;
            }
        }

        public int BeginUpdateCounter
        {
            get
            {
                return this.beginUpdateCount;
            }
        }

        public BeginEndCounter()
        {            
        }
        
        public virtual void BeginUpdate()
        {
            this.beginUpdateCount += 1;
        }

        public virtual void EndUpdate()
        {
            // An unmatched EndUpdate throws and leaves the count unchanged, so the count never
            // goes negative.
            if (this.beginUpdateCount == 0)
            {
                throw new InvalidOperationException("There is no active update to end.");
            }
            beginUpdateCount -= 1;
        }
    }
}
