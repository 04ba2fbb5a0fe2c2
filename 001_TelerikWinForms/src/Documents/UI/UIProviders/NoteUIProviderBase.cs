/*
 * Hosts a pooled RadRichTextBox that edits one note's body, positioned over the area given by the
 * subclass's note layout info. Subclasses supply the Note, IsRemoved and GetNoteLayoutInfo.
 * GetUIElements creates the editor on first use, copies the owner's settings into it and wires up
 * focus and click handlers. Those handlers make the note the owner's selected note and active
 * editor, or hand editing back to the main document. ReleaseElements undoes this wiring and
 * returns the editor to the pool. GetUIElements must run before Arrange, UpdateUI and
 * ReleaseElements.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public abstract class NoteUIProviderBase : IUIProvider
	{
		/// <summary>
		/// Kept so that ReleaseElements unsubscribes from the same presenter that SetupEditor
		/// subscribed to, even if a later update context points elsewhere.
		/// </summary>
		IDocumentEditorPresenterContainer ownerPresenter;

		public abstract bool IsRemoved { get; }

		protected RadRichTextBox Editor { get; private set; }

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }

		public RectangleF BoundingRectangle
		{
			get
			{
				NoteLayoutInfo layoutInfo = this.GetNoteLayoutInfo();
				if (layoutInfo != null)
				{
					return layoutInfo.ContainingSectionBox.ControlBoundingRectangle;
				}
				// When no layout info is found, a 1×1 rectangle at float.MinValue coordinates is
				// returned.
				return new RectangleF(float.MinValue, float.MinValue, 1, 1);
			}
		}

		public IUILayer ContainingLayer { get; set; }

		public bool IsInvalidated
		{
			get
			{
				// Before the first GetUIElements call there is no context, so the value is false.
				// After that, it is true whenever the subclass can no longer find layout info for
				// the note.
				if (this.CurrentUpdateContext != null && this.GetNoteLayoutInfo() == null)
				{
					return true;
				}
				return false;
			}
		}

		protected abstract Note Note { get; }

		internal abstract NoteLayoutInfo GetNoteLayoutInfo();

		public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;
			if (this.Editor == null)
			{
				this.SetupEditor(context);
			}
			yield return this.Editor;
		}

		void SetupEditor(UILayerUpdateContext context)
		{
			this.Editor = this.CurrentUpdateContext.ObjectPool.CreateObject<RadRichTextBox>(ObjectPool.PoolId.GeneralPool);

			this.ownerPresenter = context.Presenter.Owner;
			this.ownerPresenter.HeaderFooterUIContext.HeaderFooterEditorPropertiesSynchronizationNeeded += Owner_SynchronizationNeeded;
			this.Editor.LostFocus += this.Editor_LostFocus;
			this.Editor.GotFocus += this.Editor_GotFocus;
			this.Editor.NoteReferenceClicked += Editor_NoteReferenceClicked;

			// The owner's settings and the note body are applied before UpdateStyles, so the
			// styles are updated on the note's own document.
			this.SynchPropertiesWithOwner();
			this.Editor.Document.UpdateStyles();
		}

		void SynchPropertiesWithOwner()
		{
			RadRichTextBox owner = this.ownerPresenter as RadRichTextBox;
			if (owner != null)
			{
				// Owner property values are copied only when the owner is a RadRichTextBox. The
				// forced settings below come after the copy, so the note editor always uses flow
				// layout, no borders or scroll bars, no scaling and no mini toolbar.
				this.Editor.CopyEditorPropertyValuesFrom(owner, false);
			}
			this.Editor.Document = Note.Body;
			this.Editor.LayoutMode = DocumentLayoutMode.Flow;
			this.Editor.BorderThickness = new System.Windows.Forms.Padding(0);
			this.Editor.MouseOverBorderThickness = new Telerik.WinControls.RichTextEditor.UI.Thickness(0);
			this.Editor.IsSelectionMiniToolBarEnabled = false;
			this.Editor.HorizontalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
			this.Editor.VerticalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
			this.Editor.AllowScaling = false;
		}

		void Editor_NoteReferenceClicked(object sender, Telerik.WinControls.RichTextEditor.UI.MouseButtonEventArgs e)
		{
			// Only a double click or more counts, and only while a note is selected. That case
			// clears the note's selection, makes the main document active again and moves the
			// caret to the start of the note's range end, if it has one. A single click is not
			// handled.
			if (e.ClickCount > 1)
			{
				IDocumentEditorPresenterContainer mainPresenter = this.CurrentUpdateContext.Presenter.Owner as IDocumentEditorPresenterContainer;
				if (mainPresenter.SelectedNote != null)
				{
					mainPresenter.SelectedNote.Body.Selection.Clear();
					mainPresenter.SelectedNote = null;
					mainPresenter.SetActiveDocumentEditor(null, DocumentEditorType.MainDocument);
					if (this.Note.AssociatedRangeEnd.Start != null)
					{
						mainPresenter.Document.CaretPosition.MoveToInline(this.Note.AssociatedRangeEnd.Start);
						mainPresenter.UpdateEditorLayout();
					}
					e.Handled = true;
				}
			}
		}

		void Editor_GotFocus(object sender, EventArgs e)
		{
			// The note becomes the selected note and its editor the active one only when keyboard
			// focus is really inside this editor.
			if (this.Editor != null && this.CurrentUpdateContext != null && this.Editor.IsKeyboardFocusWithin())
			{
				((IDocumentEditorPresenterContainer)this.CurrentUpdateContext.Presenter.Owner).SelectedNote = this.Note;
				((IDocumentEditorPresenterContainer)this.CurrentUpdateContext.Presenter.Owner).SetActiveDocumentEditor(this.Editor, DocumentEditorType.Note);
			}
		}

		void Editor_LostFocus(object sender, EventArgs e)
		{
			IDocumentEditorPresenterContainer mainPresenter = this.CurrentUpdateContext.Presenter.Owner as IDocumentEditorPresenterContainer;
			UIElement mainPresenterUI = mainPresenter as UIElement;
			// Editing goes back to the main document only when focus has moved into the main
			// presenter and this note is still the selected one. Focus moving anywhere else leaves
			// the selection as it is.
			if (mainPresenterUI != null && this.Editor != null && this.CurrentUpdateContext != null && mainPresenterUI.IsKeyboardFocusWithin() && mainPresenter.SelectedNote == this.Note)
			{
				mainPresenter.SelectedNote.Body.Selection.Clear();
				mainPresenter.SelectedNote = null;
				mainPresenter.SetActiveDocumentEditor(null, DocumentEditorType.MainDocument);
			}
		}

		void Owner_SynchronizationNeeded(object sender, EventArgs e)
		{
			this.SynchPropertiesWithOwner();
		}

		public void Arrange(UILayerUpdateContext context)
		{
			NoteLayoutInfo layoutInfo = this.GetNoteLayoutInfo();
			if (layoutInfo != null)
			{
				// The note rectangle is relative to its containing section box, so the section's
				// control position is added before the view offset is subtracted. For example, a
				// note at left 30 in a section at left 100, with an offset of 20, is placed at
				// 110. When there is no layout info, the editor keeps its last position and size.
				Canvas.SetLeft(this.Editor, layoutInfo.BoundingRectangle.Left + layoutInfo.ContainingSectionBox.ControlBoundingRectangle.Left - context.ViewOffset.X);
				Canvas.SetTop(this.Editor, layoutInfo.BoundingRectangle.Top + layoutInfo.ContainingSectionBox.ControlBoundingRectangle.Top - context.ViewOffset.Y);
				this.Editor.Width = layoutInfo.BoundingRectangle.Width;
				this.Editor.Height = layoutInfo.BoundingRectangle.Height;
			}
		}

		public void ReleaseElements()
		{
			// These unsubscriptions match the subscriptions made in SetupEditor.
			this.Editor.LostFocus -= this.Editor_LostFocus;
			this.Editor.GotFocus -= this.Editor_GotFocus;
			this.Editor.NoteReferenceClicked -= this.Editor_NoteReferenceClicked;

			this.ownerPresenter.HeaderFooterUIContext.HeaderFooterEditorPropertiesSynchronizationNeeded -= this.Owner_SynchronizationNeeded;

			// An empty document with a reset caret replaces the note body before pooling, so a
			// reused editor no longer shows or edits this note.
			RadDocument emptyDocument = new RadDocument();
			emptyDocument.CaretPosition.Reset();
			this.Editor.Document = emptyDocument;
			this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.Editor, ObjectPool.PoolId.GeneralPool);
			this.ownerPresenter = null;
			this.Editor = null;
		}

		public void UpdateUI(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;

			// Focus is given back to the editor on each update while this note is the owner's
			// selected note.
			if ((context.Presenter.Owner.SelectedNote) == this.Note)
			{
				this.Editor.Focus();
			}
		}

		internal void UpdateEditorLayout()
		{
			// Does nothing before the editor has been created or after it has been released.
			if (this.Editor != null)
			{
				this.Editor.UpdateEditorLayout();
			}
		}
	}
}
