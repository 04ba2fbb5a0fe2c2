using System;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// Performs a combination of Begin and End commands.
    /// Takes care of the situations when EndUpdate is unnecessarily invoked.
    /// Provides level unique level identifiers, that are set when the current update level is growing. <see cref="LevelId"/>
    /// </summary>
    internal class BeginEndCounterWithLevelIdentifiers : BeginEndCounter
    {
        readonly Stack<Guid> lvlIdentifiers;

        public Guid LevelId
        {
            get
            {
                // Guid.Empty when no update is active.
                return this.lvlIdentifiers.Count > 0 
                    ? this.lvlIdentifiers.Peek()
                    : Guid.Empty;
            }
        }

        public BeginEndCounterWithLevelIdentifiers()
            : base()
        {
            this.lvlIdentifiers = new Stack<Guid>();
        }
        
        public override void BeginUpdate()
        {
            // Each level gets a fresh id, so a nested level differs from its outer one. After
            // EndUpdate, the outer id is current again.
            this.lvlIdentifiers.Push(Guid.NewGuid());
            base.BeginUpdate();
        }

        public override void EndUpdate()
        {
            // The base call runs first so that an unmatched EndUpdate throws before Pop, keeping
            // the stack depth equal to the counter.
            base.EndUpdate();
            this.lvlIdentifiers.Pop();
        }
    }
}
