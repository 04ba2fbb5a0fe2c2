/*
 * Captures a document's style definitions, together with the lists and list styles they use, and
 * applies that set to another document. ExtractStylesheetFromDocument copies the styles (all of
 * them or only custom ones) and then derives list data from list-bound styles and list paragraphs.
 * ApplyStylesheetToDocument maps each list style and list onto the target document, rewrites list
 * ids in paragraph styles, and adds every style to the target repository. The three collection
 * properties are the state shared by both paths, so a sheet must be filled by extraction or
 * deserialization before it is applied.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public class Stylesheet
    {
        public Stylesheet()
        {
            this.Version = "1.0";
            // Styles is enumerated with no null check when the sheet is applied, so all three
            // collections start empty rather than null.
            this.ListStyles = new List<ListStyle>();
            this.Lists = new List<ListSerializationData>();
            this.Styles = new List<StyleDefinition>();
        }

        /// <summary>
        /// Copies the styles of the document, optionally filtered.
        /// </summary>
        protected virtual void CopyStylesFromDocument(RadDocument document, Func<StyleDefinition, bool> filter = null)
        {
            if (filter == null)
            {
                this.Styles = document.StyleRepository.ToList();
            }
            else
            {
                // Each repository style is kept only when the filter returns true; a null filter
                // copies every style.
                this.Styles = document.StyleRepository.Where(s => filter(s)).ToList();
            }
            // Built over the list just assigned, so the conditional table style data is filled for
            // exactly the copied styles; that data is read back when the sheet is applied.
            var listStylesManager = new DocumentListSerializationManager(this.Styles);
            listStylesManager.PopulateConditionalTableStylesData();
        }

        public void ExtractStylesheetFromDocument(RadDocument document, bool customStylesOnly = false)
        {
            // Styles must be copied first, because the list data below is derived from
            // sheet.Styles.
            this.CopyStylesFromDocument(document, customStylesOnly ? new Func<StyleDefinition, bool>(s => s.IsCustom) : null);
            PopulateListSerializationData(this, document);
        }

        static void PopulateListSerializationData(Stylesheet sheet, RadDocument document)
        {
            List<ListSerializationData> lists = new List<ListSerializationData>();
            List<ListStyle> listStyles = new List<ListStyle>();
            foreach (StyleDefinition style in sheet.Styles)
            {
                // A ListId of -1 means the style is not bound to a list.
                if (style.ParagraphProperties.ListId != -1)
                {
                    DocumentList list = document.ListManager.GetDocumentListById(style.ParagraphProperties.ListId);
                    lists.Add(new ListSerializationData(list.ID, list.Style.ID, list.NewListOnInsert));
                    listStyles.Add(list.Style);
                }
            }

            // Lists used directly by paragraphs are carried along even when no copied style
            // references them. A list is skipped when its style is already recorded, so two
            // paragraphs in the same list add one entry.
            foreach (Paragraph p in document.EnumerateChildrenOfType<Paragraph>().Where(p => p.ListId != -1))
            {
                DocumentList list = document.ListManager.GetDocumentListById(p.ListId);

                if (!listStyles.Contains(list.Style))
                {
                    lists.Add(new ListSerializationData(list.ID, list.Style.ID, list.NewListOnInsert));
                    listStyles.Add(list.Style);
                }
            }

            // Any list data already on the sheet is replaced, not merged.
            sheet.Lists = lists;
            sheet.ListStyles = listStyles;
        }

        public void ApplyStylesheetToRichTextBox(RadRichTextBox richTextBox)
        {
            // Layout is suspended so the whole apply is laid out once, when updating resumes.
            richTextBox.SuspendUpdateLayout();
            this.ApplyStylesheetToDocument(richTextBox.Document);
            richTextBox.ResumeUpdateLayout(true);
        }

		public void ApplyStylesheetToDocument(RadDocument document)
		{
            // The update scopes are closed in reverse order of opening.
            document.BeginUpdate();
            document.BeginStructureChange();
            document.BeginStylesUpdate();
            AddStylesAndRebuildListDataMultiLevel(document, this);
            document.EndStylesUpdate();
            document.EndStructureChange(false);
            document.EndUpdate();
        }

        static void AddStylesAndRebuildListDataMultiLevel(RadDocument document, Stylesheet stylesheet)
        {
            // Maps a list style ID from the sheet to the list style instance the target document
            // will use.
            Dictionary<int, ListStyle> listStyles  = new Dictionary<int, ListStyle>();

            if (stylesheet.ListStyles != null)
            {
                foreach (ListStyle listStyle in stylesheet.ListStyles)
                {
                    // An equal list style already in the document is reused instead of being
                    // registered again.
                    ListStyle matchingStyle = document.ListManager.GetAllListStyles()
                        .Where(s => listStyle.Equals(s)).FirstOrDefault();
                    if (matchingStyle != null)
                    {
                        listStyles[listStyle.ID] = matchingStyle;
                    }
                    else
                    {
                        // Otherwise, a target style with an empty NumStyleLink and the same
                        // non-empty StyleLink is replaced: the incoming style takes over its ID
                        // and registration.
                        ListStyle linkedStyle = document.ListManager.GetAllListStyles()
                            .Where(s => (s.NumStyleLink == listStyle.NumStyleLink && string.IsNullOrEmpty(s.NumStyleLink) && (s.StyleLink == listStyle.StyleLink && !string.IsNullOrEmpty(s.StyleLink)))).FirstOrDefault();
                        // The sheet's ID is kept because listStyle.ID may be overwritten below,
                        // while Lists still refer to the old value.
                        int id = listStyle.ID;
                        if (linkedStyle != null)
                        {
                            listStyle.ID = linkedStyle.ID;
                            document.ListManager.UnRegisterListStyle(linkedStyle);
                            document.ListManager.RegisterListStyleIfNecessary(listStyle);
                        }
                        else if (string.IsNullOrEmpty(listStyle.StyleLink))
                        {
                            document.ListManager.RegisterListStyleIfNecessary(listStyle);
                        }
                        else
                        {
                            document.AddCustomListStyle(listStyle);
                        }
                        listStyles[id] = listStyle;
                    }
                }
            }

            Dictionary<int, DocumentList> documentLists = new Dictionary<int, DocumentList>();
            if (stylesheet.Lists != null)
            {
                foreach (ListSerializationData list in stylesheet.Lists)
                {
                    // Each list's StyleID must appear in ListStyles, or the lookup throws. A
                    // target list already using the mapped style is reused; otherwise a new list
                    // is created.
                    DocumentList sameDocumentList = document.ListManager.GetAllDocumentLists()
                        .Where(dl => dl.StyleId == listStyles[list.StyleID].ID).FirstOrDefault();
                    if (sameDocumentList == null)
                    {
                        documentLists[list.ID] = new DocumentList(listStyles[list.StyleID], document);
                    }
                    else
                    {
                        documentLists[list.ID] = sameDocumentList;
                    }
                }
            }

            foreach (StyleDefinition style in stylesheet.Styles)
            {
                if (style.Type == StyleType.Paragraph && style.ParagraphProperties.ListId != -1)
                {
                    // Rewrites the style's list reference from the sheet's list ID to the target
                    // list's ID. For example, sheet list 5 reused as target list 2 turns ListId 5
                    // into 2.
                    style.ParagraphProperties.ListId = documentLists[style.ParagraphProperties.ListId].ID;
                }

                if (style.Type == StyleType.Table)
                {
                    // Conditional table styles are moved from the list into the collection keyed
                    // by type. Clearing the list afterwards stops a second apply from adding them
                    // twice.
                    foreach (ConditionalTableStyleInfo conditionalTableInfo in style.ConditionalTableStylesList)
                    {
                        style.ConditionalTableStylesCollection.Add(conditionalTableInfo.Type, conditionalTableInfo.Style);
                    }

                    style.ConditionalTableStylesList.Clear();
                }

                // Added only after remapping, so the repository receives ids valid in the target
                // document.
                document.StyleRepository.Add(style);
            }

            // ToList takes a snapshot so lists can be unregistered while looping. Lists with no
            // paragraphs and no style links are dropped.
            foreach (DocumentList list in document.ListManager.GetAllDocumentLists().ToList())
            {
                if (list.ParagraphCount == 0 && list.Style != null && string.IsNullOrEmpty(list.Style.NumStyleLink) && string.IsNullOrEmpty(list.Style.StyleLink))
                {
                    document.ListManager.UnregisterDocumentList(list.ID);
                }
            }
        }

        [XamlSerializable]
        public string Version
        {
            get;
            set;
        }

        [XamlCompositePropertySerializable]
        public List<ListStyle> ListStyles 
		{ get; set; }
        [XamlCompositePropertySerializable]
        public List<ListSerializationData> Lists 
		{ get; set; }
        [XamlCompositePropertySerializable]
        public List<StyleDefinition> Styles 
		{ get; set; }
    }
}
