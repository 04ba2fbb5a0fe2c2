/*
 * Builds the localized label shown for a page-break or section-break formatting symbol. Section
 * breaks are tested first and take their kind from the section that follows the break; page breaks
 * use a single localized string.
 */
using System;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Layout
{
    internal static class BreaksUIHelper
    {
        public static string GetBreakText(FormattingSymbolLayoutBox symbolBox)
        {
            // If a box reports both flags, the section-break label wins.
            if (symbolBox.IsSectionBreak)
            {
                return GetSectionBreakString(symbolBox);
            }
            if (symbolBox.IsPageBreak)
            {
                return LocalizationManager.GetString("Documents_RadRichTextBox_PageBreak");
            }
            // Any other symbol box is rejected rather than given a label.
            throw new ArgumentException("Argument 'symbolBox' should be page break or section break.");
        }

        private static string GetSectionBreakString(FormattingSymbolLayoutBox symbolBox)
        {
            SectionBreakType sectionBreakType = GetSectionBreakType(symbolBox);
            string sectionBreakTypeStr;
            switch (sectionBreakType)
            {
                case SectionBreakType.NextPage:
                    sectionBreakTypeStr = LocalizationManager.GetString("Documents_RadRichTextBox_SectionBreak_NextPage");
                    break;
                case SectionBreakType.EvenPage:
                    sectionBreakTypeStr = LocalizationManager.GetString("Documents_RadRichTextBox_SectionBreak_EvenPage");
                    break;
                case SectionBreakType.OddPage:
                    sectionBreakTypeStr = LocalizationManager.GetString("Documents_RadRichTextBox_SectionBreak_OddPage");
                    break;
                default:
                    // Only the three listed kinds have a label; any other break type throws here.
                    throw new NotSupportedException("Unsupported line break type.");
            }
            // The localized kind name is inserted into the general section-break format string.
            return string.Format(LocalizationManager.GetString("Documents_RadRichTextBox_SectionBreak"), sectionBreakTypeStr);
        }

        private static SectionBreakType GetSectionBreakType(FormattingSymbolLayoutBox symbolBox)
        {
            // The box two levels up is asked for its next sibling. If that sibling is a section,
            // its PreviousSectionBreakType describes this break; otherwise, as after the last
            // section, NextPage is assumed.
            SectionLayoutBox nextSectionBox = symbolBox.Parent.Parent.GetNextSiblingForDocumentElementOnSameLevel() as SectionLayoutBox;
            SectionBreakType sectionBreakType = SectionBreakType.NextPage;
            if (nextSectionBox != null)
            {
                sectionBreakType = nextSectionBox.AssociatedSection.PreviousSectionBreakType;
            }
            return sectionBreakType;
        }
    }
}
