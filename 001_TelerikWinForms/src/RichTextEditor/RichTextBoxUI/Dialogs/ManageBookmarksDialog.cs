/*
 * Shows a modal dialog for listing, adding, deleting and jumping to bookmarks, with every document
 * operation supplied by the caller. The caller passes a function that returns bookmarks for a sort
 * order, plus three actions that take a bookmark name. ShowDialog stores these, takes its owner
 * form and theme from the editor, resets the controls and fills the list before blocking. The name
 * box and the list stay in step: typing a listed name selects it without raising the list handler,
 * and picking an item copies its name into the box. OnClosed drops the stored delegates and the
 * owner.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Text;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinControls.UI;
using Telerik.WinControls;
using Telerik.WinControls.UI.Localization;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
	public class ManageBookmarksDialog : RadForm , IManageBookmarksDialog
	{
		/// <summary>
		/// Strings are localized only after InitializeComponent, because the controls must exist
		/// before their Text can be set.
		/// </summary>
		public ManageBookmarksDialog()
		{
			InitializeComponent();
			this.LocalizeStrings();
		}

		protected virtual void LocalizeStrings()
		{
			this.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_Header" );
			this.radLabel1.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_BookmarkName" );
			this.radLabel2.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_SortBy" );
			this.radCheckBoxHiddenBookmarks.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_HiddenBookmarks" );
			this.radRadioButtonSortByName.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_SortByName" );
			this.radRadioButtonSortByLocation.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_SortByLocation" );
			this.radButtonAdd.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_Add" );
			this.radButtonDelete.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_Delete" );
			this.radButtonGoTo.Text = LocalizationManager.GetString( "Documents_ManageBookmarksDialog_GoTo" );
			this.radButtonClose.Text = LocalizationManager.GetString( "Close" );
		}

		public void ShowDialog( Func<BookmarksSortingType, IEnumerable<BookmarkRangeStart>> getBookmarksFunction, Action<string> insertBookmarkAction, Action<string> deleteBookmarkAction, Action<string> gotoBookmarkAction, RadRichTextBox owner )
		{
			this.ShowDialogInternal( getBookmarksFunction, insertBookmarkAction, deleteBookmarkAction, gotoBookmarkAction, owner );
		}

		/// <summary>
		/// These delegates are set on every ShowDialog call and cleared in OnClosed, so they are
		/// non-null only while the dialog is open.
		/// </summary>
		private Func<BookmarksSortingType, IEnumerable<BookmarkRangeStart>> getBookmarksFunction;
		private Action<string> insertBookmarkAction;
		private Action<string> deleteBookmarkAction;
		private Action<string> gotoBookmarkAction;

		private void ShowDialogInternal( Func<BookmarksSortingType, IEnumerable<BookmarkRangeStart>> getBookmarksFunction, Action<string> insertBookmarkAction, Action<string> deleteBookmarkAction, Action<string> gotoBookmarkAction, RadRichTextBox owner )
		{
			this.getBookmarksFunction = getBookmarksFunction;
			this.insertBookmarkAction = insertBookmarkAction;
			this.deleteBookmarkAction = deleteBookmarkAction;
			this.gotoBookmarkAction = gotoBookmarkAction;

			// The owner is the form that holds the editor control; with StartPosition CenterParent
			// the dialog opens centered over it.
			this.Owner = owner.ElementTree.Control.FindForm();
			this.ThemeName = owner.ElementTree.ThemeName;
			this.BindControls();

			this.ShowDialog();
		}

		/// <summary>
		/// If SortByName was not already checked, checking it raises ToggleStateChanged, and the
		/// handler rebinds the list. The hidden-bookmarks checkbox keeps its state across calls.
		/// </summary>
		private void ResetDialog()
		{
			this.radTextBoxBookmarkName.Text = string.Empty;
			this.radButtonAdd.Enabled = false;
			this.radButtonDelete.Enabled = false;
			this.radButtonGoTo.Enabled = false;
			this.radRadioButtonSortByName.IsChecked = true;
		}

		private BookmarksSortingType GetSelectedBookmarkSortingType()
		{
			if( this.radRadioButtonSortByLocation.IsChecked )
			{
				return BookmarksSortingType.Location;
			}

			return BookmarksSortingType.Name;
		}

		private void BindControls()
		{
			this.ResetDialog();
			// Preselecting index 0 raises the list's selection handler, which copies that name
			// into the text box and enables the buttons.
			this.BindBookmarksList( true );
		}

		private void BindBookmarksList( bool preselectFirstItem )
		{
			BookmarksSortingType sortingType = this.GetSelectedBookmarkSortingType();
			// Only names are kept; ordering comes entirely from the supplied function.
			IEnumerable<string> bookmarks = this.getBookmarksFunction( sortingType ).Select( b => b.Name );
			if( !this.radCheckBoxHiddenBookmarks.IsChecked )
			{
				bookmarks = bookmarks.Where( name => !name.StartsWith( BookmarkRangeStart.HiddenPrefix ) );
			}
			// The query is materialized once, so the Count check and the binding work from the
			// same result.
			List<string> bookmarkNames = bookmarks.ToList();
			this.radListControlBookmarks.DataSource = bookmarkNames;
			if( preselectFirstItem && bookmarkNames.Count > 0 )
			{
				this.radListControlBookmarks.SelectedIndex = 0;
			}
		}

		/// <summary>
		/// Example: "Chapter1" passes; "1st" fails the first-letter test; "my mark" fails on the
		/// space. The only call passes false, so the hidden prefix is never stripped here.
		/// </summary>
		private bool IsProperBookmarkName( string bookmarkName, bool allowHidden )
		{
			if( string.IsNullOrEmpty( bookmarkName ) )
			{
				return false;
			}

			if( allowHidden && bookmarkName.StartsWith( BookmarkRangeStart.HiddenPrefix ) )
			{
				bookmarkName = bookmarkName.Substring( BookmarkRangeStart.HiddenPrefix.Length );
			}

			if( !char.IsLetter( bookmarkName[ 0 ] ) )
			{
				return false;
			}

			foreach( char ch in bookmarkName )
			{
				if( !char.IsLetterOrDigit( ch ) )
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Delete and GoTo follow the list selection, not the text. Typed text that matches no
		/// listed name clears the selection, so these two buttons are disabled.
		/// </summary>
		private void EnableDisableButtons()
		{
			bool isAddEnabled = this.IsProperBookmarkName( this.radTextBoxBookmarkName.Text, false );
			this.radButtonAdd.Enabled = isAddEnabled;

			bool somethingIsSelected = this.radListControlBookmarks.SelectedValue != null;
			this.radButtonDelete.Enabled = somethingIsSelected;
			this.radButtonGoTo.Enabled = somethingIsSelected;
		}

		/// <summary>
		/// The handler is detached so that selecting an item from code does not write back into the
		/// text box and re-trigger TextChanged. The finally block re-attaches it even if the setter
		/// throws.
		/// </summary>
		private void SetSelectedBookmarkSilently( object selectedValue )
		{
			this.radListControlBookmarks.SelectedIndexChanged -= new Telerik.WinControls.UI.Data.PositionChangedEventHandler( this.listBoxBookmarks_SelectionChanged );
			try
			{
				this.radListControlBookmarks.SelectedValue = selectedValue;
			}
			finally
			{
				this.radListControlBookmarks.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler( this.listBoxBookmarks_SelectionChanged );
			}
		}

		private void buttonAdd_Click( object sender, EventArgs e )
		{
			// Adding a bookmark ends the dialog; deleting and going to a bookmark keep it open.
			this.insertBookmarkAction( this.radTextBoxBookmarkName.Text );
			this.Close();
		}

		private void buttonDelete_Click( object sender, EventArgs e )
		{
			// BindControls resets the dialog and preselects the first remaining bookmark. The two
			// clears that follow undo that preselection, leaving no name and no selection.
			this.deleteBookmarkAction( this.radTextBoxBookmarkName.Text );
			this.BindControls();
			this.radTextBoxBookmarkName.Text = string.Empty;
			this.radListControlBookmarks.SelectedValue = null;
		}

		private void buttonGoTo_Click( object sender, EventArgs e )
		{
			this.gotoBookmarkAction( this.radTextBoxBookmarkName.Text );
		}

		private void buttonCancel_Click( object sender, EventArgs e )
		{
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.Close();
		}

		private void textBoxBookmarkName_TextChanged( object sender, EventArgs e )
		{
			var newBookmarkName = this.radTextBoxBookmarkName.Text;
			// An exact match selects the listed name; any other text clears the selection.
			if( this.radListControlBookmarks.Items.Contains( newBookmarkName ) )
			{
				this.SetSelectedBookmarkSilently( newBookmarkName );
			}
			else
			{
				this.SetSelectedBookmarkSilently( null );
			}
			this.EnableDisableButtons();
		}

		private void checkShowHidden_Click( object sender, StateChangedEventArgs e )
		{
			// The list is rebound without preselection, so the current text and buttons are left
			// as they are.
			this.BindBookmarksList( false );
		}

		private void listBoxBookmarks_SelectionChanged( object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e )
		{
			// Null or empty selections are ignored, so clearing the selection from code does not
			// wipe typed text.
			string selectedItem = ( string )this.radListControlBookmarks.SelectedValue;
			if( !string.IsNullOrEmpty( selectedItem ) )
			{
				this.radTextBoxBookmarkName.Text = selectedItem;
				this.EnableDisableButtons();
				this.radTextBoxBookmarkName.Focus();
				this.radTextBoxBookmarkName.SelectAll();
			}
		}

		/// <summary>
		/// Only SortByName is wired to this handler, so switching either way toggles it once. The
		/// previous selection is restored silently after rebinding in the new order.
		/// </summary>
		private void RadioButtonSortType_Checked( object sender, StateChangedEventArgs e )
		{
			var selectedBookmark = this.radListControlBookmarks.SelectedValue;
			this.BindBookmarksList( false );

			if( selectedBookmark != null )
			{
				this.SetSelectedBookmarkSilently( selectedBookmark );
			}
		}

		/// <summary>
		/// Releasing the delegates and the owner keeps a closed dialog from holding the editor.
		/// </summary>
		protected override void OnClosed( EventArgs e )
		{
			this.getBookmarksFunction = null;
			this.insertBookmarkAction = null;
			this.deleteBookmarkAction = null;
			this.gotoBookmarkAction = null;

			this.Owner = null;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && ( this.components != null ) )
			{
				this.components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// All event wiring lives here. Note that SortByLocation has no handler of its own.
		/// </summary>
		private void InitializeComponent()
		{
			this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
			this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
			this.radTextBoxBookmarkName = new Telerik.WinControls.UI.RadTextBox();
			this.radListControlBookmarks = new Telerik.WinControls.UI.RadListControl();
			this.radRadioButtonSortByName = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonSortByLocation = new Telerik.WinControls.UI.RadRadioButton();
			this.radCheckBoxHiddenBookmarks = new Telerik.WinControls.UI.RadCheckBox();
			this.radButtonAdd = new Telerik.WinControls.UI.RadButton();
			this.radButtonDelete = new Telerik.WinControls.UI.RadButton();
			this.radButtonGoTo = new Telerik.WinControls.UI.RadButton();
			this.radButtonClose = new Telerik.WinControls.UI.RadButton();
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxBookmarkName)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radListControlBookmarks)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonSortByName)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonSortByLocation)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radCheckBoxHiddenBookmarks)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonAdd)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonDelete)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonGoTo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonClose)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// radLabel1
			this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
			this.radLabel1.Location = new System.Drawing.Point(3, 12);
			this.radLabel1.Name = "radLabel1";
			this.radLabel1.Size = new System.Drawing.Size(97, 18);
			this.radLabel1.TabIndex = 0;
			this.radLabel1.Text = "Bookmark name:";
			// radLabel2
			this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
			this.radLabel2.Location = new System.Drawing.Point(3, 266);
			this.radLabel2.Name = "radLabel2";
			this.radLabel2.Size = new System.Drawing.Size(48, 18);
			this.radLabel2.TabIndex = 1;
			this.radLabel2.Text = "Sort by:";
			// radTextBoxBookmarkName
			this.radTextBoxBookmarkName.Location = new System.Drawing.Point(3, 36);
			this.radTextBoxBookmarkName.Name = "radTextBoxBookmarkName";
			this.radTextBoxBookmarkName.RootElement.StretchVertically = true;
			this.radTextBoxBookmarkName.Size = new System.Drawing.Size(287, 20);
			this.radTextBoxBookmarkName.TabIndex = 2;
			this.radTextBoxBookmarkName.TextChanged += new System.EventHandler( this.textBoxBookmarkName_TextChanged );
			// radListControlBookmarks
			this.radListControlBookmarks.Location = new System.Drawing.Point(3, 62);
			this.radListControlBookmarks.Name = "radListControlBookmarks";
			this.radListControlBookmarks.RootElement.StretchVertically = true;
			this.radListControlBookmarks.Size = new System.Drawing.Size(287, 179);
			this.radListControlBookmarks.TabIndex = 3;
			this.radListControlBookmarks.Text = "radListControl1";
			this.radListControlBookmarks.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler( this.listBoxBookmarks_SelectionChanged );
			// radRadioButtonSortByName
			this.radRadioButtonSortByName.Location = new System.Drawing.Point(62, 251);
			this.radRadioButtonSortByName.Name = "radRadioButtonSortByName";
			this.radRadioButtonSortByName.Size = new System.Drawing.Size(50, 18);
			this.radRadioButtonSortByName.TabIndex = 4;
			this.radRadioButtonSortByName.Text = "Name";
			this.radRadioButtonSortByName.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler( this.RadioButtonSortType_Checked );
			// radRadioButtonSortByLocation
			this.radRadioButtonSortByLocation.Location = new System.Drawing.Point(62, 276);
			this.radRadioButtonSortByLocation.Name = "radRadioButtonSortByLocation";
			this.radRadioButtonSortByLocation.Size = new System.Drawing.Size(63, 18);
			this.radRadioButtonSortByLocation.TabIndex = 5;
			this.radRadioButtonSortByLocation.Text = "Location";
			// radCheckBoxHiddenBookmarks
			this.radCheckBoxHiddenBookmarks.Location = new System.Drawing.Point(150, 266);
			this.radCheckBoxHiddenBookmarks.Name = "radCheckBoxHiddenBookmarks";
			this.radCheckBoxHiddenBookmarks.Size = new System.Drawing.Size(115, 18);
			this.radCheckBoxHiddenBookmarks.TabIndex = 6;
			this.radCheckBoxHiddenBookmarks.Text = "Hidden bookmarks";
			this.radCheckBoxHiddenBookmarks.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler( this.checkShowHidden_Click );
			// radButtonAdd
			this.radButtonAdd.Location = new System.Drawing.Point(296, 36);
			this.radButtonAdd.Name = "radButtonAdd";
			this.radButtonAdd.Size = new System.Drawing.Size(80, 24);
			this.radButtonAdd.TabIndex = 7;
			this.radButtonAdd.Text = "&Add";
			this.radButtonAdd.Click += new System.EventHandler(this.buttonAdd_Click);
			// radButtonDelete
			this.radButtonDelete.Location = new System.Drawing.Point(296, 66);
			this.radButtonDelete.Name = "radButtonDelete";
			this.radButtonDelete.Size = new System.Drawing.Size(80, 24);
			this.radButtonDelete.TabIndex = 8;
			this.radButtonDelete.Text = "&Delete";
			this.radButtonDelete.Click += new System.EventHandler(this.buttonDelete_Click);
			// radButtonGoTo
			this.radButtonGoTo.Location = new System.Drawing.Point(296, 96);
			this.radButtonGoTo.Name = "radButtonGoTo";
			this.radButtonGoTo.Size = new System.Drawing.Size(80, 24);
			this.radButtonGoTo.TabIndex = 9;
			this.radButtonGoTo.Text = "&Go To";
			this.radButtonGoTo.Click += new System.EventHandler(this.buttonGoTo_Click);
			// radButtonClose
			this.radButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.radButtonClose.Location = new System.Drawing.Point(296, 274);
			this.radButtonClose.Name = "radButtonClose";
			this.radButtonClose.Size = new System.Drawing.Size(80, 24);
			this.radButtonClose.TabIndex = 10;
			this.radButtonClose.Text = "&Close";
			this.radButtonClose.Click += new System.EventHandler(this.buttonCancel_Click);
			// ManageBookmarksDialog
			this.AcceptButton = this.radButtonClose;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.radButtonClose;
			this.ClientSize = new System.Drawing.Size(378, 301);
			this.Controls.Add(this.radButtonClose);
			this.Controls.Add(this.radButtonGoTo);
			this.Controls.Add(this.radButtonDelete);
			this.Controls.Add(this.radButtonAdd);
			this.Controls.Add(this.radCheckBoxHiddenBookmarks);
			this.Controls.Add(this.radRadioButtonSortByLocation);
			this.Controls.Add(this.radRadioButtonSortByName);
			this.Controls.Add(this.radListControlBookmarks);
			this.Controls.Add(this.radTextBoxBookmarkName);
			this.Controls.Add(this.radLabel2);
			this.Controls.Add(this.radLabel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ManageBookmarksDialog";
			this.RootElement.ApplyShapeToControl = true;
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Bookmarks";
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxBookmarkName)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radListControlBookmarks)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonSortByName)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonSortByLocation)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radCheckBoxHiddenBookmarks)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonAdd)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonDelete)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonGoTo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonClose)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		private System.ComponentModel.IContainer components;
		private Telerik.WinControls.UI.RadLabel radLabel1;
		private Telerik.WinControls.UI.RadLabel radLabel2;
		private Telerik.WinControls.UI.RadTextBox radTextBoxBookmarkName;
		private Telerik.WinControls.UI.RadListControl radListControlBookmarks;
		private Telerik.WinControls.UI.RadRadioButton radRadioButtonSortByName;
		private Telerik.WinControls.UI.RadRadioButton radRadioButtonSortByLocation;
		private Telerik.WinControls.UI.RadCheckBox radCheckBoxHiddenBookmarks;
		private Telerik.WinControls.UI.RadButton radButtonAdd;
		private Telerik.WinControls.UI.RadButton radButtonDelete;
		private Telerik.WinControls.UI.RadButton radButtonGoTo;
		private Telerik.WinControls.UI.RadButton radButtonClose;
	}
}
