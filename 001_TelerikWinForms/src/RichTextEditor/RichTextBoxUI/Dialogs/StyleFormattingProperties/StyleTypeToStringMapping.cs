/*
 * Pairs an EditableStyleType with display text for lists of style types. It also maps document
 * StyleType values onto EditableStyleType.
 */
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
	public class StyleTypeToStringMapping
	{
		public EditableStyleType Value { get; set; }
		public string Description { get; set; }

		public StyleTypeToStringMapping(EditableStyleType editableStyleType, string description)
		{
			this.Value = editableStyleType;
			this.Description = description;
		}

		public static EditableStyleType ConvertToEditableStyleType(StyleType styleType)
		{
			switch (styleType)
			{
				case StyleType.Paragraph:
					return EditableStyleType.Paragraph;
				case StyleType.Character:
					return EditableStyleType.Character;
				case StyleType.Table:
					return EditableStyleType.Table;
			}
			// Only Paragraph, Character and Table have counterparts; every other StyleType, such
			// as Numbering, yields None.
			return EditableStyleType.None;
		}
	}
}
