/*
 * Stores recorded changes as a stack of groups, each keyed by an undo group level and a group id,
 * with each group's changes kept on their own stack.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.History
{
	class DocumentChangesCollection
	{
		class DocumentChangeStackItem
		{
			public int Level { get; set; }

			public System.Guid LevelId { get; set; }

			public Stack<DocumentChange> Changes { get; set; }

			public DocumentChangeStackItem(int level, System.Guid levelId)
			{
				this.Level = level;
				this.LevelId = levelId;
				this.Changes = new Stack<DocumentChange>();
			}
		}

		private readonly Stack<DocumentChangeStackItem> cahngesLevels;

		public bool IsEmpty
		{
			get { return this.cahngesLevels.Count == 0; }
		}

		public DocumentChangesCollection()
		{
			this.cahngesLevels = new Stack<DocumentChangeStackItem>();
		}

		/// <summary>
		/// Consecutive adds with the same level and id share the top group; any difference opens a
		/// new group, even if an older group has that key.
		/// </summary>
		public void Add(int undoGroupLevel, Guid groupId, DocumentChange change)
		{
			if (this.IsEmpty || this.cahngesLevels.Peek().Level != undoGroupLevel || this.cahngesLevels.Peek().LevelId != groupId)
			{
				this.cahngesLevels.Push(new DocumentChangeStackItem(undoGroupLevel, groupId));
			}

			this.cahngesLevels.Peek().Changes.Push(change);
		}

		/// <summary>
		/// Pops each top group deeper than the given level, or at that level with the same id,
		/// stopping at the first other group. Groups A then B holding a1, a2, b1 pop as b1, a2, a1,
		/// so reversing returns a1, a2, b1, oldest first.
		/// </summary>
		public IEnumerable<DocumentChange> PopChangesFromUndoGroupLevel(int undoGroupLevel, Guid levelId)
		{
			List<DocumentChange> changes = new List<DocumentChange>();

			while (!this.IsEmpty && (this.cahngesLevels.Peek().Level > undoGroupLevel || this.cahngesLevels.Peek().Level == undoGroupLevel && this.cahngesLevels.Peek().LevelId == levelId))
			{
				changes.AddRange(this.cahngesLevels.Pop().Changes);
			}

			changes.Reverse();

			return changes;
		}
	}
}
