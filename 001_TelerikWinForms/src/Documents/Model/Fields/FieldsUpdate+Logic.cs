/*
 * Decides the order in which fields are updated. A static table maps field types to a
 * FieldTypeUpdateInfo holding a priority and a pagination flag; it is seeded with defaults and
 * extended through RegisterFieldUpdateInfo. GetUpdateGroupChunks looks each field up in that
 * table, puts fields with equal info into one FieldsUpdateGroup and orders the groups. In paged
 * layout it then cuts them into chunks of consecutive groups sharing the same pagination need.
 * FieldTypeUpdateInfo compares by value, which lets different field types with identical settings
 * share a group.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model.Fields
{
    /// <summary>
    /// The fields of one group share one FieldTypeUpdateInfo; FieldStarts keeps the order in which
    /// they were met.
    /// </summary>
    internal class FieldsUpdateGroup
    {
        public FieldsUpdateGroup(FieldTypeUpdateInfo fieldTypeUpdateInfo)
        {
            this.FieldTypeUpdateInfo = fieldTypeUpdateInfo;
            this.FieldStarts = new List<FieldRangeStart>();
        }

        public List<FieldRangeStart> FieldStarts { get; private set; }

        public FieldTypeUpdateInfo FieldTypeUpdateInfo { get; private set; }
    }

    /// <summary>
    /// A run of groups in priority order. In paged layout all its groups share its NeedsPagination
    /// value; otherwise it is the single chunk, marked false.
    /// </summary>
    internal class FieldsUpdateGroupChunk
    {
        public List<FieldsUpdateGroup> Groups { get; private set; }

        public bool NeedsPagination { get; private set; }

        public FieldsUpdateGroupChunk(bool needsPagination)
        {
            this.NeedsPagination = needsPagination;
            this.Groups = new List<FieldsUpdateGroup>();
        }
    }

    public static class FieldsUpdateManager
    {
        private static readonly Type fieldType;
        private static readonly Dictionary<Type, FieldTypeUpdateInfo> fieldTypeToUpdateInfo;
        
        static FieldsUpdateManager()
        {
            fieldType = typeof(Field);
            fieldTypeToUpdateInfo = new Dictionary<Type, FieldTypeUpdateInfo>();
            Type tocFieldType = typeof(TableOfContentsField);           
            // With these defaults, the table of contents updates first and needs pagination,
            // page-related fields come after fields of any unregistered type (priority 0), and
            // ReferenceField updates last.
            RegisterFieldUpdateInfo(tocFieldType, new FieldTypeUpdateInfo() { Priority = 1000, NeedsPagination = true });
            
            Type pageRefFieldType = typeof(PageReferenceField);
            RegisterFieldUpdateInfo(pageRefFieldType, new FieldTypeUpdateInfo() { Priority = -900 });

            Type numPagesFieldType = typeof(NumPagesField);
            RegisterFieldUpdateInfo(numPagesFieldType, new FieldTypeUpdateInfo() { Priority = -900 });

            Type pageFieldType = typeof(PageField);
            RegisterFieldUpdateInfo(pageFieldType, new FieldTypeUpdateInfo() { Priority = -900 });

            Type referenceFieldType = typeof(ReferenceField);
            RegisterFieldUpdateInfo(referenceFieldType, new FieldTypeUpdateInfo() { Priority = -1000 });
        }
       
        [EditorBrowsable(EditorBrowsableState.Never)] 
        [Obsolete("Use RegisterFieldUpdateInfo method instead.")] 
        public static void RegisterFieldUpdatePriority(Type fieldType, int priority) 
        { 
            RegisterFieldUpdateInfo(fieldType, new FieldTypeUpdateInfo() { Priority = priority }); 
        } 

        /// <summary>
        /// Accepts Field or any type derived from it and throws ArgumentException otherwise;
        /// registering a type again replaces its earlier info.
        /// </summary>
        public static void RegisterFieldUpdateInfo(Type fieldType, FieldTypeUpdateInfo fieldTypeUpdateInfo)
        {
            if (!FieldsUpdateManager.fieldType.IsAssignableFrom(fieldType))
            {
                throw new ArgumentException("The type should be assignable from Field type.", "fieldType");
            }
            fieldTypeToUpdateInfo[fieldType] = fieldTypeUpdateInfo;
        }

        internal static List<FieldsUpdateGroupChunk> GetUpdateGroupChunks(List<FieldRangeStart> fieldsToUpdate, DocumentLayoutMode documentLayoutMode)
        {
            // Keys compare by Priority and NeedsPagination, so PageReferenceField, NumPagesField
            // and PageField, all registered with -900, land in one group.
            Dictionary<FieldTypeUpdateInfo, FieldsUpdateGroup> fieldTypeInfoToGroups = new Dictionary<FieldTypeUpdateInfo, FieldsUpdateGroup>();

            foreach (FieldRangeStart start in fieldsToUpdate)
            {
                FieldTypeUpdateInfo fieldTypeInfo = GetFieldTypeUpdateInfo(start);
                if (!fieldTypeInfoToGroups.ContainsKey(fieldTypeInfo))
                {
                    fieldTypeInfoToGroups[fieldTypeInfo] = new FieldsUpdateGroup(fieldTypeInfo);
                }
                fieldTypeInfoToGroups[fieldTypeInfo].FieldStarts.Add(start);
            }

            // Sorts by highest priority first. ThenBy on the negated flag sorts false before true,
            // so at equal priority the groups needing pagination come first. With the defaults
            // this gives: TOC (1000, paginated), unregistered (0), the -900 group, ReferenceField
            // (-1000).
            IEnumerable<FieldsUpdateGroup> groups = fieldTypeInfoToGroups.Keys
                .OrderByDescending(key => key.Priority)
                .ThenBy(key => !key.NeedsPagination)
                .Select(fieldTypeUpdateInfo => fieldTypeInfoToGroups[fieldTypeUpdateInfo]);

            List<FieldsUpdateGroupChunk> chunks;
            if (documentLayoutMode == DocumentLayoutMode.Paged)
            {
                chunks = new List<FieldsUpdateGroupChunk>();
                FieldsUpdateGroupChunk currentChunk = null;
                foreach (FieldsUpdateGroup group in groups)
                {
                    // A new chunk starts each time the pagination need changes, so the example
                    // order yields [TOC] needing pagination, then one chunk with the other three
                    // groups. A value met again later starts a further chunk rather than rejoining
                    // an earlier one.
                    if (currentChunk == null || currentChunk.NeedsPagination != group.FieldTypeUpdateInfo.NeedsPagination)
                    {
                        currentChunk = new FieldsUpdateGroupChunk(group.FieldTypeUpdateInfo.NeedsPagination);
                        chunks.Add(currentChunk);
                    }
                    currentChunk.Groups.Add(group);
                }
            }
            else
            {
                chunks = new List<FieldsUpdateGroupChunk>();
                // Outside paged layout all groups go into one chunk marked as not needing
                // pagination, whatever their own settings.
                FieldsUpdateGroupChunk chunk = new FieldsUpdateGroupChunk(false);
                chunks.Add(chunk);
                chunk.Groups.AddRange(groups);
            }

            return chunks;
        }

        private static FieldTypeUpdateInfo GetFieldTypeUpdateInfo(FieldRangeStart start)
        {
            FieldTypeUpdateInfo fieldTypeInfo = null;
            if (start.Field != null)
            {                
                // Looks up the exact runtime type, so a subclass of a registered type is matched
                // only if it is registered itself. A missing entry or a null Field falls back to a
                // new info with priority 0 and no pagination.
                fieldTypeToUpdateInfo.TryGetValue(start.Field.GetType(), out fieldTypeInfo);
            }

            if (fieldTypeInfo == null)
            {
                fieldTypeInfo = new FieldTypeUpdateInfo();
            }

            return fieldTypeInfo;
        }
    }
    
    public class FieldTypeUpdateInfo: IEquatable<FieldTypeUpdateInfo>
    {
        private int priority;
        private bool needsPagination;

        public FieldTypeUpdateInfo()
        {
        }

        public int Priority
        {
            get
            {
                return this.priority;
            }
            set
            {
                this.priority = value;
            }
        }

        public bool NeedsPagination
        {
            get
            {
                return this.needsPagination;
            }
            set
            {
               this.needsPagination = value;
            }
        }

        public override int GetHashCode()
        {
            // Combines the two values that Equals compares. For example, priority 1000 with
            // pagination gives (17*23+1000)*23+1 = 31994.
            int hash = 17;
            hash = (hash * 23) + this.Priority.GetHashCode();
            hash = (hash * 23) + this.NeedsPagination.GetHashCode();
            return hash;
        }

        public bool Equals(FieldTypeUpdateInfo other)
        {
            if(Object.ReferenceEquals(null, other))
            {
                return false;
            }

            if(Object.ReferenceEquals(this, other))
            {
                return true;
            }

            if (this.Priority != other.Priority)
            {
                return false;
            }

            if (this.NeedsPagination != other.NeedsPagination)
            {
                return false;
            }

            return true;
        }

        public override bool Equals(object obj)
        {
            // Null, or any object that is not a FieldTypeUpdateInfo, is unequal.
            FieldTypeUpdateInfo other = obj as FieldTypeUpdateInfo;
            if (other == null)
            {
                return false;
            }
            
            return this.Equals(other);
        }
    }


}
