using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    // What RadRichTextBox hands each of its dialogs: the values to show and the callbacks that
    // apply what the user chose (RadRichTextBox.Dialogs.cs builds them).

    public class TabStopsPropertiesDialogContext
    {
        public TabStopsPropertiesDialogContext(TabStopCollection tabStops, Action<IEnumerable<TabStop>, IEnumerable<TabStop>, bool, double> replaceTabStopsAndDefaultTabWidth, double defaultTabWidth, RadRichTextBox owner)
        {
            this.ParagraphTabStopsList = tabStops == null ? new List<TabStop>() : tabStops.Select(t => t.Clone()).ToList();
            this.ReplaceTabStopsAndDefaultTabWidth = replaceTabStopsAndDefaultTabWidth;
            this.DefaultTabWidth = defaultTabWidth;
            this.Owner = owner;
        }

        /// <summary>The tab stops the selected paragraphs have in common.</summary>
        public IEnumerable<TabStop> ParagraphTabStopsList { get; private set; }

        /// <summary>Tab stops of the paragraphs' style shown besides (none: null).</summary>
        public IEnumerable<TabStop> StyleTabStopsList { get; set; }

        public double DefaultTabWidth { get; private set; }

        /// <summary>Applies the dialog's result: tab stops to set, tab stops to clear, whether to clear all, the default tab width.</summary>
        public Action<IEnumerable<TabStop>, IEnumerable<TabStop>, bool, double> ReplaceTabStopsAndDefaultTabWidth { get; private set; }

        public RadRichTextBox Owner { get; private set; }
    }

    public class ManageStylesDialogContext
    {
        public ManageStylesDialogContext(StyleCollection styles, Action createNewStyleDefinitionCallback, Action<StyleDefinition> editStyleDefinitionCallback,
            Action<StyleDefinition> deleteStyleDefinitionCallback, Action<string> changeDocumentElementStyleNameCallback, RadRichTextBox owner)
        {
            this.Styles = styles;
            this.CreateNewStyleDefinitionCallback = createNewStyleDefinitionCallback;
            this.EditStyleDefinitionCallback = editStyleDefinitionCallback;
            this.DeleteStyleDefinitionCallback = deleteStyleDefinitionCallback;
            this.ChangeDocumentElementStyleNameCallback = changeDocumentElementStyleNameCallback;
            this.Owner = owner;
        }

        public StyleCollection Styles { get; private set; }
        public Action CreateNewStyleDefinitionCallback { get; private set; }
        public Action<StyleDefinition> EditStyleDefinitionCallback { get; private set; }
        public Action<StyleDefinition> DeleteStyleDefinitionCallback { get; private set; }

        /// <summary>Applies a style (by name) to the selection of the editor.</summary>
        public Action<string> ChangeDocumentElementStyleNameCallback { get; private set; }

        public RadRichTextBox Owner { get; private set; }
    }

    public class AddNewBibliographicSourceDialogContext
    {
        public AddNewBibliographicSourceDialogContext(RadDocument document, string sourceName, bool insertFieldOnClose, Action<BibliographicSource> callBackOnClosed)
        {
            this.Document = document;
            this.BRSourceName = sourceName;
            this.InsertFieldOnClose = insertFieldOnClose;
            this.CallBackOnClosed = callBackOnClosed;
        }

        public RadDocument Document { get; private set; }

        /// <summary>The tag of the source to edit; none (or an unknown one): a new source.</summary>
        public string BRSourceName { get; private set; }

        public bool InsertFieldOnClose { get; private set; }
        public Action<BibliographicSource> CallBackOnClosed { get; private set; }

        /// <summary>Inserts a citation of the saved source at the caret.</summary>
        public void InsertCitationField(CitationField field)
        {
            new RadDocumentEditor(this.Document).InsertField(field);
        }
    }

    public class ManageBibliographicSourcesDialogContext
    {
        public ManageBibliographicSourcesDialogContext(RadRichTextBox radRichTextBox)
        {
            this.RadRichTextBox = radRichTextBox;
        }

        public RadRichTextBox RadRichTextBox { get; private set; }
    }

    public class InsertCaptionDialogContext
    {
        public InsertCaptionDialogContext(RadDocument document, bool isForTable)
        {
            this.Document = document;
            this.IsForTable = isForTable;
        }

        public RadDocument Document { get; private set; }

        /// <summary>The caption is for the table at the caret (selected for it).</summary>
        public bool IsForTable { get; private set; }

        public void InsertCaption(CaptionDefinition definition, string caption, bool includeLabel, bool insertBelow)
        {
            new RadDocumentEditor(this.Document).InsertCaption(definition, caption, includeLabel, insertBelow);
        }

        /// <summary>Closing without a caption: a table selected only for the caption is let go again.</summary>
        public void CancelCallback()
        {
            if (this.IsForTable)
            {
                this.Document.Selection.Clear();
            }
        }
    }

    public class CodeFormattingDialogContext
    {
        public CodeFormattingDialogContext(RadRichTextBox owner)
        {
            this.Owner = owner;
            this.IsLineNumberingEnabled = true;
        }

        public RadRichTextBox Owner { get; private set; }

        /// <summary>The code of the code block at the caret (none: empty).</summary>
        public string Code { get; set; }

        public string Language { get; set; }
        public bool IsLineNumberingEnabled { get; set; }
        public bool IsAlternatingLinesEnabled { get; set; }
    }

    public class FontPropertiesDialogContext
    {
        public FontPropertiesDialogContext(Action<StyleDefinition> applyCallback, StyleDefinition defaultStyle, RadRichTextBox owner)
        {
            this.ApplyCallback = applyCallback;
            this.DefaultStyle = defaultStyle;
            this.Owner = owner;
        }

        /// <summary>Gives the selection the character properties set in the dialog.</summary>
        public Action<StyleDefinition> ApplyCallback { get; private set; }

        /// <summary>The document's Normal style: what a property not set on the selection comes from.</summary>
        public StyleDefinition DefaultStyle { get; private set; }

        public RadRichTextBox Owner { get; private set; }
    }

    public class InsertTableDialogContext
    {
        public InsertTableDialogContext(Action<int, int> insertTableCallback, RadRichTextBox owner)
        {
            this.InsertTableCallback = insertTableCallback;
            this.Owner = owner;
        }

        /// <summary>Inserts a table of so many rows and columns at the caret.</summary>
        public Action<int, int> InsertTableCallback { get; private set; }

        public RadRichTextBox Owner { get; private set; }
    }

    public class InsertCrossReferenceWindowContext
    {
        public InsertCrossReferenceWindowContext(RadDocument document)
        {
            this.Document = document;
        }

        public RadDocument Document { get; private set; }
    }

    public class InsertTableOfContentsDialogContext
    {
        public InsertTableOfContentsDialogContext(RadDocument document)
        {
            this.Document = document;
        }

        public RadDocument Document { get; private set; }
    }

    public class ChangeEditingPermissionsDialogContext
    {
        public ChangeEditingPermissionsDialogContext(IEnumerable<PermissionRangeInfo> permissions, IEnumerable<PermissionInfo> users,
            Action<IEnumerable<PermissionRangeInfo>, IEnumerable<PermissionRangeInfo>> updatePermissionRanges, RadRichTextBox owner)
        {
            this.Permissions = permissions.ToList();
            this.Users = users.ToList();
            this.UpdatePermissionRanges = updatePermissionRanges;
            this.Owner = owner;
        }

        /// <summary>The permission ranges of the selection.</summary>
        public IList<PermissionRangeInfo> Permissions { get; private set; }

        /// <summary>Who permissions can be given to.</summary>
        public IList<PermissionInfo> Users { get; private set; }

        /// <summary>Applies the change: permissions to add, permissions to remove.</summary>
        public Action<IEnumerable<PermissionRangeInfo>, IEnumerable<PermissionRangeInfo>> UpdatePermissionRanges { get; private set; }

        public RadRichTextBox Owner { get; private set; }
    }
}
