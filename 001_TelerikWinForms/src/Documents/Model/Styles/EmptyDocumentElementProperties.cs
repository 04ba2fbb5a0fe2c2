/*
 * A properties container that defines no style properties: InitProperties creates none, and
 * CreateInstance returns another empty container. A shared static Instance, owned by a new Span,
 * is available wherever some properties object is needed.
 */
namespace Telerik.WinForms.Documents.Model.Styles
{
    using System;
    using Telerik.WinForms.Documents.Model;
    
    public class EmptyDocumentElementProperties : DocumentElementPropertiesBase
    {
        public static readonly DocumentElementPropertiesBase Instance = new EmptyDocumentElementProperties(new Span());

        #region Constructors

        public EmptyDocumentElementProperties(StyleDefinition owner) : base(owner)
        {
        }

        public EmptyDocumentElementProperties(DocumentElement owner) : base(owner)
        {
        }

        #endregion

        protected override void InitProperties()
        {
        }

        protected override DocumentElementPropertiesBase CreateInstance()
        {
            return new EmptyDocumentElementProperties(this.OwnerDocumentElement);
        }
    }
}
