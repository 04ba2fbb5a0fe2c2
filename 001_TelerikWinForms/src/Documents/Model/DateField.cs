using System;
using System.Globalization;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// DATE [\@ "format"]: the current date, written with the date-time switch (Word picture
    /// letters; "am/pm" reads as the AM/PM designator) or the culture's short date pattern.
    /// </summary>
    public class DateField : CodeBasedField
    {
        public static readonly string FieldType = "DATE";

        public override string FieldTypeName
        {
            get { return DateField.FieldType; }
        }

        /// <summary>The moment the field shows; replaceable for callers that pin the clock.</summary>
        internal static Func<DateTime> Now = () => DateTime.Now;

        public override Field CreateInstance()
        {
            return new DateField();
        }

        protected override DocumentFragment GetResultFragment()
        {
            return this.CreateFragmentFromText(FormatDate(Now(), this.DateTimeFormatting));
        }

        internal static string FormatDate(DateTime date, string wordFormat)
        {
            if (string.IsNullOrEmpty(wordFormat))
            {
                return date.ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern, CultureInfo.CurrentCulture);
            }

            string format = wordFormat.Replace("am/pm", "tt").Replace("AM/PM", "tt");
            try
            {
                // A single letter would be read as a standard .NET pattern; the leading '%' makes
                // it the custom specifier Word means.
                return date.ToString(format.Length == 1 ? "%" + format : format, CultureInfo.CurrentCulture);
            }
            catch (FormatException)
            {
                return date.ToString(CultureInfo.CurrentCulture);
            }
        }
    }

    /// <summary>
    /// AUTHOR ["name"]: the name given in the field, or else the real name of the document's
    /// current user (empty when the document supplies none).
    /// </summary>
    public class AuthorField : CodeBasedField
    {
        public static readonly string FieldType = "AUTHOR";
        public static readonly FieldPropertyDefinition AuthorNameProperty = new FieldPropertyDefinition("AuthorName");

        private readonly FieldProperty authorName;

        public AuthorField()
        {
            this.authorName = new FieldProperty(this, AuthorNameProperty);
        }

        public override string FieldTypeName
        {
            get { return AuthorField.FieldType; }
        }

        [XamlSerializable("")]
        public string AuthorName
        {
            get { return this.authorName.GetValue(); }
            set
            {
                this.authorName.SetValue(value);
                this.InvalidateCode();
            }
        }

        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            base.CopyPropertiesFromCodeExpression(fieldCodeExpression);
            this.authorName.SetValue(fieldCodeExpression.FieldArgumentNode);
        }

        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.authorName);
        }

        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);
            this.authorName.CopyPropertiesFrom(((AuthorField)fromField).authorName);
        }

        protected override DocumentFragment GetResultFragment()
        {
            string name = this.AuthorName;
            if (string.IsNullOrEmpty(name) && this.Document != null)
            {
                RadDocument document = this.Document.MainDocument ?? this.Document;
                UserInfo user = document.GetCurrentUser();
                name = user != null ? user.RealName : null;
            }

            return this.CreateFragmentFromText(name ?? string.Empty);
        }

        public override Field CreateInstance()
        {
            return new AuthorField();
        }
    }
}
