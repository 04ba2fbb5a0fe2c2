/*
 * Builds and keeps up to date a small preview picture of one list style, rendered by a separate
 * editor control, for binding through INotifyPropertyChanged. The constructor subscribes to every
 * level of the style and queues a deferred render. Later level changes queue another render the
 * same way. Each render selects the editor's whole document and applies a restyled copy of the
 * list style. It then gives each successive paragraph the next list level and draws the editor
 * into a 76×76 bitmap. The bitmap is published through the Image property.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.Windows.Media.Imaging;

namespace Telerik.WinForms.Controls.RichTextBoxUI.Dialogs.Styles
{
	public class ListStyleData : INotifyPropertyChanged
	{
		#region Fields

		/// <summary>
		/// Editor used as a scratch surface: MakeSnapshot overwrites its selection, list style and
		/// paragraph list levels before drawing it. ObservableListStyleCollection hands the same
		/// editor to every item it creates.
		/// </summary>
		private readonly RadRichTextEditor snapshotRichTextBox;
		private WriteableBitmap writeableBitmap;
		/// <summary>
		/// Wraps UpdateSnapshotImage so that level changes, construction and the editor's Loaded
		/// event schedule a render instead of drawing on the spot.
		/// </summary>
		private readonly DelayedExecution snapshotExecution;

		#endregion

		#region Properties

		public string ListStyleName
		{
			get
			{
				return this.ListStyle.StyleLink;
			}
		}

		public WriteableBitmap Image 
		{
			get
			{
				// If no render has produced a bitmap yet, reading the property renders
				// synchronously; the setter then raises PropertyChanged during the read.
				if (this.writeableBitmap == null)
				{
					this.UpdateSnapshotImage();
				}
				return writeableBitmap;
			}
			set
			{
				this.writeableBitmap = value;
				this.OnPropertyChanged("Image");
			}
		}

		public ListStyle ListStyle { get; private set; }

		#endregion

		#region Construktors

        public ListStyleData(ListStyle listStyle, RadRichTextEditor snapshotRichTextBox)
		{
			this.ListStyle = listStyle;
			this.snapshotRichTextBox = snapshotRichTextBox;
			this.AttachEvents();
			// When the editor is not loaded yet, one more deferred render is queued once it loads.
			if (!this.snapshotRichTextBox.IsLoaded)
			{
				this.snapshotRichTextBox.Loaded += SnapshotRichTextBox_Loaded;
			}
			this.snapshotExecution = new DelayedExecution(this.UpdateSnapshotImage, 5);
			this.UpdateSnapshotImageDelayed();
		}

		#endregion

		#region Methods

		private void SnapshotRichTextBox_Loaded(object sender, EventArgs e)
		{
			this.UpdateSnapshotImageDelayed();
			// Unsubscribing inside the handler makes this run only for the first Loaded event.
			this.snapshotRichTextBox.Loaded -= SnapshotRichTextBox_Loaded;
		}

		/// <summary>
		/// Hooks only the levels that exist at call time. Each call must be matched by
		/// DetachEvents, which the owning collection calls before removing an item.
		/// </summary>
		public void AttachEvents()
		{
			for (int i = 0; i < this.ListStyle.Levels.Count; i++)
			{
				this.ListStyle.Levels[i].PropertyValueChanged += ListLevelStyle_PropertyValueChanged;
			}
			this.ListStyle.StyleLinkChanged += ListStyle_NumStyleLinkChanged;
		}

		void ListStyle_NumStyleLinkChanged(object sender, EventArgs e)
		{
			this.OnPropertyChanged("ListStyleName");
		}

		public void DetachEvents()
		{
			for (int i = 0; i < this.ListStyle.Levels.Count; i++)
			{
				this.ListStyle.Levels[i].PropertyValueChanged -= ListLevelStyle_PropertyValueChanged;
			}
			this.ListStyle.StyleLinkChanged -= ListStyle_NumStyleLinkChanged;
		}

		/// <summary>
		/// Any property change on any level leads to a fresh preview.
		/// </summary>
		void ListLevelStyle_PropertyValueChanged(object sender, ListLevelPropertyChangeEventArgs e)
		{
			this.UpdateSnapshotImageDelayed();
		}

		private void UpdateSnapshotImageDelayed()
		{
			this.snapshotExecution.Execute();
		}

		public void UpdateSnapshotImage()
		{
			this.Image = this.MakeSnapshot();
		}

		private WriteableBitmap MakeSnapshot()
        {
            // This is the document's live caret position object, so moving it moves the editor's
            // caret.
            DocumentPosition caretPosition = this.snapshotRichTextBox.Document.CaretPosition;
			// The anchor is a separate position built from the caret, so the two can be moved to
			// opposite ends of the document.
			DocumentPosition anchorPosition = new DocumentPosition(caretPosition);
			caretPosition.MoveToFirstPositionInDocument();
			anchorPosition.MoveToLastPositionInDocument();
            this.snapshotRichTextBox.Document.Selection.AddSelectionStart(caretPosition);
            this.snapshotRichTextBox.Document.Selection.AddSelectionEnd(anchorPosition);
			// The restyled copy, not this.ListStyle, is applied, so the preview's indents and font
			// size do not touch the style being previewed.
			ListStyle listStyleSnapshot = GetSnapshotListStyle(this.ListStyle);
			this.snapshotRichTextBox.ChangeListStyle(listStyleSnapshot);
			// Start and end both at the last position leave an empty selection at the document end
			// before drawing.
			caretPosition.MoveToLastPositionInDocument();
			this.snapshotRichTextBox.Document.Selection.AddSelectionStart(caretPosition);
			this.snapshotRichTextBox.Document.Selection.AddSelectionEnd(anchorPosition);

			// Paragraphs of the first section get levels 0, 1, 2, … in order, so each line shows a
			// deeper level; non-paragraph blocks are skipped and take no number.
			int currentListLevel = 0;
			foreach (Block block in this.snapshotRichTextBox.Document.Sections.First.Blocks)
			{
				Paragraph paragraph = block as Paragraph;
				if (paragraph != null)
				{
					paragraph.ListLevel = currentListLevel;
					currentListLevel++;
				}
			}
            this.snapshotRichTextBox.UpdateEditorLayout();
			// The fixed 76×76 size is passed on to MakeInitialSnapshot, which draws and frames the
			// image.
			RadBitmap radBitmap = this.MakeInitialSnapshot(76, 76);
			return radBitmap.Bitmap;
		}

		private ListStyle GetSnapshotListStyle(ListStyle listStyle)
		{
			ListStyle cloned = new ListStyle(listStyle);
			for (int i = 0; i < cloned.Levels.Count; i++)
			{
				ListLevelStyle level = cloned.Levels[i];
				// Indent grows by 5 per level from 20, e.g. level 0 → 20, level 2 → 30, so the
				// nested levels fit in the small image.
				level.Indent = 20 + (i * 5);
				level.SpanProperties.FontSize = 9.32;
			}
			return cloned;
		}

		private RadBitmap MakeInitialSnapshot(int width, int height)
		{
			System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(width, height);
			this.snapshotRichTextBox.DrawToBitmap(bitmap, new System.Drawing.Rectangle(0, 0, width, height));
			// White pixels become transparent, so the editor's background does not show behind the
			// preview.
			bitmap.MakeTransparent(System.Drawing.Color.White);
			using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(bitmap))
			{
				using (System.Drawing.Pen blackPen = new System.Drawing.Pen(System.Drawing.Color.FromArgb(170, 170, 170)))
				{
					// Width and height minus one keep the right and bottom edges on pixels 0–75 of
					// the 76-pixel bitmap.
					graphics.DrawRectangle(blackPen, new System.Drawing.Rectangle(0, 0, width - 1, height - 1));
				}
			}
			WriteableBitmap writableBitmap = new WriteableBitmap(bitmap);
			RadBitmap radBitmap = new RadBitmap(writableBitmap);
			return radBitmap;
		}

		#endregion

		#region INotifyPropertyChanged Members

		public event PropertyChangedEventHandler PropertyChanged;

		protected virtual void OnPropertyChanged(string propertyName)
		{
			// With no subscribers the event is null and nothing is raised.
			if (this.PropertyChanged != null)
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}
		}
		#endregion
	}
}
