/*
 * Keeps an observable list of table-style gallery entries in step with a document style collection
 * and a selected built-in style version. ChangeStyleRepository swaps the source collection,
 * subscribes to its changes and reconciles the list with the union of the repository's table
 * styles and the version's built-in styles. Later Add and Remove notifications from the repository
 * flow into AddRange and RemoveRange. A name-keyed dictionary mirrors the list so that each style
 * name has at most one entry. Listed styles are subscribed for PropertyChanged so that UIPriority
 * changes are raised again as UIPriorityChanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    public class ObservableTableStyleCollection : ObservableCollection<TableStyleItemData>
    {
        /// <summary>
        /// Name-to-entry index kept in step with the list by AddStyle and RemoveStyle; when a style
        /// with an existing name is added, it replaces that entry's definition instead of creating
        /// a duplicate.
        /// </summary>
        readonly Dictionary<string, TableStyleItemData> stringToTableStyleItemData;
        /// <summary>
        /// All built-in table styles except the code block style; the Where is lazy, so the filter
        /// runs again on each enumeration.
        /// </summary>
        readonly IEnumerable<StyleDefinition> builtInTableStyles;

        /// <summary>
        /// The repository's default normal table style, or null; it is assigned as BasedOn for
        /// newly added styles whose BasedOnName names it.
        /// </summary>
        StyleDefinition tableNormal;
        StyleCollection styleRepository;
        BuiltInStylesVersion builtInStylesVersion;
        public event EventHandler<UIPriorityChangedEventArgs> UIPriorityChanged;
      
        public ObservableTableStyleCollection(StyleCollection styleRepository, BuiltInStylesVersion builtInStylesVersion)
        {
            this.builtInTableStyles = BuiltInStyles.GetAllStyles(StyleType.Table).Where(sd => sd.Name != RadDocumentDefaultStyles.CodeBlockStyleName);
            this.stringToTableStyleItemData = new Dictionary<string, TableStyleItemData>();
            this.builtInStylesVersion = builtInStylesVersion;
            this.ChangeStyleRepository(styleRepository);
        }
        /// <summary>
        /// Unsubscribes from the repository and from the definition of every listed entry; the
        /// entries themselves stay in the list.
        /// </summary>
        public void DetachEvents()
        {
            if(this.styleRepository != null)
            {
                this.styleRepository.CollectionChanged -= Styles_CollectionChanged;
            }

            foreach (TableStyleItemData tableStyleItemData in this)
            {
                this.DetachToPropertyChangeEvents(tableStyleItemData.StyleDefinition);
            }
        }

        /// <summary>
        /// When the version differs, entries whose group does not belong to the new version are
        /// removed first, then the new version's built-in styles are added. Names already present
        /// keep their entry because AddStyle swaps in the definition.
        /// </summary>
        internal void ChangeBuiltInStylesVersion(BuiltInStylesVersion builtInStylesVersion)
        {
            if (this.builtInStylesVersion != builtInStylesVersion)
            {
                this.builtInStylesVersion = builtInStylesVersion;
                // ToList materializes the selection before RemoveRange changes this collection,
                // which the Where would otherwise still be enumerating.
                var itemsToRemove = this.Where(x => !TableStyleGroups.TableStyleGroupBelongsToBuiltInStylesVersion(x.TableStyleGroup, this.builtInStylesVersion)).Select(x => x.StyleDefinition).ToList();
                this.RemoveRange(itemsToRemove);

                var itemsToAdd = FilterBuiltInStyles(this.builtInStylesVersion);
                this.AddRange(itemsToAdd);
            }
        } 

        /// <summary>
        /// Returns a new list of the built-in table styles whose metadata group belongs to the
        /// given version.
        /// </summary>
        IEnumerable<StyleDefinition> FilterBuiltInStyles(BuiltInStylesVersion builtInStylesVersion)
        {
            List<StyleDefinition> builtInStylesUsedForForThisBuiltInStylesVersion = new List<StyleDefinition>();
            foreach (var builtInStyle in builtInTableStyles)
            {
                BuiltInStyleMetaData metaData = BuiltInStyles.GetStyleMetaData(builtInStyle.Name);
                if (TableStyleGroups.TableStyleGroupBelongsToBuiltInStylesVersion(metaData.TableStyleGroup, builtInStylesVersion))
                {
                    builtInStylesUsedForForThisBuiltInStylesVersion.Add(builtInStyle);
                }
            }

            return builtInStylesUsedForForThisBuiltInStylesVersion;
        }

        /// <summary>
        /// Does nothing when the same repository is passed again. Otherwise it moves subscriptions
        /// to the new repository and computes the target set. It then removes entries whose name
        /// has no match in that set, or whose definition belongs to a different Document than the
        /// match. Finally it adds target styles that have no entry with their name.
        /// </summary>
        internal void ChangeStyleRepository(StyleCollection styles)
        {
            if (styles != this.styleRepository)
            {
                this.DetachEvents();
                this.styleRepository = styles;
                // Read before any AddStyle in this call so that new styles based on the normal
                // table style link to this repository's instance.
                this.tableNormal = this.styleRepository.GetValueOrNull(RadDocumentDefaultStyles.DefaultNormalTableStyleName, true);
                this.AttachEvents();

                var tableBuiltInStyles = IntersectBuiltInStylesAndStyleDefinitions(styleRepository, this.builtInStylesVersion);
                List<StyleDefinition> stylesToAdd = new List<StyleDefinition>();
                List<StyleDefinition> stylesToRemove = new List<StyleDefinition>();
                // Changes are gathered into lists first because RemoveRange and AddRange modify
                // this collection, and changing it while enumerating it would throw.
                foreach (var style in this)
                {
                    var currentMatchingStyle = tableBuiltInStyles.FirstOrDefault(sd => style.StyleDefinition != null && sd.Name == style.StyleDefinition.Name);
                    // Example: an entry whose name also exists in the new repository, but whose
                    // definition came from the previous document, is removed here and then
                    // re-added by the loop below with the new definition.
                    if (currentMatchingStyle == null || currentMatchingStyle.Document != style.StyleDefinition.Document)
                    {
                        stylesToRemove.Add(style.StyleDefinition);
                    }
                }

                this.RemoveRange(stylesToRemove);

                foreach (var style in tableBuiltInStyles)
                {
                    var currentMatchingStyle = this.FirstOrDefault(x => x.StyleDefinition != null && x.StyleDefinition.Name == style.Name);
                    if (currentMatchingStyle == null)
                    {
                        stylesToAdd.Add(style);
                    }
                }

                this.AddRange(stylesToAdd);
            }
        }

        void AttachEvents()
        {
            if (this.styleRepository != null)
            {
                this.styleRepository.CollectionChanged += Styles_CollectionChanged;
            }
        }

        /// <summary>
        /// Only Add and Remove are mirrored; Replace, Move and Reset notifications leave the list
        /// unchanged.
        /// </summary>
        void Styles_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        { 
            if (e.Action == NotifyCollectionChangedAction.Add)
            {
                // AddRange filters these, so styles that are not table styles never reach the
                // list.
                var newItems = e.NewItems.Cast<StyleDefinition>();
                this.AddRange(newItems);
            }
            else if (e.Action == NotifyCollectionChangedAction.Remove)
            { 
                var oldItems = e.OldItems.Cast<StyleDefinition>();
                this.RemoveRange(oldItems);
            }
        }

        /// <summary>
        /// Builds the target set: every table-type style in the given collection, in order,
        /// followed by the version's built-in styles whose names are not already present. A
        /// repository style therefore hides a built-in style with the same name.
        /// </summary>
        IEnumerable<StyleDefinition> IntersectBuiltInStylesAndStyleDefinitions(IEnumerable<StyleDefinition> styles, BuiltInStylesVersion builtInStylesVersion)
        {
            LinkedList<StyleDefinition> tableBuiltInStyles = new LinkedList<StyleDefinition>();
            HashSet<string> set = new HashSet<string>();
            foreach (var style in styles)
            {
                if (style.Type == StyleType.Table)
                {
                    tableBuiltInStyles.AddLast(style);
                    set.Add(style.Name);
                }
            }

            IEnumerable<StyleDefinition> builtInStyles = this.FilterBuiltInStyles(builtInStylesVersion);
            foreach (var builtInStyle in builtInStyles)
            {
                if (!set.Contains(builtInStyle.Name))
                {
                    tableBuiltInStyles.AddLast(builtInStyle);
                    set.Add(builtInStyle.Name);
                }
            }

            return tableBuiltInStyles;
        }

        void AttatchToPropertyChangeEvents(StyleDefinition style)
        {
            if (style != null)
            {
                style.PropertyChanged += new PropertyChangedEventHandler(Style_PropertyChanged);
            }
        }

        void DetachToPropertyChangeEvents(StyleDefinition style)
        {
            if (style != null)
            {
                style.PropertyChanged -= Style_PropertyChanged;
            }
        }

        /// <summary>
        /// Only table styles other than the code block style are added. A built-in name whose group
        /// belongs to the current version keeps that group; other built-in names and all
        /// non-built-in names go under CustomTable. Example: a document style that shares a name
        /// with a built-in style from another version still appears, but under CustomTable.
        /// </summary>
        void AddRange(IEnumerable<StyleDefinition> styles)
        {
            foreach (var itemToAdd in styles)
            {
                if (itemToAdd.Type == StyleType.Table && itemToAdd.Name != RadDocumentDefaultStyles.CodeBlockStyleName)
                {
                    if (BuiltInStyles.IsBuiltInStyle(itemToAdd.Name))
                    { 
                        BuiltInStyleMetaData metaData = BuiltInStyles.GetStyleMetaData(itemToAdd.Name);
                        if (TableStyleGroups.TableStyleGroupBelongsToBuiltInStylesVersion(metaData.TableStyleGroup, this.builtInStylesVersion))
                        { 
                            this.AddStyle(itemToAdd, metaData.TableStyleGroup);
                        }
                        else
                        {
                            this.AddStyle(itemToAdd, TableStyleGroups.CustomTable);
                        }
                    }
                    else
                    {
                        this.AddStyle(itemToAdd, TableStyleGroups.CustomTable);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes to the style first. If an entry with the same name exists, it unsubscribes
        /// that entry's old definition and swaps in the new one, keeping the original group. If
        /// not, it creates an entry, indexes it by name and appends it through base.Add, which
        /// raises the collection change notification.
        /// </summary>
        void AddStyle(StyleDefinition style, TableStyleGroup group)
        {
            this.AttatchToPropertyChangeEvents(style);
            TableStyleItemData data;
            if (this.stringToTableStyleItemData.TryGetValue(style.Name, out data))
            {
                this.DetachToPropertyChangeEvents(data.StyleDefinition);
                data.StyleDefinition = style;                
            }
            else
            {
                // The BasedOn link is only set for new entries, not when an existing entry's
                // definition is replaced.
                if (style.BasedOnName == RadDocumentDefaultStyles.DefaultNormalTableStyleName)
                {
                    style.BasedOn = tableNormal;
                }

                data = new TableStyleItemData(style, group);
                this.stringToTableStyleItemData.Add(style.Name, data);
                base.Add(data);
            }
        }

        void RemoveRange(IEnumerable<StyleDefinition> styles)
        {
            foreach (var itemToRemove in styles)
            {
                this.RemoveStyle(itemToRemove);

            }
        }

        /// <summary>
        /// Matches by name, so a different instance with the same name still removes the entry, and
        /// unknown names are ignored. The entry's own definition is unsubscribed and its BasedOn is
        /// cleared before the entry is dropped from the index and the list.
        /// </summary>
        void RemoveStyle(StyleDefinition style)
        {
            TableStyleItemData data;

            if (this.stringToTableStyleItemData.TryGetValue(style.Name, out data))
            {
                this.DetachToPropertyChangeEvents(data.StyleDefinition);
                data.StyleDefinition.BasedOn = null;
                this.stringToTableStyleItemData.Remove(data.StyleDefinition.Name);
                base.Remove(data);
            }
        }

        /// <summary>
        /// Finds the entry by searching the list by name; a sender whose name is not listed raises
        /// nothing.
        /// </summary>
        void Style_PropertyChanged(object sender, PropertyChangedEventArgs e)
        { 
            if (e.PropertyName == "UIPriority")
            {
                string styleName = (sender as StyleDefinition).Name;
                TableStyleItemData data = this.FirstOrDefault(x => x.StyleDefinition.Name == styleName);
                if (data != null)
                {
                    OnUIPriorityChanged(data);
                }
            }
        }

        void OnUIPriorityChanged(TableStyleItemData tableStyleItemData)
        {
            if (this.UIPriorityChanged != null)
            {
                this.UIPriorityChanged(this, new UIPriorityChangedEventArgs(tableStyleItemData));
            }
        }
    }
}
