using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Include picture field.
    /// </summary>
    public class IncludePictureField : CodeBasedField
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "INCLUDEPICTURE";

        private static readonly string InvalidImageError = "Cannot display the image!";
        /// <summary>
        /// Image uri argument property.
        /// </summary>
        public static readonly FieldPropertyDefinition ImageUriProperty = new FieldPropertyDefinition("ImageUri");

        private readonly FieldProperty imageUri;

        /// <summary>
        /// Initializes a new instance of the <see cref="IncludePictureField"/> class.
        /// </summary>
        public IncludePictureField()
        {
            this.imageUri = new FieldProperty(this, IncludePictureField.ImageUriProperty);
        }

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return IncludePictureField.FieldType;
            }
        }

        /// <summary>
        /// Gets or sets the image uri of the include picture field.
        /// </summary>
        [XamlSerializable("")]
        public string ImageUri
        {
            get
            {
                return this.imageUri.GetValue();
            }
            set
            {
                // A nested field is always re-set, since its value comes from the inner field's
                // result and may change even when the text now matches; a plain value equal to the
                // current one is skipped so the code is not rebuilt needlessly.
                if (!this.imageUri.IsNestedField && this.imageUri.GetValue() == value)
                {
                    return;
                }
                this.imageUri.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>
        /// Initialize the properties of the field from the field code expression.
        /// </summary>
        /// <param name="fieldCodeExpression">The field code expression.</param>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.imageUri.SetValue(fieldCodeExpression.FieldArgumentNode);
        }

        /// <summary>
        /// Extend this method to build a code string with either the help of the ExpressionBuilder or otherwised process the code fragment.
        /// </summary>
        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.imageUri);
        }

        /// <summary>
        /// Copies properties from the specified field.
        /// </summary>
        /// <param name="fromField">From field.</param>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);

            IncludePictureField typedField = (IncludePictureField)fromField;

            this.imageUri.CopyPropertiesFrom(typedField.imageUri);
        }

        /// <summary>
        /// Creates the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            ImageInline imageInline = null;

            // A null or empty link falls straight through to the error text, without raising the
            // resolving event.
            if (!string.IsNullOrEmpty(this.ImageUri))
            {
                StreamFromUriResolvingEventArgs e;
                // Handlers of StreamFromUriResolving get the first chance to supply the image
                // bytes; a link is only tried if no stream was produced.
                if (this.Document != null)
                {
                    e = new StreamFromUriResolvingEventArgs(this.ImageUri);
                    // The event is raised on the main document when this document has one, so
                    // handlers attached there also serve fields placed in other document parts.
                    if (this.Document.MainDocument != null)
                    {
                        this.Document.MainDocument.OnStreamFromUriResolving(e);
                    }
                    else
                    {
                        this.Document.OnStreamFromUriResolving(e);
                    }
                    if (e.Stream != null)
                    {
                        imageInline = new ImageInline(e.Stream);
                    }
                }

                Uri uri;
                // RelativeOrAbsolute accepts relative paths as well as absolute links, so most
                // non-empty strings pass here; resolving the image happens later in ImageInline.
                if (imageInline == null && System.Uri.TryCreate(this.ImageUri, UriKind.RelativeOrAbsolute, out uri))
                {
                    imageInline = new ImageInline(uri);
                }
            }

            if (imageInline != null)
            {
                return DocumentFragment.CreateFromInline(imageInline);
            }

            // Reached on an empty link, or when no stream was supplied and the text could not be
            // parsed as a Uri.
            return this.CreateFragmentFromText(IncludePictureField.InvalidImageError);
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new IncludePictureField();
        }
    }
}
