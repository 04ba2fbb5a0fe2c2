/*
 * Hands out unique integer IDs for list styles and for document lists. Each kind has its own
 * counter, set of used IDs and lock, so the two sequences never block each other. The GetNext
 * methods advance past any ID already taken, the Verify methods reserve an ID chosen by the
 * caller, and the Remove methods free one.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Lists
{
    class ListIdGenerator
    {
        int lastListStyleID;
        HashSet<int> usedListStyleIds;

        int lastDocumentListID;
        HashSet<int> usedDocumentListIds;

        readonly object lockListStyleObject = new object();
        readonly object lockDocumentListObject = new object();

        public ListIdGenerator()
        {
            this.lastListStyleID = 0;
            this.usedListStyleIds = new HashSet<int>();

            // The document list counter starts at 1, so the first document list ID handed out is
            // 2, while the first list style ID is 1.
            this.lastDocumentListID = 1;
            this.usedDocumentListIds = new HashSet<int>();
        }

        /// <summary>
        /// Resets both sequences to their starting counters and forgets every reserved ID.
        /// </summary>
        internal void Clear()
        {
            this.usedListStyleIds = new HashSet<int>();
            this.usedDocumentListIds = new HashSet<int>();

            this.lastListStyleID = 0;
            this.lastDocumentListID = 1;
        }

        public int GetNextListStyleID()
        {
            lock (lockListStyleObject)
            {
                lastListStyleID += 1;
                // Skips IDs already reserved through VerifyListStyleID: with 1 and 2 verified, a
                // fresh generator returns 3.
                while (usedListStyleIds.Contains(lastListStyleID))
                {
                    lastListStyleID += 1;
                }

                usedListStyleIds.Add(lastListStyleID);
                return lastListStyleID;
            }
        }

        /// <summary>
        /// Reserves the caller's ID without moving the counter. A duplicate throws
        /// ArgumentException rather than being shared.
        /// </summary>
        public int VerifyListStyleID(int id)
        {
            lock (lockListStyleObject)
            {
                if (usedListStyleIds.Contains(id))
                {
                    throw new ArgumentException("ListStyle ID already used");
                }

                usedListStyleIds.Add(id);
                return id;
            }
        }

        /// <summary>
        /// Freeing an ID does not rewind the counter, so GetNext never hands out a removed ID that
        /// lies below it.
        /// </summary>
        public void RemoveListStyleId(int id)
        {
            lock (lockListStyleObject)
            {
                usedListStyleIds.Remove(id);
            }
        }

        public int GetNextDocumentListID()
        {
            lock (lockDocumentListObject)
            {
                lastDocumentListID += 1;
                while (usedDocumentListIds.Contains(lastDocumentListID))
                {
                    lastDocumentListID += 1;
                }

                usedDocumentListIds.Add(lastDocumentListID);
                return lastDocumentListID;
            }
        }

        public int VerifyDocumentListID(int id)
        {
            lock (lockDocumentListObject)
            {
                if (usedDocumentListIds.Contains(id))
                {
                    throw new ArgumentException("ListStyle ID already used");
                }

                usedDocumentListIds.Add(id);
                return id;
            }
        }

        public void RemoveDocumentListId(int id)
        {
            lock (lockDocumentListObject)
            {
                usedDocumentListIds.Remove(id);
            }
        }
    }
}
