/*
 * Records document edits as undoable actions and replays them backwards or forwards on request.
 * Each DocumentChange passed to RecordDocumentChange is filed under the current undo-group nesting
 * level. When the outermost group closes, its changes are wrapped in a DocumentHistoryAction and
 * appended to the undo list, which also clears the redo stack. Undo moves the newest action onto
 * the redo stack and Redo moves it back, while a state flag makes RecordDocumentChange ignore the
 * changes that replaying produces. Depth caps both stacks, and internal events report recording,
 * undo, redo and clearing to listeners.
 */
namespace Telerik.WinForms.Documents.History
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Utils;

    public class DocumentHistory
    {
        /// <summary>
        /// Initial value of Depth: the undo list keeps at most this many actions, and the redo
        /// stack stops accepting actions once it holds this many.
        /// </summary>
        public const int DefaultDepth = 1000;

        readonly RadDocument document;
        int depth;
        bool isEnabled;
        /// <summary>
        /// Defaults to Listening. Undo, Redo and a cancelled group switch it temporarily, so that
        /// changes produced by replaying are not recorded again.
        /// </summary>
        HistoryState state;

        /// <summary>
        /// Tracks nested BeginUndoGroup/EndUndoGroup calls. Its counter and level id tag each
        /// recorded change, so that closing a level can pop the changes filed under that level.
        /// </summary>
        readonly BeginEndCounterWithLevelIdentifiers undoGroupCounter;
        readonly DocumentChangesCollection changes;
        /// <summary>
        /// A linked list because the newest action is taken from the end while EnsureUndoStackDepth
        /// trims the oldest from the front.
        /// </summary>
        readonly LinkedList<DocumentHistoryAction> undoStack;
        readonly Stack<DocumentHistoryAction> redoStack;
        /// <summary>
        /// Set through the internal CanUndo setter. When false, Undo reports nothing to undo even
        /// with actions present, but new actions are still recorded.
        /// </summary>
        bool canUndo = true;

        public DocumentHistory(RadDocument document)
        {
            Guard.ThrowExceptionIfNull(document, "document");

            this.document = document;
            this.isEnabled = true;
            this.depth = DefaultDepth;
            this.undoStack = new LinkedList<DocumentHistoryAction>();
            this.redoStack = new Stack<DocumentHistoryAction>();
            this.changes = new DocumentChangesCollection();
            this.undoGroupCounter = new BeginEndCounterWithLevelIdentifiers();
        }

        public bool CanUndo 
        {
            get
            {
                return this.undoStack.Count > 0 && this.canUndo;
            }
            internal set
            {
                this.canUndo = value;
            }
        }

        public bool CanRedo
        {
            get
            {
                return this.redoStack.Count > 0;
            }
        }

        public int Depth
        {
            get
            {
                return this.depth;
            }

            set
            {
                // Values below 1 throw. A real change trims the oldest undo actions down to the
                // new depth and drops every redo action; e.g. lowering from 1000 to 10 with 25
                // undo actions removes the 15 oldest.
                Guard.ThrowExceptionIfLessThan(1, value, "History depth should be a positive number");

                if (this.depth != value)
                {
                    this.depth = value;
                    this.OnDepthChanged();
                }
            }
        }

        public bool IsInUndoGroup
        {
            get
            {
                return this.undoGroupCounter.IsUpdateInProgress;
            }
        }

        public bool IsEnabled
        {
            get
            {
                return this.isEnabled;
            }

            set
            {
                // Toggling is refused inside a group: BeginUndoGroup and EndUndoGroup both return
                // early while disabled, so switching midway would leave the group counter
                // unbalanced.
                Guard.ThrowExceptionIfTrue(this.IsInUndoGroup, "IsInUndoGroup");

                if (this.isEnabled != value)
                {
                    this.isEnabled = value;
                    this.OnIsEnabledChanged();
                }
            }
        }

        /// <summary>
        /// When true, EndUndoGroup skips calling Merge and appends the new action.
        /// </summary>
        internal bool IsActionMergeSuspended
        {
            get;
            set;
        }

        void OnDepthChanged()
        {
            this.EnsureUndoStackDepth();
            this.ClearRedoStack();
        }

        void OnIsEnabledChanged()
        {
            // Disabling keeps the undo actions but discards redo actions; re-enabling brings
            // nothing back.
            if (!this.isEnabled)
            {
                this.ClearRedoStack();
            }
        }

        public void BeginUndoGroup()
        {
            if (!this.IsEnabled)
            {
                return;
            }

            // ActionRecording fires only when the outermost group opens, not for nested levels.
            if (!this.IsInUndoGroup)
            {
                this.OnActionRecording();
            }
            this.undoGroupCounter.BeginUpdate();
        }

        public void EndUndoGroup(string actionDisplayText)
        {
            this.EndUndoGroup(false, actionDisplayText);
        }

        public void CancelUndoGroup()
        {
            this.EndUndoGroup(true, string.Empty);
        }

        void EndUndoGroup(bool isCanceled, string actionDisplayText)
        {
            if (!this.IsEnabled)
            {
                return;
            }

            // The counter and level id are read before EndUpdate because they identify the level
            // being closed, and its changes are popped by these two values.
            int beginUpdateCounter = this.undoGroupCounter.BeginUpdateCounter;
            Guid levelId = this.undoGroupCounter.LevelId;
            this.undoGroupCounter.EndUpdate();

            // A group that recorded nothing produces no action and leaves the redo stack intact.
            if (this.changes.IsEmpty)
            {
                return;
            }

            // Cancelling pops this level's changes and undoes them at once without putting
            // anything on either stack. The InCancelUndoGroup state keeps the reversal from being
            // recorded as new changes.
            if (isCanceled)
            {
                IEnumerable<DocumentChange> undoGroupChanges = this.changes.PopChangesFromUndoGroupLevel(beginUpdateCounter, levelId);
                DocumentHistoryAction action = new DocumentHistoryAction(this.document, undoGroupChanges, actionDisplayText);
                this.state = HistoryState.InCancelUndoGroup;
                action.Undo();
                this.state = HistoryState.Listening;
                return;
            }

            // Closing an inner level only returns, so its changes stay in the collection until a
            // later close.
            if (this.IsInUndoGroup)
            {
                return;
            }
            
            {            
                // Reached only when the outermost level has closed; its changes become one action.
                IEnumerable<DocumentChange> undoGroupChanges = this.changes.PopChangesFromUndoGroupLevel(beginUpdateCounter, levelId);

                DocumentHistoryAction historyAction = new DocumentHistoryAction(document, undoGroupChanges, actionDisplayText);

                DocumentHistoryAction lastStackAction = null;
                if (this.undoStack.Count > 0)
                {
                    lastStackAction = this.undoStack.Last();
                }

                // With merging suspended or an empty undo list, the action is appended. Otherwise
                // Merge on the last action decides, and an action that Merge accepts is not
                // appended.
                var isMerged = !this.IsActionMergeSuspended && lastStackAction != null && lastStackAction.Merge(historyAction);
                if (!isMerged)
                {
                    this.undoStack.AddLast(historyAction);
                    // Appending can exceed Depth by one, so the oldest action is dropped from the
                    // front.
                    this.EnsureUndoStackDepth();
                }

                // Any newly recorded action makes the existing redo history unusable, so it is
                // discarded.
                this.redoStack.Clear();

                this.OnActionRecorded(historyAction, isMerged);
            }
        }
        /// <summary>
        /// Returns false when the change is not recorded: history disabled, a replay or cancel in
        /// progress, or the undo list above Depth. A change reported outside any group is wrapped
        /// in its own one-change group, so it becomes a separate undo action at once.
        /// </summary>
        internal bool RecordDocumentChange(DocumentChange change)
        {
            if (!this.IsEnabled)
            {
                return false;
            }

            if (this.state != HistoryState.Listening)
            {
                return false;
            }

            if (this.undoStack.Count > this.depth)
            {
                return false;
            }
            
            var isInUndoGroup = this.IsInUndoGroup;
            if (!isInUndoGroup)
            {
                this.BeginUndoGroup();
            }
            
            // The finally closes the temporary group even if adding throws, keeping the group
            // counter balanced.
            try
            {
                this.changes.Add(this.undoGroupCounter.BeginUpdateCounter, this.undoGroupCounter.LevelId, change);
            }
            finally
            {
                if (!isInUndoGroup)
                {
                    this.EndUndoGroup(string.Empty);
                }
            }

            return true;
        }

        public bool Undo()
        {
            // Throws inside an open group because the pending changes have not yet become an
            // action.
            if (this.IsInUndoGroup)
            {
                throw new InvalidOperationException("Cannot Undo while in begin undo group.");
            }

            if (!this.CanUndo)
            {
                return false;
            }

            // The state is set before replay so that changes raised by the undone edits are
            // ignored by RecordDocumentChange, and it is reset afterwards.
            this.state = HistoryState.InUndo;
            var historyAction = this.undoStack.Last();
            // UndoExecuting fires before the replay; UndoExecuted fires only when UndoCore put the
            // action on the redo stack.
            this.OnUndoExecuting(historyAction);
            var result = this.UndoCore();
            if (result)
            {
                this.OnUndoExecuted(historyAction);
            }
            this.state = HistoryState.Listening;

            return result;
        }

        public bool Redo()
        {
            if (this.IsInUndoGroup)
            {
                throw new InvalidOperationException("Cannot Redo while in begin undo group.");
            }

            if (!this.CanRedo)
            {
                return false;
            }

            this.state = HistoryState.InRedo;
            // Peeks here so the action stays on the redo stack while RedoExecuting runs; RedoCore
            // pops it.
            var historyAction = this.redoStack.Peek();
            this.OnRedoExecuting(historyAction);
            var result = this.RedoCore();
            if (result)
            {
                this.OnRedoExecuted(historyAction);
            }
            this.state = HistoryState.Listening;

            return result;
        }

        bool UndoCore()
        {
            var historyAction = this.undoStack.Last();
            this.undoStack.RemoveLast();
            historyAction.Undo();
            // The action is removed and undone before this check. If the redo stack already holds
            // Depth actions, the action is kept on neither stack and false is returned.
            if (this.redoStack.Count >= this.depth)
            {
                return false;
            }
            this.redoStack.Push(historyAction);
            return true;
        }

        bool RedoCore()
        {
            var historyAction = this.redoStack.Pop();
            historyAction.Redo();
            // As in UndoCore: the action is popped and redone first, and with Depth actions
            // already on the undo list it is kept on neither stack.
            if (this.undoStack.Count >= this.depth)
            {
                return false;
            }
            this.undoStack.AddLast(historyAction);
            return true;
        }

        internal void ClearRedoStack()
        {
            this.redoStack.Clear();
        }

        /// <summary>
        /// Throws inside an open group, because the pending group's changes would still become an
        /// action after the stacks were cleared.
        /// </summary>
        public void Clear()
        {
            if (this.IsInUndoGroup)
            {
                throw new InvalidOperationException("Clear Undo while in begin undo group");
            }

            this.OnClearing();
            this.undoStack.Clear();
            this.redoStack.Clear();
            this.OnCleared();
        }

        private void EnsureUndoStackDepth()
        {
            while (this.undoStack.Count > this.depth)
            {
                this.undoStack.RemoveFirst();
            }
        }

        /// <summary>
        /// Walks the undo list from newest to oldest, so index 0 is the action Undo would replay
        /// next. Stops once numberOfCommands entries are collected; e.g. 3 with five actions gives
        /// indexes 0, 1 and 2. With zero or less, the newest action is still added before the
        /// check, and an empty list gives an empty result.
        /// </summary>
        public List<MultipleUndoPoint> GetLastUndoCommands(int numberOfCommands)
        {
            List<MultipleUndoPoint> undoCommands = new List<MultipleUndoPoint>();
            int index = 0;
            foreach (var undoPoint in this.undoStack.Reverse())
            {
                MultipleUndoPoint undoCommand = new MultipleUndoPoint(undoPoint.DisplayText, index);
                undoCommands.Add(undoCommand);

                if (undoCommands.Count >= numberOfCommands)
                {
                    break;
                }

                index++;
            }

            return undoCommands;
        }

        #region Events

        /// <summary>
        /// Raised by BeginUndoGroup when the outermost group opens, before any change of that group
        /// is filed.
        /// </summary>
        internal event EventHandler ActionRecording;
        internal virtual void OnActionRecording()
        {
            if (this.ActionRecording != null)
            {
                this.ActionRecording(this, EventArgs.Empty);
            }
        }

        internal event EventHandler<DocumentHistoryRecordExecutedEventArgs> ActionRecorded;
        internal virtual void OnActionRecorded(DocumentHistoryAction historyAction, bool isMerged)
        {
            if (this.ActionRecorded != null)
            {
                var eventArgs = new DocumentHistoryRecordExecutedEventArgs(historyAction, isMerged);
                this.ActionRecorded(this, eventArgs);
            }
        }

        internal event EventHandler<DocumentHistoryEventArgs> UndoExecuting;
        internal virtual void OnUndoExecuting(DocumentHistoryAction historyAction)
        {
            if (this.UndoExecuting != null)
            {
                var eventArgs = new DocumentHistoryEventArgs(historyAction);
                this.UndoExecuting(this, eventArgs);
            }
        }

        internal event EventHandler<DocumentHistoryEventArgs> UndoExecuted;
        internal virtual void OnUndoExecuted(DocumentHistoryAction historyAction)
        {
            if (this.UndoExecuted != null)
            {
                var eventArgs = new DocumentHistoryEventArgs(historyAction);
                this.UndoExecuted(this, eventArgs);
            }
        }

        internal event EventHandler<DocumentHistoryEventArgs> RedoExecuting;
        internal virtual void OnRedoExecuting(DocumentHistoryAction historyAction)
        {
            if (this.RedoExecuting != null)
            {
                var eventArgs = new DocumentHistoryEventArgs(historyAction);
                this.RedoExecuting(this, eventArgs);
            }
        }

        internal event EventHandler<DocumentHistoryEventArgs> RedoExecuted;
        internal virtual void OnRedoExecuted(DocumentHistoryAction historyAction)
        {
            if (this.RedoExecuted != null)
            {
                var eventArgs = new DocumentHistoryEventArgs(historyAction);
                this.RedoExecuted(this, eventArgs);
            }
        }

        internal event EventHandler Clearing;
        internal virtual void OnClearing()
        {
            if (this.Clearing != null)
            {
                this.Clearing(this, EventArgs.Empty);
            }
        }

        internal event EventHandler Cleared;
        internal virtual void OnCleared()
        {
            if (this.Cleared != null)
            {
                this.Cleared(this, EventArgs.Empty);
            }
        }

        internal event EventHandler ActionChanged;
        internal void OnActionChanged()
        {
            if (this.ActionChanged != null)
            {
                this.ActionChanged(this, EventArgs.Empty);
            }
        }
        #endregion

        /// <summary>
        /// Listening is the only state in which RecordDocumentChange accepts changes.
        /// </summary>
        enum HistoryState
        {
            Listening,
            InUndo,
            InRedo,
            InCancelUndoGroup
        }
    }

    /// <summary>
    /// One undo step: the changes of a closed group, plus the document's suspension flags as they
    /// were when the action was built. Those flags are reapplied around each replay.
    /// </summary>
    class DocumentHistoryAction
    {
        readonly List<DocumentChange> changes;
        readonly DocumentState savedState;
        readonly RadDocument document;


        public DocumentHistoryAction(RadDocument document, IEnumerable<DocumentChange> changes, string displayText)
        {
            // Copies the sequence into a new list, so the action keeps the changes it was given
            // even after the collection pops further ones.
            this.changes = new List<DocumentChange>(changes);
            this.DisplayText = displayText;
            this.document = document;

            // Captured when the action is constructed, i.e. when EndUndoGroup closes the group,
            // not when the first change happened.
            this.savedState = new DocumentState(this.document);
        }

        public string DisplayText
        {
            get;
            protected set;
        }

        public IEnumerable<DocumentChange> Changes
        {
            get
            {
                return this.changes;
            }
        }

        /// <summary>
        /// Snapshot of the three document flags that PrepareDocument compares against.
        /// </summary>
        class DocumentState
        {
            public DocumentState(RadDocument doc)
            {
                this.IsLayoutSuspended = doc.IsLayoutSuspended;
                this.IsStructureChangeInProgress = doc.StructureChangeInProgress;
                this.IsPaginationSuspended = doc.IsPaginationSuspended;
            }

            public bool IsLayoutSuspended
            {
                get;
                private set;
            }

            public bool IsStructureChangeInProgress
            {
                get;
                private set;
            }

            public bool IsPaginationSuspended
            {
                get;
                private set;
            }
        }

        /// <summary>
        /// Records which flags PrepareDocument turned on itself. RestoreDocument turns off only
        /// those and leaves flags that were already set alone.
        /// </summary>
        class DocumentStateChanges
        {
            public bool LayoutSuspended
            {
                get;
                set;
            }

            public bool StructureChangeBeginned
            {
                get;
                set;
            }

            public bool PaginationSuspended
            {
                get;
                set;
            }
        }

        internal bool Undo()
        {
            bool result = true;

            // An action with no changes skips preparation and the command scope entirely.
            var firstChange = this.Changes.FirstOrDefault();
            if (firstChange != null)
            {
                var documentStateChanges = this.PrepareDocument();

                // A single command execution scope wraps all the changes, and it is disposed
                // before the flags are restored.
                using (CommandExecutionScope scope = new CommandExecutionScope(this.document))
                {
                    // Changes are undone newest first, so each one meets the document as it was
                    // just after that change was applied.
                    foreach (var change in this.Changes.Reverse())
                    {
                        result |= change.Undo();
                    }
                }

                this.RestoreDocument(documentStateChanges);
            }

            return result;
        }

        internal bool Redo()
        {
            bool result = true;

            var firstChange = this.Changes.FirstOrDefault();
            if (firstChange != null)
            {
                var documentStateChanges = this.PrepareDocument();

                using (CommandExecutionScope scope = new CommandExecutionScope(this.document))
                {
                    // Redo replays the changes in recording order, the reverse of Undo.
                    foreach (var change in this.Changes)
                    {
                        result |= change.Redo();
                    }
                }

                this.RestoreDocument(documentStateChanges);
            }

            return result;
        }

        /// <summary>
        /// Turns on each flag that was set at capture time but is off now. E.g. layout suspended at
        /// capture but not now leads to BeginUpdate, so the replay runs under the same conditions
        /// as the edit did.
        /// </summary>
        DocumentStateChanges PrepareDocument()
        {
            var changes = new DocumentStateChanges();

            if (this.savedState.IsLayoutSuspended && !this.document.IsLayoutSuspended)
            {
                this.document.BeginUpdate();
                changes.LayoutSuspended = true;
            }

            if (this.savedState.IsStructureChangeInProgress && !this.document.StructureChangeInProgress)
            {
                this.document.BeginStructureChange();
                changes.StructureChangeBeginned = true;
            }

            if (this.savedState.IsPaginationSuspended && !this.document.IsPaginationSuspended)
            {
                this.document.IsPaginationSuspended = true;
                changes.PaginationSuspended = true;
            }

            return changes;
        }

        /// <summary>
        /// Reverses PrepareDocument in the opposite order: pagination first, then the structure
        /// change, then the layout update.
        /// </summary>
        void RestoreDocument(DocumentStateChanges changes)
        {
            if (changes.PaginationSuspended)
            {
                this.document.IsPaginationSuspended = false;
            }

            if (changes.StructureChangeBeginned)
            {
                this.document.EndStructureChange(false);
            }

            if (changes.LayoutSuspended)
            {
                this.document.EndUpdate();
            }
        }

        internal bool Merge(DocumentHistoryAction action)
        {
            return false;
        }
    }

    /// <summary>
    /// Carries the action an undo or redo event is about; a null action is rejected.
    /// </summary>
    class DocumentHistoryEventArgs : EventArgs
    {
        public DocumentHistoryEventArgs(DocumentHistoryAction historyAction)
        {
            Guard.ThrowExceptionIfNull(historyAction, "historyAction");

            this.HistoryAction = historyAction;
        }

        public DocumentHistoryAction HistoryAction
        {
            get;
            private set;
        }
    }

    /// <summary>
    /// Adds whether the recorded action was merged into the previous one instead of appended.
    /// </summary>
    class DocumentHistoryRecordExecutedEventArgs : DocumentHistoryEventArgs
    {
        public DocumentHistoryRecordExecutedEventArgs(DocumentHistoryAction historyAction, bool isMerged)
            : base(historyAction)
        {
            this.IsMerged = isMerged;
        }

        public bool IsMerged
        {
            get;
            private set;
        }
    }
}
