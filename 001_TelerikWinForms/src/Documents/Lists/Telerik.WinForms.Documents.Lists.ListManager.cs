/*
 * Keeps the owning document's registry of list styles and document lists. Both are stored in
 * dictionaries owned by the document and keyed by integer IDs, which come from a lazily created ID
 * generator. Registering a style or list assigns, keeps or replaces its ID and raises events
 * around the change; unregistering removes the entry and hands the ID back to the generator.
 * Lookups return null for unknown IDs, while GetProperListStyle follows numbering-style links
 * until it reaches a style without one. For drawing bullets, the level's span properties are
 * merged with the paragraph symbol's properties, and the bullet text is then measured with the
 * result.
 */
namespace Telerik.WinForms.Documents.Lists
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinForms.Documents.Core;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Utils;

    /// <exclude/>
    public class ListManager
    {
        /// <summary>
        /// The document whose ListStylesInUse and DocumentLists dictionaries this manager reads and
        /// changes; the manager keeps no collections of its own.
        /// </summary>
        readonly RadDocument owner;
        /// <summary>
        /// Stays null until the ListIdGenerator property first creates it, so always read it
        /// through that property.
        /// </summary>
        ListIdGenerator listIdGenerator;

        /// <summary>
        /// Returns the owner's dictionary itself, so adding or removing here changes the document's
        /// state directly.
        /// </summary>
        Dictionary<int, ListStyle> ListStyles
        {
            get 
            {
                return this.owner.ListStylesInUse;
            }
        }

        Dictionary<int, DocumentList> DocumentLists
        {
            get
            {
                return this.owner.DocumentLists;
            }
        }

        internal ListIdGenerator ListIdGenerator
        {
            get
            {
                if (this.listIdGenerator == null)
                {
                    this.listIdGenerator = new ListIdGenerator();
                }
                return this.listIdGenerator;
            }
        }

        /// <summary>
        /// Maps an incoming list ID that was already taken to the fresh ID RegisterDocumentList
        /// gave it instead. Nothing here creates this dictionary, so it must be assigned before a
        /// registration meets an ID that is already in use.
        /// </summary>
        internal Dictionary<int, int> UsedDocumentListIdToNewDocumentListIds { get; set; }

        public ListManager(RadDocument owner)
        {
            this.owner = owner;
        }

        /// <summary>
        /// Follows NumStyleLink until it reaches a style without a link. Example: style 3 links to
        /// a numbering style whose ListId is 7, list 7 has StyleId 5, and style 5 has no link, so
        /// style 5 is returned. An unknown style ID or an unknown referenced list throws
        /// ArgumentException.
        /// </summary>
        internal ListStyle GetProperListStyle(int listId)
        {
            ListStyle listStyle = this.GetListStyleById(listId);
            if (listStyle == null)
            {
                throw new ArgumentException("no such style");
            }

            // A null or empty link ends the recursion, and this style is the result.
            if (string.IsNullOrEmpty(listStyle.NumStyleLink))
            {
                return listStyle;
            }

            StyleDefinition styleDefinition = this.owner.StyleRepository.GetValueOrNull(listStyle.NumStyleLink, true);
            Guard.ThrowExceptionIfNull(styleDefinition, "NumStyleLink points to not existing NumberingStyle");
            Guard.ThrowExceptionIfConditionNotSatisfied(styleDefinition.Type == StyleType.Numbering, true, "abstractNum(ListStyle) cannot referencestyle type other than Numbering");

            // The numbering style names the list it stands for through its paragraph properties'
            // ListId.
            var documentList = this.GetDocumentListById(styleDefinition.ParagraphProperties.ListId);
            if (documentList == null)
            {
                throw new ArgumentException("referenced document list does not exist.");
            }
            return this.GetProperListStyle(documentList.StyleId);
        }
        /// <summary>
        /// Measures the paragraph's bullet or number text, formatted with GetBulletStyleProperties.
        /// A paragraph whose ListId matches no registered list gets BoxMeasurementInfo.Empty.
        /// </summary>
        internal BoxMeasurementInfo GetListItemBoxMeasurementInfo(Paragraph paragraph)
        {
            string bulletText = null;
            DocumentList documentList = this.GetDocumentListById(paragraph.ListId);

            if (documentList != null)
            {
                bulletText = this.GetBulletText(paragraph);
                // A span that is never added to the document, used only to carry the bullet
                // formatting to the text measurer.
                Span bulletSpan = new Span();
                bulletSpan.SpanProperties.CopyPropertiesFrom(this.GetBulletStyleProperties(paragraph));

                BoxMeasurementInfo bulletMeasurement = RadTextMeasurer.Measure(bulletText, bulletSpan, Core.TextMeasurer.SubStringPosition.None);
                return bulletMeasurement;
            }

            return BoxMeasurementInfo.Empty;
        }

        /// <summary>
        /// Only the Size part of the measurement; a non-list paragraph gets the size of
        /// BoxMeasurementInfo.Empty.
        /// </summary>
        internal SizeF GetListItemSize(Paragraph paragraph)
        {
            return this.GetListItemBoxMeasurementInfo(paragraph).Size;
        }

        /// <summary>
        /// Gets the bullet style properties.
        /// </summary>
        internal SpanProperties GetBulletStyleProperties(Paragraph paragraph)
        {
            // Starts from a new, empty style definition, so a paragraph that is in no registered
            // list gets only default values.
            SpanProperties bulletProperties = new SpanProperties(new StyleDefinition());

            DocumentList documentList = this.GetDocumentListById(paragraph.ListId);
            if (documentList != null)
            {
                ListStyle style = documentList.ActualStyle;

                // Levels is indexed by the paragraph's ListLevel, so that level must exist in the
                // style's Levels collection.
                SpanProperties listLevelSpanProperties = style.Levels[paragraph.ListLevel].SpanProperties;
                bulletProperties.CopyPropertiesFrom(listLevelSpanProperties);

                SpanProperties paragraphSymbolProperties = paragraph.ParagraphProperties.ParagraphSymbolProperties;
                SpanProperties symbolPropertiesStyleSpanProperties = null;
                if (paragraphSymbolProperties.Style != null)
                {
                    symbolPropertiesStyleSpanProperties = paragraphSymbolProperties.Style.SpanProperties;
                } 

                // the listitem paragraph symbol properties are always local (due to serialization), so we have to loop 
                // again through the actual values - due to queston what wins
                foreach (StylePropertyBase localSymbolPropery in paragraphSymbolProperties.StyleProperties)
                {
                    // Merges the paragraph symbol's formatting into the bullet. Example: if the
                    // level sets bold and the paragraph symbol sets italic, the bullet is both
                    // bold and italic; if both set a font size, the level's size wins.
                    if (!this.BulletShouldIgroneProperty(localSymbolPropery.PropertyDefinition))
                    {
                        // get the according property and check if it has a actual value
                        StylePropertyBase spanProperty = bulletProperties.GetStyleProperty(localSymbolPropery.PropertyDefinition);
                        // The level's values take precedence: a property is filled from the
                        // paragraph symbol only while the level has left it at its default.
                        if (spanProperty.ValueSource == RadValueSource.Default)
                        {
                            // Order of fallback: first the symbol's local value, then the value
                            // from the symbol's style, then whatever value the symbol property
                            // reports. Each later step runs only while HasLocalValue is still
                            // false.
                            if (localSymbolPropery.ValueSource == RadValueSource.Local)
                            {
                                object localValueOfBulletProperty = localSymbolPropery.GetValueAsObject(null);
                                spanProperty.SetValue(localValueOfBulletProperty);
                            }

                            if (!spanProperty.HasLocalValue() && symbolPropertiesStyleSpanProperties != null)
                            {
                                StylePropertyBase styleValue = symbolPropertiesStyleSpanProperties.GetStyleProperty(localSymbolPropery.PropertyDefinition);
                                object styleValueOfProperty = styleValue.GetValueAsObject(null);
                                spanProperty.SetValue(styleValueOfProperty);
                            }

                            if (!spanProperty.HasLocalValue())
                            {
                                object localValueOfBulletProperty = localSymbolPropery.GetValueAsObject(null);
                                spanProperty.SetValue(localValueOfBulletProperty);
                            }
                        }
                    }
                }
            }
            return bulletProperties;
        }

        /// <summary>
        /// Underline decoration and its colour, theme colour, shade and tint are never copied from
        /// the paragraph symbol. Underlining on the paragraph mark therefore does not reach the
        /// bullet, although the level's own underline settings still apply.
        /// </summary>
        private bool BulletShouldIgroneProperty(IStylePropertyDefinition property)
        {
            bool ignore = property == Span.UnderlineDecorationProperty ||
                property == Span.UnderlineColorProperty ||
                property == Span.ThemeUnderlineColorProperty ||
                property == Span.ThemeUnderlineColorShadeProperty ||
                property == Span.ThemeUnderlineColorTintProperty;
            return ignore;
        }

        /// <summary>
        /// The bullet gets the full list item string, not the number alone, because getNumberOnly
        /// keeps its default of false.
        /// </summary>
        internal string GetBulletText(Paragraph paragraph)
        {
            return this.GetListItemString(paragraph);
        }

        /// <summary>
        /// Handles three cases. If the ID is -1, or is taken by a style that is not equal to this
        /// one, the style gets a fresh ID and is added between the in-use changing/changed and
        /// adding/added events. If the ID is not registered yet, the style is stored under the key
        /// that VerifyListStyleID returns, with the editing events only. If the ID is taken by an
        /// equal style, nothing happens and the passed object is not stored.
        /// </summary>
        public void RegisterListStyleIfNecessary(ListStyle listStyle)
        {
            // Equality here is ListStyle.Equals, which compares levels and links but ignores ID.
            // For example, a style with ID 4 and different levels than the stored style 4 gets a
            // new ID.
            if (listStyle.ID == -1 ||
               (this.ListStyles.ContainsKey(listStyle.ID) && !this.ListStyles[listStyle.ID].Equals(listStyle)))
            {
                listStyle.ID = this.ListIdGenerator.GetNextListStyleID();
                this.OnListStylesInUseChanging();
                this.OnListStyleAdding(listStyle);
                this.ListStyles[listStyle.ID] = listStyle;
                this.OnListStyleAdded(listStyle);
                this.OnListStylesInUseChanged();
            }
            else if (!this.ListStyles.ContainsKey(listStyle.ID))
            {
                this.OnListStyleEditing(listStyle);
                this.ListStyles[this.ListIdGenerator.VerifyListStyleID(listStyle.ID)] = listStyle;
                this.OnListStyleEdited(listStyle);
            }
        }

        /// <summary>
        /// Sets the list's final ID and stores it. An ID of -1 gets the generator's next ID. A
        /// taken ID, for example 2, gets the next ID n, and 2 → n is recorded in
        /// UsedDocumentListIdToNewDocumentListIds. A free ID goes through VerifyDocumentListID.
        /// DocumentListAdded is raised only after the list is stored.
        /// </summary>
        internal void RegisterDocumentList(DocumentList documentList)
        {
            if (documentList.ID != -1)
            {
                if (this.DocumentLists.ContainsKey(documentList.ID))
                {
                    //list with such ID already exists
                    var oldListId = documentList.ID;
                    var newListId = this.ListIdGenerator.GetNextDocumentListID();

                    documentList.ID = newListId;
                    this.UsedDocumentListIdToNewDocumentListIds.Add(oldListId, newListId);
                }
                else
                {
                    documentList.ID = this.ListIdGenerator.VerifyDocumentListID(documentList.ID);
                }
            }
            else
            {
                documentList.ID = this.ListIdGenerator.GetNextDocumentListID();
            }

            // Add rather than the indexer, so a final ID that is already present throws instead of
            // overwriting the existing list.
            this.DocumentLists.Add(documentList.ID, documentList);
            this.OnDocumentListAdded(documentList);
        }

        /// <summary>
        /// Raises the same in-use changing/changed pair as adding and returns the ID to the
        /// generator. The events are raised even if the style's ID was not registered.
        /// </summary>
        public void UnRegisterListStyle(ListStyle listStyle)
        {
            this.OnListStylesInUseChanging();
            this.OnListStyleRemoving(listStyle);
            this.ListStyles.Remove(listStyle.ID);
            this.ListIdGenerator.RemoveListStyleId(listStyle.ID);
            this.OnListStyleRemoved(listStyle);
            this.OnListStylesInUseChanged();
        }

        /// <summary>
        /// Unlike UnRegisterListStyle, this raises no events and leaves
        /// UsedDocumentListIdToNewDocumentListIds unchanged.
        /// </summary>
        internal void UnregisterDocumentList(int documentListId)
        {
            this.DocumentLists.Remove(documentListId);
            this.ListIdGenerator.RemoveDocumentListId(documentListId);
        }

        /// <summary>
        /// Returns null instead of throwing for an unknown ID; the bullet methods above treat null
        /// as a paragraph that is not in a list.
        /// </summary>
        public DocumentList GetDocumentListById(int id)
        {
            if (this.DocumentLists.ContainsKey(id))
            {
                return this.DocumentLists[id];
            }
            return null;
        }

        public ListStyle GetListStyleById(int id)
        {
            if (this.ListStyles.ContainsKey(id))
            {
                return this.ListStyles[id];
            }
            return null;
        }

        /// <summary>
        /// A live view of the document's dictionary, so registering or unregistering while
        /// enumerating it makes the enumeration throw.
        /// </summary>
        public IEnumerable<ListStyle> GetAllListStyles()
        {
            return this.ListStyles.Values;
        }

        public IEnumerable<DocumentList> GetAllDocumentLists()
        {
            return this.DocumentLists.Values;
        }

        /// <summary>
        /// Returns the first style whose NumStyleLink equals the argument, in dictionary order, or
        /// null if there is none. Passing null matches styles that have no link.
        /// </summary>
        internal ListStyle GetListSyleByNumStyleLink(string numStyleLink)
        {
            return this.ListStyles.Values.Where((ListStyle ls) => ls.NumStyleLink == numStyleLink).FirstOrDefault();
        }

        /// <summary>
        /// Virtual, so a derived manager can supply different bullet text; the default passes the
        /// call to ListItemStringFormatter.
        /// </summary>
        internal virtual string GetListItemString(Paragraph paragraph, bool getNumberOnly = false)
        {
            return ListItemStringFormatter.GetListItemString(paragraph, getNumberOnly);
        }

        internal event EventHandler<DocumentListAddedEventArgs> DocumentListAdded;

        internal void OnDocumentListAdded(DocumentList addedDocumentList)
        {
            if (this.DocumentListAdded != null)
            {
                this.DocumentListAdded(this, new DocumentListAddedEventArgs(addedDocumentList));
            }
        }

        /// <summary>
        /// The changing/changed pair surrounds each style added with a fresh ID and each removal.
        /// The unregistered-ID path of RegisterListStyleIfNecessary does not raise it.
        /// </summary>
        internal event EventHandler ListStylesInUseChanging;

        internal void OnListStylesInUseChanging()
        {
            if (this.ListStylesInUseChanging != null)
            {
                this.ListStylesInUseChanging(this, EventArgs.Empty);
            }
        }

        internal event EventHandler ListStylesInUseChanged;

        internal void OnListStylesInUseChanged()
        {
            if (this.ListStylesInUseChanged != null)
            {
                this.ListStylesInUseChanged(this, EventArgs.Empty);
            }
        }

        internal event EventHandler<ListStyleAffectedEventArgs> ListStyleAdding;

        internal void OnListStyleAdding(ListStyle listStyle)
        {
            if (this.ListStyleAdding != null)
            {
                this.ListStyleAdding(this, new ListStyleAffectedEventArgs(listStyle));
            }
        }

        internal event EventHandler<ListStyleAffectedEventArgs> ListStyleAdded;

        internal void OnListStyleAdded(ListStyle listStyle)
        {
            if (this.ListStyleAdded != null)
            {
                this.ListStyleAdded(this, new ListStyleAffectedEventArgs(listStyle));
            }
        }

        /// <summary>
        /// Raised only on the path where a style keeps its own, previously unregistered ID.
        /// </summary>
        internal event EventHandler<ListStyleAffectedEventArgs> ListStyleEditing;

        internal void OnListStyleEditing(ListStyle listStyle)
        {
            if (this.ListStyleEditing != null)
            {
                this.ListStyleEditing(this, new ListStyleAffectedEventArgs(listStyle));
            }
        }

        internal event EventHandler<ListStyleAffectedEventArgs> ListStyleEdited;

        internal void OnListStyleEdited(ListStyle listStyle)
        {
            if (this.ListStyleEdited != null)
            {
                this.ListStyleEdited(this, new ListStyleAffectedEventArgs(listStyle));
            }
        }

        internal event EventHandler<ListStyleAffectedEventArgs> ListStyleRemoving;

        internal void OnListStyleRemoving(ListStyle listStyle)
        {
            if (this.ListStyleRemoving != null)
            {
                this.ListStyleRemoving(this, new ListStyleAffectedEventArgs(listStyle));
            }
        }

        internal event EventHandler<ListStyleAffectedEventArgs> ListStyleRemoved;

        internal void OnListStyleRemoved(ListStyle listStyle)
        {
            if (this.ListStyleRemoved != null)
            {
                this.ListStyleRemoved(this, new ListStyleAffectedEventArgs(listStyle));
            }
        }
    }
}
