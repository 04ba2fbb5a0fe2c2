/*
 * Keeps a paragraph registered with the DocumentList whose ID equals its ListId. When the document
 * callback fires, the paragraph is added to a matching list if one exists. The property also
 * subscribes to the document's ListManager, so a list added later can take the paragraph. The
 * changing callback removes that subscription from the document found at that time.
 */
using System;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public class ListIdProperty : StyleProperty<int?, ParagraphProperties>
    {
        #region Constructors

        public ListIdProperty(ParagraphProperties propertyContainer, StylePropertyDefinition<int?, ParagraphProperties> propertyDefinition)
            : base(propertyContainer, propertyDefinition)
        {  
        }

        #endregion

        internal override void DocumentChangedCallback()
        {
            // The base call runs CheckForValueChange for parent-level sources before the list
            // lookup below.
            base.DocumentChangedCallback();
            
            Paragraph ownerParagraph = this.PropertyContainer.OwnerDocumentElement as Paragraph;
            if (ownerParagraph != null)
            {
                RadDocument document = this.GetDocumentFromOwnerParagraph(ownerParagraph);
                
                if (document != null)
                {
                    document.ListManager.DocumentListAdded += new EventHandler<DocumentListAddedEventArgs>(ListManager_DocumentListAdded);
                    DocumentList list = document.ListManager.GetDocumentListById(ownerParagraph.ListId);
                    // ContainsParagraph keeps the paragraph from being added twice to the same
                    // list.
                    if (list != null && !list.ContainsParagraph(ownerParagraph))
                    {
                        list.AddParagraphInternal(ownerParagraph, ownerParagraph.ListLevel);
                    }
                }
            }
        }

        internal override void DocumentChangingCallback()
        {
            base.DocumentChangingCallback();
            
            Paragraph ownerParagraph = this.PropertyContainer.OwnerDocumentElement as Paragraph;
            if (ownerParagraph != null)
            {
                RadDocument document = this.GetDocumentFromOwnerParagraph(ownerParagraph);

                if (document != null)
                {
                    // Removing a freshly made delegate detaches the one added in
                    // DocumentChangedCallback, since delegates compare equal by target and method.
                    document.ListManager.DocumentListAdded -= new EventHandler<DocumentListAddedEventArgs>(ListManager_DocumentListAdded);
                }
            }
        }

        private void ListManager_DocumentListAdded(object sender, DocumentListAddedEventArgs args)
        {
            DocumentList addedDocumentList = args.AddedDocumentList;
            
            Paragraph ownerParagraph = this.PropertyContainer.OwnerDocumentElement as Paragraph;

            // Only a list whose ID matches the paragraph's current ListId takes the paragraph; all
            // other added lists are ignored.
            if (ownerParagraph != null && ownerParagraph.ListId == addedDocumentList.ID)
            {
                addedDocumentList.AddParagraphInternal(ownerParagraph, ownerParagraph.ListLevel);
            }
        }

        private RadDocument GetDocumentFromOwnerParagraph(Paragraph par)
        {
            // When GetRootDocument gives null, the method walks Parent links to the nearest
            // RadDocument. It returns null if the chain ends without one.
            RadDocument document = par.GetRootDocument();
            if (document == null)
            {
                DocumentElement parent = par.Parent;
                while (parent != null && !(parent is RadDocument))
                {
                    parent = parent.Parent;
                }
                document = parent as RadDocument;
            }
            return document;
        }
    }
}
