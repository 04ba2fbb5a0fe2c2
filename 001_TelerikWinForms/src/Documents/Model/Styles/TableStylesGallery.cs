/*
 * Sorts table styles into gallery groups, each with a localized header, a priority and the
 * built-in style versions it applies to. TableStyleGroup defines both equality and ordering
 * through CompareTo, so groups can be sorted and compared by value. TableStyleGroups builds the
 * five shared group instances once, the first time the class is used. It also tells whether a
 * group applies to a given style version.
 */
using System;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Model.Styles
{
    internal class TableStyleGroup : IEquatable<TableStyleGroup>, IComparable<TableStyleGroup>
    {
        private readonly string groupName;
        private readonly int priority;
        private readonly BuiltInStylesVersion builtInStylesVersions;

        internal TableStyleGroup(string displayName, int priority, BuiltInStylesVersion builtInStylesVersions)
        {
            this.groupName = displayName;
            this.priority = priority;
            this.builtInStylesVersions = builtInStylesVersions;
        }

        internal string GroupName
        {
            get
            {
                return this.groupName;
            }
        }

        internal int Priority
        {
            get
            {
                return this.priority;
            }
        }

        internal BuiltInStylesVersion BuiltInStylesVersions
        {
            get
            {
                return this.builtInStylesVersions;
            }
        }

        /// <summary>
        /// The same instance, or two nulls, count as equal; exactly one null gives false; anything
        /// else compares by value. Casting to object keeps the null checks from calling this
        /// operator again.
        /// </summary>
        public static bool operator ==(TableStyleGroup x, TableStyleGroup y)
        {
            if (object.ReferenceEquals(x, y))
            {
                return true;
            }

            if ((object)x == null || (object)y == null)
            {
                return false;
            }

            return x.Equals(y);
        }
        public static bool operator !=(TableStyleGroup x, TableStyleGroup y)
        {
            return !(x == y);
        }

        public override int GetHashCode()
        {
            // Mixes the same three fields that CompareTo looks at, so equal groups produce
            // matching hash codes.
            return this.GroupName.GetHashCode() ^ this.Priority.GetHashCode() ^ this.BuiltInStylesVersions.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            TableStyleGroup other = obj as TableStyleGroup;
            return this.Equals(other);
        }

        public bool Equals(TableStyleGroup other)
        {
            // Equality rests on ordering: groups are equal only when priority, version flags and
            // name all compare as the same. CompareTo(null) returns -1, so Equals(null) is false.
            return this.CompareTo(other) == 0;
        }

        public int CompareTo(TableStyleGroup other)
        {
            if (other == null)
            {
                // A negative result means a null other sorts after this group.
                return -1;
            }

            if (this.Priority != other.Priority)
            {
                // Priority decides first. For example, plain (2) against list (4) yields -2, so
                // plain sorts before list.
                return this.Priority - other.Priority;
            }

            if (this.BuiltInStylesVersions != other.BuiltInStylesVersions)
            {
                // On a priority tie, the integer value of the combined version flags decides.
                return (int)this.BuiltInStylesVersions - (int)other.BuiltInStylesVersions;
            }

            // The name is the last tie-breaker, using the current culture's string ordering.
            return this.GroupName.CompareTo(other.GroupName);
        }
    }

    internal static class TableStyleGroups
    {
        private static readonly TableStyleGroup customTable;
        private static readonly TableStyleGroup plainTable;
        private static readonly TableStyleGroup listTable;
        private static readonly TableStyleGroup gridTable;
        private static readonly TableStyleGroup builtInOffice2010;

        static TableStyleGroups()
        {
            // Headers are read from LocalizationManager only here, once. Priorities 1 to 5 give
            // the CompareTo order custom, plain, grid, list, Office 2010. Custom and plain carry
            // both version flags, grid and list only Office2013, and the last group only
            // Office2010.
            customTable = new TableStyleGroup(LocalizationManager.GetString("Documents_TableStylesGallery_CustomTablesHeader"), 1, BuiltInStylesVersion.Office2010 | BuiltInStylesVersion.Office2013);
            plainTable = new TableStyleGroup(LocalizationManager.GetString("Documents_TableStylesGallery_PlainTablesHeader"), 2, BuiltInStylesVersion.Office2010 | BuiltInStylesVersion.Office2013);
            gridTable = new TableStyleGroup(LocalizationManager.GetString("Documents_TableStylesGallery_GridTablesHeader"), 3, BuiltInStylesVersion.Office2013);
            listTable = new TableStyleGroup(LocalizationManager.GetString("Documents_TableStylesGallery_ListTablesHeader"), 4, BuiltInStylesVersion.Office2013);
            builtInOffice2010 = new TableStyleGroup(LocalizationManager.GetString("Documents_TableStylesGallery_BuiltInOffice2010TablesHeader"), 5, BuiltInStylesVersion.Office2010);
        }

        public static TableStyleGroup CustomTable
        {
            get
            {
                return customTable;
            }
        }

        public static TableStyleGroup PlainTable
        {
            get
            {
                return plainTable;
            }
        }

        public static TableStyleGroup ListTable
        {
            get
            {
                return listTable;
            }
        }

        public static TableStyleGroup GridTable
        {
            get
            {
                return gridTable;
            }
        }

        public static TableStyleGroup BuiltInOffice2010
        {
            get
            {
                return builtInOffice2010;
            }
        }

        public static bool TableStyleGroupBelongsToBuiltInStylesVersion(TableStyleGroup group, BuiltInStylesVersion builtInStylesVersion)
        {
            // HasFlag is true when every bit of builtInStylesVersion is also set in the group's
            // flags. PlainTable with Office2013 gives true, while GridTable with Office2010 gives
            // false. A null group throws NullReferenceException.
            return group.BuiltInStylesVersions.HasFlag(builtInStylesVersion);
        }
    }
}
