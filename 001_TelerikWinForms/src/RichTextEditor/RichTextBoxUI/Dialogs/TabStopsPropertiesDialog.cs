/*
 * Lets the user edit a paragraph's tab stops and its default tab width, then hands the result to a
 * callback when OK is pressed. ShowDialog loads the context's paragraph and style tab stops into
 * TabStopsList, which is bound to the list control, and stores the context's callback. Set, Clear
 * and Clear All then edit that list, the TabStopsToBeCleared list and the ClearAllTabStops flag.
 * Positions and the default width are held in DIPs and shown in centimetres or inches, depending
 * on whether the current region is metric.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Telerik.WinControls;
using System.Collections.ObjectModel;
using Telerik.WinControls.UI.Data;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
	public class TabStopsPropertiesDialog : RadForm, Documents.UI.Extensibility.ITabStopsPropertiesDialog, INotifyPropertyChanged
	{
        /// <summary>
        /// Assigned from the context on each ShowDialog call and invoked only by the OK handler. It
        /// receives the remaining stops, the stops to clear, the clear-all flag and the default
        /// width in DIPs.
        /// </summary>
        private Action<IEnumerable<TabStop>, IEnumerable<TabStop>, bool, double> replaceTabStopsAndDefaultTabWidthCallback;

        private System.ComponentModel.IContainer components;
        private RadLabel radLabelTabStopPosition;
        private RadLabel radLabelDefaultTabStops;
        private RadLabel radLabelTabStopsToBeCleard;
        private RadLabel radLabelTabsToBeCleared;
        private RadGroupBox radGroupBoxAlignment;
        private RadRadioButton radRadioButtonDecimal;
        private RadRadioButton radRadioButtonRight;
        private RadRadioButton radRadioButtonCenter;
        private RadRadioButton radRadioButtonLeft;
        private RadGroupBox radGroupBoxLeader;
        private RadRadioButton radRadioButtonLeaderUnderscore;
        private RadRadioButton radRadioButtonLeaderMiddleDot;
        private RadRadioButton radRadioButtonLeaderNone;
        private RadRadioButton radRadioButtonLeaderHyphen;
        private RadRadioButton radRadioButtonLeaderDot;
        private RadListControl radListControlTabStopPositions;
        private RadTextBoxControl radTextBoxControlTabStopPosition;
        private RadSpinEditor radSpinEditorDefaultTabStops;
        private RadButton radButtonCancel;
        private RadButton radButtonClearAll;
        private RadButton radButtonOK;
        private RadButton radButtonClear;
        private RadButton radButtonSet;

        public TabStopsPropertiesDialog()
		{
			this.InitializeComponent();
			this.TabStopsList = new ObservableCollection<TabStop>();
			this.TabStopsToBeCleared = new List<TabStop>();

			// The enum name lowercased becomes the unit suffix, for example "cm". That suffix is
			// appended to every displayed position and stripped from typed input in the Set
			// handler.
			UnitTypes type = RegionInfo.CurrentRegion.IsMetric ? UnitTypes.Cm : UnitTypes.Inch;
			this.MeasureUnit = type.ToString().ToLowerInvariant();
			// The control is bound to this collection instance, so adds and removes on it show up
			// in the list.
			this.radListControlTabStopPositions.DataSource = this.TabStopsList;
			
			this.LocalizeStrings();
		}

		/// <summary>
		/// Runs after InitializeComponent so these texts replace the designer defaults. The dot,
		/// hyphen, underscore and middle-dot leader buttons keep their designer glyph texts.
		/// </summary>
		protected virtual void LocalizeStrings()
		{
			this.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Header");
			this.radLabelTabStopPosition.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_TabStopPosition");
			this.radLabelDefaultTabStops.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_DefaultTabStop");
			this.radLabelTabStopsToBeCleard.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_TabsToBeCleared");
			this.radGroupBoxAlignment.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Alignment");
			this.radGroupBoxLeader.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Leader");
			this.radRadioButtonLeft.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Left");
			this.radRadioButtonCenter.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Center");
			this.radRadioButtonRight.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Right");
			this.radRadioButtonDecimal.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Decimal");
			this.radRadioButtonLeaderNone.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_None");
			this.radButtonSet.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Set");
			this.radButtonClear.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_Clear");
			this.radButtonClearAll.Text = LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_ClearAll");
			this.radButtonOK.Text = LocalizationManager.GetString("Ok");
			this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
		}

		#region ITabStopsPropertiesDialog Members

		public string MeasureUnit { get; set; }
        public bool ClearAllTabStops { get; set; }
        public List<TabStop> TabStopsToBeCleared { get; set; }

        private ObservableCollection<TabStop> tabStopsList;
		public ObservableCollection<TabStop> TabStopsList
		{
			get
			{
				return this.tabStopsList;
			}
			set
			{
				this.tabStopsList = value;
			}
		}

		private double defaultTabWidth;
		/// <summary>
		/// Stored in DIPs. The setter raises PropertyChanged, and OnPropertyChanged also pushes the
		/// converted value into the spin editor.
		/// </summary>
		public double DefaultTabWidth
		{
			get
			{
				return this.defaultTabWidth;
			}
			set
			{
				this.defaultTabWidth = value;
				this.OnPropertyChanged("DefaultTabWidth");
			}
		}

		public new void ShowDialog(Documents.UI.Extensibility.TabStopsPropertiesDialogContext context)
		{
			this.ShowDialogInternal(context);
		}

		/// <summary>
		/// Resets all per-session state before showing the form modally. Paragraph stops are added
		/// before style stops, with no duplicate removal and no sorting, so the list keeps that
		/// order until the first Set.
		/// </summary>
		private void ShowDialogInternal(Documents.UI.Extensibility.TabStopsPropertiesDialogContext context)
		{
			this.TabStopsToBeCleared.Clear();
			this.TabStopsList.Clear();

			foreach (var tabStopModel in context.ParagraphTabStopsList)
			{
				this.TabStopsList.Add(tabStopModel);
			}

			if (context.StyleTabStopsList != null)
			{
				foreach (var tabStopModel in context.StyleTabStopsList)
				{
					this.TabStopsList.Add(tabStopModel);
				}
			}

            this.ClearAllTabStops = false;
			// Going through the property rather than the field is what refreshes the spin editor
			// display.
			this.DefaultTabWidth = context.DefaultTabWidth;

            this.replaceTabStopsAndDefaultTabWidthCallback = context.ReplaceTabStopsAndDefaultTabWidth;

			this.radTextBoxControlTabStopPosition.Text = string.Empty;
			this.radLabelTabsToBeCleared.Text = string.Empty;
			
			this.ShowDialog();
		}

		private void SortTabStops()
		{
			// Materialized into an array before Clear, because the query reads the collection
			// being emptied. OrderBy is stable, so stops with equal positions keep their relative
			// order.
			var sorted = this.TabStopsList.OrderBy(t => t.Position).ToArray();

			this.TabStopsList.Clear();
			foreach (TabStop tabStop in sorted)
			{
				this.TabStopsList.Add(tabStop);
			}
		}

		private void FillTabsToBeClearedText()
		{
			// One line per cleared stop, for example "0.5 cm" and "2.25 cm" on separate lines.
			var texts = this.TabStopsToBeCleared.Select(tabStop => string.Format("{0} {1}", this.GetPositionUnits(tabStop.Position), this.MeasureUnit));
			this.radLabelTabsToBeCleared.Text = string.Join("\n", texts);
		}

		/// <summary>
		/// Takes a value in DIPs and formats it with at most two decimals in invariant culture. For
		/// example, 3.0 gives "3" and 0.456 gives "0.46".
		/// </summary>
		private string GetPositionUnits(double rowUnits)
		{
			double result = RegionInfo.CurrentRegion.IsMetric ? Unit.DipToCm(rowUnits) : Unit.DipToInch(rowUnits);
			return result.ToString("#0.##", CultureInfo.InvariantCulture);
		}

		#endregion

		#region Converter

		/// <summary>
		/// Converts DIPs to the display unit. It is used for list item text and for the value
		/// pushed into the spin editor.
		/// </summary>
		public double Convert(object value)
		{
			double result = System.Convert.ToDouble(value, CultureInfo.InvariantCulture);

			if (RegionInfo.CurrentRegion.IsMetric)
			{
				result = Unit.DipToCm(result);
			}
			else
			{
				result = Unit.DipToInch(result);
			}

			return result;
		}

		/// <summary>
		/// The inverse of Convert, turning a spin editor value in cm or inches back into DIPs.
		/// </summary>
		public double ConvertBack(object value)
		{
			double result = System.Convert.ToDouble(value, CultureInfo.InvariantCulture);

			if (RegionInfo.CurrentRegion.IsMetric)
			{
				result = Unit.CmToDip(result);
			}
			else
			{
				result = Unit.InchToDip(result);
			}

			return result;
		}

		#endregion

		#region Event Handlers

		/// <summary>
		/// Builds a tab stop from the text box and radio buttons, then inserts it in sorted order.
		/// For example, "1.25 inch" is trimmed to "1.25", parsed in invariant culture, and
		/// converted with InchToDip.
		/// </summary>
		private void radButtonSet_Click(object sender, EventArgs e)
		{
			string positionText = this.radTextBoxControlTabStopPosition.Text.Trim();

			bool hasUnitsInString = positionText.Contains(this.MeasureUnit);

			if (hasUnitsInString)
			{
				// The suffix is cut from the end by length, so the unit is expected to be the last
				// thing typed.
				positionText = positionText.Substring(0, positionText.Length - this.MeasureUnit.Length).Trim();
			}

			double position;
			try
			{
				position = System.Convert.ToDouble(positionText, CultureInfo.InvariantCulture);
			}
			catch
			{
				RadMessageBox.Show(LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_InValidTabStop"), this.Text);
				return;
			}

			if (RegionInfo.CurrentRegion.IsMetric)
			{
				position = Unit.CmToDip(position);
			}
			else
			{
				position = Unit.InchToDip(position);
			}

			// If none of the other buttons is checked, the alignment stays Left; the leader falls
			// back to None the same way.
			TabStopType alignment = TabStopType.Left;
			if (this.radRadioButtonCenter.IsChecked)
			{
				alignment = TabStopType.Center;
			}
			else if (this.radRadioButtonRight.IsChecked)
			{
				alignment = TabStopType.Right;
			}
			else if (this.radRadioButtonDecimal.IsChecked)
			{
				alignment = TabStopType.Decimal;
			}

			TabStopLeader leader = TabStopLeader.None;
			if (this.radRadioButtonLeaderDot.IsChecked)
			{
				leader = TabStopLeader.Dot;
			}
			else if (this.radRadioButtonLeaderHyphen.IsChecked)
			{
				leader = TabStopLeader.Hyphen;
			}
			else if (this.radRadioButtonLeaderUnderscore.IsChecked)
			{
				leader = TabStopLeader.Underscore;
			}
			else if (this.radRadioButtonLeaderMiddleDot.IsChecked)
			{
				leader = TabStopLeader.MiddleDot;
			}

		    TabStop newTabStop = new TabStop(alignment, position, leader);
            
            // Only the first stop that TabStop.AreClose matches is replaced, so setting at an
            // existing position updates that stop instead of adding a second one.
            var removeCandidate = this.TabStopsList.FirstOrDefault(t => Telerik.WinForms.Documents.Model.TabStop.AreClose(t, newTabStop));

			if (removeCandidate != null)
			{
				this.TabStopsList.Remove(removeCandidate);
			}
			this.TabStopsList.Add( newTabStop );

            this.SortTabStops();
            // The handler is detached during Rebind so it does not run while the list is being
            // rebuilt.
            this.radListControlTabStopPositions.SelectedIndexChanged -= this.radListControlTabStopPositions_SelectedIndexChanged;
            this.radListControlTabStopPositions.Rebind();
            this.radListControlTabStopPositions.SelectedIndexChanged += this.radListControlTabStopPositions_SelectedIndexChanged;
            
			if (this.tabStopsList.Count > 0)
			{
				// Selecting the new stop fires the selection handler, which rewrites the text box
				// and radio buttons from that stop.
				this.radListControlTabStopPositions.SelectedValue = newTabStop;                
				this.radTextBoxControlTabStopPosition.Focus();
				this.radTextBoxControlTabStopPosition.SelectAll();
			}
		}

		/// <summary>
		/// Moves the selected stop from the list into TabStopsToBeCleared. With no selection it
		/// only refocuses the text box.
		/// </summary>
		private void radButtonClear_Click(object sender, EventArgs e)
		{
			TabStop tabStop = null;
			if (this.radListControlTabStopPositions.SelectedItem != null)
			{
				tabStop = this.radListControlTabStopPositions.SelectedItem.DataBoundItem as TabStop;
			}

			if (tabStop != null)
			{
				bool removed = this.TabStopsList.Remove(tabStop);
				if (!removed)
				{
					RadMessageBox.Show(LocalizationManager.GetString("Documents_TabStopsPropertiesDialog_ProblemRemovingTabStop"));
				}

				// Skips adding a stop that TabStopOverlappingComparer treats as equal to one
				// already queued for clearing.
				if (!this.TabStopsToBeCleared.Contains(tabStop, new TabStopOverlappingComparer()))
				{
					this.TabStopsToBeCleared.Add(tabStop);
				}

				this.FillTabsToBeClearedText();
				if (this.tabStopsList.Count > 0)
				{
					// Selecting index 0 refills the text box through the selection handler; when
					// the list is empty the text box is blanked instead.
					this.radListControlTabStopPositions.SelectedIndex = 0;
				}
				else
				{
					this.radTextBoxControlTabStopPosition.Text = string.Empty;
				}
			}

			this.radTextBoxControlTabStopPosition.Focus();
			this.radTextBoxControlTabStopPosition.SelectAll();
		}

		/// <summary>
		/// Empties the list and sets the flag, but leaves TabStopsToBeCleared as it is. The flag
		/// stays set until the next ShowDialog.
		/// </summary>
		private void radButtonClearAll_Click(object sender, EventArgs e)
		{
			this.ClearAllTabStops = true;
			this.TabStopsList.Clear();

			this.radTextBoxControlTabStopPosition.Text = string.Empty;
			this.radLabelTabsToBeCleared.Text = "All";
		}

		private void radButtonOK_Click(object sender, EventArgs e)
		{
			// Passes the dialog's own collections rather than copies, then closes the form.
			replaceTabStopsAndDefaultTabWidthCallback(this.TabStopsList, this.TabStopsToBeCleared, this.ClearAllTabStops, this.DefaultTabWidth);
			this.Close();
		}

		private void radButtonCancel_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		private void radSpinEditorDefaultTabStops_ValueChanged(object sender, EventArgs e)
		{
			// Writes the field directly, bypassing the property setter, so no PropertyChanged is
			// raised and the spin editor is not written back to.
			defaultTabWidth = this.ConvertBack(this.radSpinEditorDefaultTabStops.Value);
		}

		/// <summary>
		/// Copies the selected stop's alignment, leader and position into the editing controls. The
		/// position text uses the same "value unit" shape that Set parses, such as "2.5 cm".
		/// </summary>
		private void radListControlTabStopPositions_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
		{
			TabStop tabStop = null;
			if (this.radListControlTabStopPositions.SelectedItem != null)
			{
				tabStop = this.radListControlTabStopPositions.SelectedItem.DataBoundItem as TabStop;
			}

			if (tabStop != null)
			{
				switch (tabStop.TabStopType)
				{
					case TabStopType.Left:
						this.radRadioButtonLeft.IsChecked = true;
						break;
					case TabStopType.Center:
						this.radRadioButtonCenter.IsChecked = true;
						break;
					case TabStopType.Right:
						this.radRadioButtonRight.IsChecked = true;
						break;
					case TabStopType.Decimal:
						this.radRadioButtonDecimal.IsChecked = true;
						break;
				}

				switch (tabStop.TabStopLeader)
				{
					case TabStopLeader.None:
						this.radRadioButtonLeaderNone.IsChecked = true;
						break;
					case TabStopLeader.Dot:
						this.radRadioButtonLeaderDot.IsChecked = true;
						break;
					case TabStopLeader.Hyphen:
						this.radRadioButtonLeaderHyphen.IsChecked = true;
						break;
					case TabStopLeader.Underscore:
						this.radRadioButtonLeaderUnderscore.IsChecked = true;
						break;
					case TabStopLeader.MiddleDot:
						this.radRadioButtonLeaderMiddleDot.IsChecked = true;
						break;
				}

				this.radTextBoxControlTabStopPosition.Text = this.GetPositionUnits(tabStop.Position) + " " + this.MeasureUnit;
			}

			this.radTextBoxControlTabStopPosition.Focus();
			this.radTextBoxControlTabStopPosition.SelectAll();
		}

		private void radListControlTabStopPositions_VisualItemFormatting(object sender, VisualItemFormattingEventArgs args)
		{
			var item = args.VisualItem.Data.DataBoundItem as TabStop;
			// Each list item shows its position converted from DIPs, with up to two decimals and
			// the unit suffix.
			args.VisualItem.Text = string.Format("{0:#0.##} {1}", this.Convert(item.Position), this.MeasureUnit);
		}

		#endregion

		#region INotifyPropertyChanged

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// After notifying listeners, a DefaultTabWidth change is mirrored into the spin editor.
		/// That in turn raises the editor's ValueChanged, which stores ConvertBack of the shown
		/// value in the field.
		/// </summary>
		private void OnPropertyChanged(string propertyName)
		{
			if (this.PropertyChanged != null)
			{
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}

			if (propertyName == "DefaultTabWidth")
			{
				this.radSpinEditorDefaultTabStops.Value = (decimal)this.Convert(DefaultTabWidth);
			}
		}

		#endregion

		#region Designer

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout: Left and None start checked. The spin editor allows two decimals in
		/// steps of one tenth, up to 100000.
		/// </summary>
		private void InitializeComponent()
		{
			this.radLabelTabStopPosition = new Telerik.WinControls.UI.RadLabel();
			this.radLabelDefaultTabStops = new Telerik.WinControls.UI.RadLabel();
			this.radLabelTabStopsToBeCleard = new Telerik.WinControls.UI.RadLabel();
			this.radLabelTabsToBeCleared = new Telerik.WinControls.UI.RadLabel();
			this.radGroupBoxAlignment = new Telerik.WinControls.UI.RadGroupBox();
			this.radRadioButtonDecimal = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonRight = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonCenter = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonLeft = new Telerik.WinControls.UI.RadRadioButton();
			this.radGroupBoxLeader = new Telerik.WinControls.UI.RadGroupBox();
			this.radRadioButtonLeaderUnderscore = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonLeaderMiddleDot = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonLeaderNone = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonLeaderHyphen = new Telerik.WinControls.UI.RadRadioButton();
			this.radRadioButtonLeaderDot = new Telerik.WinControls.UI.RadRadioButton();
			this.radListControlTabStopPositions = new Telerik.WinControls.UI.RadListControl();
			this.radTextBoxControlTabStopPosition = new Telerik.WinControls.UI.RadTextBoxControl();
			this.radSpinEditorDefaultTabStops = new Telerik.WinControls.UI.RadSpinEditor();
			this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
			this.radButtonClearAll = new Telerik.WinControls.UI.RadButton();
			this.radButtonOK = new Telerik.WinControls.UI.RadButton();
			this.radButtonClear = new Telerik.WinControls.UI.RadButton();
			this.radButtonSet = new Telerik.WinControls.UI.RadButton();
			((System.ComponentModel.ISupportInitialize)(this.radLabelTabStopPosition)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelDefaultTabStops)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelTabStopsToBeCleard)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelTabsToBeCleared)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radGroupBoxAlignment)).BeginInit();
			this.radGroupBoxAlignment.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonDecimal)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonRight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonCenter)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeft)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radGroupBoxLeader)).BeginInit();
			this.radGroupBoxLeader.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderUnderscore)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderMiddleDot)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderNone)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderHyphen)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderDot)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radListControlTabStopPositions)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlTabStopPosition)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radSpinEditorDefaultTabStops)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonClearAll)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonClear)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonSet)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// radLabelTabStopPosition
			// 
			this.radLabelTabStopPosition.Location = new System.Drawing.Point(10, 13);
			this.radLabelTabStopPosition.Name = "radLabelTabStopPosition";
			this.radLabelTabStopPosition.Size = new System.Drawing.Size(96, 18);
			this.radLabelTabStopPosition.TabIndex = 0;
			this.radLabelTabStopPosition.Text = "Tab stop position:";
			// 
			// radLabelDefaultTabStops
			// 
			this.radLabelDefaultTabStops.Location = new System.Drawing.Point(184, 12);
			this.radLabelDefaultTabStops.Name = "radLabelDefaultTabStops";
			this.radLabelDefaultTabStops.Size = new System.Drawing.Size(92, 18);
			this.radLabelDefaultTabStops.TabIndex = 0;
			this.radLabelDefaultTabStops.Text = "Default tab stops";
			// 
			// radLabelTabStopsToBeCleard
			// 
			this.radLabelTabStopsToBeCleard.Location = new System.Drawing.Point(184, 64);
			this.radLabelTabStopsToBeCleard.Name = "radLabelTabStopsToBeCleard";
			this.radLabelTabStopsToBeCleard.Size = new System.Drawing.Size(125, 18);
			this.radLabelTabStopsToBeCleard.TabIndex = 0;
			this.radLabelTabStopsToBeCleard.Text = "Tab stops to be cleared:";
			// 
			// radLabelTabsToBeCleared
			// 
			this.radLabelTabsToBeCleared.Location = new System.Drawing.Point(187, 88);
			this.radLabelTabsToBeCleared.Name = "radLabelTabsToBeCleared";
			this.radLabelTabsToBeCleared.Size = new System.Drawing.Size(55, 18);
			this.radLabelTabsToBeCleared.TabIndex = 0;
			this.radLabelTabsToBeCleared.Text = "radLabel1";
			// 
			// radGroupBoxAlignment
			// 
			this.radGroupBoxAlignment.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.radGroupBoxAlignment.Controls.Add(this.radRadioButtonDecimal);
			this.radGroupBoxAlignment.Controls.Add(this.radRadioButtonRight);
			this.radGroupBoxAlignment.Controls.Add(this.radRadioButtonCenter);
			this.radGroupBoxAlignment.Controls.Add(this.radRadioButtonLeft);
			this.radGroupBoxAlignment.HeaderText = "Alignment";
			this.radGroupBoxAlignment.Location = new System.Drawing.Point(13, 217);
			this.radGroupBoxAlignment.Name = "radGroupBoxAlignment";
			this.radGroupBoxAlignment.Size = new System.Drawing.Size(303, 53);
			this.radGroupBoxAlignment.TabIndex = 1;
			this.radGroupBoxAlignment.Text = "Alignment";
			// 
			// radRadioButtonDecimal
			// 
			this.radRadioButtonDecimal.Location = new System.Drawing.Point(228, 21);
			this.radRadioButtonDecimal.Name = "radRadioButtonDecimal";
			this.radRadioButtonDecimal.Size = new System.Drawing.Size(60, 18);
			this.radRadioButtonDecimal.TabIndex = 0;
			this.radRadioButtonDecimal.Text = "Decimal";
			// 
			// radRadioButtonRight
			// 
			this.radRadioButtonRight.Location = new System.Drawing.Point(153, 21);
			this.radRadioButtonRight.Name = "radRadioButtonRight";
			this.radRadioButtonRight.Size = new System.Drawing.Size(47, 18);
			this.radRadioButtonRight.TabIndex = 0;
			this.radRadioButtonRight.Text = "Right";
			// 
			// radRadioButtonCenter
			// 
			this.radRadioButtonCenter.Location = new System.Drawing.Point(72, 21);
			this.radRadioButtonCenter.Name = "radRadioButtonCenter";
			this.radRadioButtonCenter.Size = new System.Drawing.Size(53, 18);
			this.radRadioButtonCenter.TabIndex = 0;
			this.radRadioButtonCenter.Text = "Center";
			// 
			// radRadioButtonLeft
			// 
			this.radRadioButtonLeft.CheckState = System.Windows.Forms.CheckState.Checked;
			this.radRadioButtonLeft.Location = new System.Drawing.Point(5, 21);
			this.radRadioButtonLeft.Name = "radRadioButtonLeft";
			this.radRadioButtonLeft.Size = new System.Drawing.Size(39, 18);
			this.radRadioButtonLeft.TabIndex = 0;
			this.radRadioButtonLeft.TabStop = true;
			this.radRadioButtonLeft.Text = "Left";
			this.radRadioButtonLeft.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On;
			// 
			// radGroupBoxLeader
			// 
			this.radGroupBoxLeader.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
			this.radGroupBoxLeader.Controls.Add(this.radRadioButtonLeaderUnderscore);
			this.radGroupBoxLeader.Controls.Add(this.radRadioButtonLeaderMiddleDot);
			this.radGroupBoxLeader.Controls.Add(this.radRadioButtonLeaderNone);
			this.radGroupBoxLeader.Controls.Add(this.radRadioButtonLeaderHyphen);
			this.radGroupBoxLeader.Controls.Add(this.radRadioButtonLeaderDot);
			this.radGroupBoxLeader.HeaderText = "Leader";
			this.radGroupBoxLeader.Location = new System.Drawing.Point(12, 280);
			this.radGroupBoxLeader.Name = "radGroupBoxLeader";
			this.radGroupBoxLeader.Size = new System.Drawing.Size(304, 76);
			this.radGroupBoxLeader.TabIndex = 1;
			this.radGroupBoxLeader.Text = "Leader";
			// 
			// radRadioButtonLeaderUnderscore
			// 
			this.radRadioButtonLeaderUnderscore.Location = new System.Drawing.Point(227, 21);
			this.radRadioButtonLeaderUnderscore.Name = "radRadioButtonLeaderUnderscore";
			this.radRadioButtonLeaderUnderscore.Size = new System.Drawing.Size(48, 18);
			this.radRadioButtonLeaderUnderscore.TabIndex = 0;
			this.radRadioButtonLeaderUnderscore.Text = "______";
			// 
			// radRadioButtonLeaderMiddleDot
			// 
			this.radRadioButtonLeaderMiddleDot.Location = new System.Drawing.Point(6, 45);
			this.radRadioButtonLeaderMiddleDot.Name = "radRadioButtonLeaderMiddleDot";
			this.radRadioButtonLeaderMiddleDot.Size = new System.Drawing.Size(57, 18);
			this.radRadioButtonLeaderMiddleDot.TabIndex = 0;
			this.radRadioButtonLeaderMiddleDot.Text = "∙∙∙∙∙∙∙∙∙∙∙∙∙∙∙";
			// 
			// radRadioButtonLeaderNone
			// 
			this.radRadioButtonLeaderNone.CheckState = System.Windows.Forms.CheckState.Checked;
			this.radRadioButtonLeaderNone.Location = new System.Drawing.Point(6, 21);
			this.radRadioButtonLeaderNone.Name = "radRadioButtonLeaderNone";
			this.radRadioButtonLeaderNone.Size = new System.Drawing.Size(48, 18);
			this.radRadioButtonLeaderNone.TabIndex = 0;
			this.radRadioButtonLeaderNone.TabStop = true;
			this.radRadioButtonLeaderNone.Text = "None";
			this.radRadioButtonLeaderNone.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On;
			// 
			// radRadioButtonLeaderHyphen
			// 
			this.radRadioButtonLeaderHyphen.Location = new System.Drawing.Point(147, 21);
			this.radRadioButtonLeaderHyphen.Name = "radRadioButtonLeaderHyphen";
			this.radRadioButtonLeaderHyphen.Size = new System.Drawing.Size(56, 18);
			this.radRadioButtonLeaderHyphen.TabIndex = 0;
			this.radRadioButtonLeaderHyphen.Text = "--------";
			// 
			// radRadioButtonLeaderDot
			// 
			this.radRadioButtonLeaderDot.Location = new System.Drawing.Point(78, 21);
			this.radRadioButtonLeaderDot.Name = "radRadioButtonLeaderDot";
			this.radRadioButtonLeaderDot.Size = new System.Drawing.Size(45, 18);
			this.radRadioButtonLeaderDot.TabIndex = 0;
			this.radRadioButtonLeaderDot.Text = "..........";
			// 
			// radListControlTabStopPositions
			// 
			this.radListControlTabStopPositions.Location = new System.Drawing.Point(12, 64);
			this.radListControlTabStopPositions.Name = "radListControlTabStopPositions";
			this.radListControlTabStopPositions.Size = new System.Drawing.Size(151, 137);
			this.radListControlTabStopPositions.TabIndex = 2;
			this.radListControlTabStopPositions.Text = "radListControl1";
			this.radListControlTabStopPositions.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radListControlTabStopPositions_SelectedIndexChanged);
			this.radListControlTabStopPositions.VisualItemFormatting += new Telerik.WinControls.UI.VisualListItemFormattingEventHandler(this.radListControlTabStopPositions_VisualItemFormatting);
			// 
			// radTextBoxControlTabStopPosition
			// 
			this.radTextBoxControlTabStopPosition.Location = new System.Drawing.Point(12, 38);
			this.radTextBoxControlTabStopPosition.Name = "radTextBoxControlTabStopPosition";
			this.radTextBoxControlTabStopPosition.Size = new System.Drawing.Size(151, 20);
			this.radTextBoxControlTabStopPosition.TabIndex = 3;
			// 
			// radSpinEditorDefaultTabStops
			// 
			this.radSpinEditorDefaultTabStops.DecimalPlaces = 2;
			this.radSpinEditorDefaultTabStops.Increment = new decimal(new int[] {
            1,
            0,
            0,
            65536});
			this.radSpinEditorDefaultTabStops.Location = new System.Drawing.Point(187, 38);
			this.radSpinEditorDefaultTabStops.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
			this.radSpinEditorDefaultTabStops.Name = "radSpinEditorDefaultTabStops";
			this.radSpinEditorDefaultTabStops.Size = new System.Drawing.Size(129, 20);
			this.radSpinEditorDefaultTabStops.TabIndex = 4;
			this.radSpinEditorDefaultTabStops.TabStop = false;
			this.radSpinEditorDefaultTabStops.ValueChanged += new System.EventHandler(this.radSpinEditorDefaultTabStops_ValueChanged);
			// 
			// radButtonCancel
			// 
			this.radButtonCancel.Location = new System.Drawing.Point(241, 398);
			this.radButtonCancel.Name = "radButtonCancel";
			this.radButtonCancel.Size = new System.Drawing.Size(75, 25);
			this.radButtonCancel.TabIndex = 5;
			this.radButtonCancel.Text = "Cancel";
			this.radButtonCancel.Click += new System.EventHandler(this.radButtonCancel_Click);
			// 
			// radButtonClearAll
			// 
			this.radButtonClearAll.Location = new System.Drawing.Point(241, 367);
			this.radButtonClearAll.Name = "radButtonClearAll";
			this.radButtonClearAll.Size = new System.Drawing.Size(75, 25);
			this.radButtonClearAll.TabIndex = 5;
			this.radButtonClearAll.Text = "Clear All";
			this.radButtonClearAll.Click += new System.EventHandler(this.radButtonClearAll_Click);
			// 
			// radButtonOK
			// 
			this.radButtonOK.Location = new System.Drawing.Point(160, 398);
			this.radButtonOK.Name = "radButtonOK";
			this.radButtonOK.Size = new System.Drawing.Size(75, 25);
			this.radButtonOK.TabIndex = 5;
			this.radButtonOK.Text = "OK";
			this.radButtonOK.Click += new System.EventHandler(this.radButtonOK_Click);
			// 
			// radButtonClear
			// 
			this.radButtonClear.Location = new System.Drawing.Point(160, 367);
			this.radButtonClear.Name = "radButtonClear";
			this.radButtonClear.Size = new System.Drawing.Size(75, 25);
			this.radButtonClear.TabIndex = 5;
			this.radButtonClear.Text = "Clear";
			this.radButtonClear.Click += new System.EventHandler(this.radButtonClear_Click);
			// 
			// radButtonSet
			// 
			this.radButtonSet.Location = new System.Drawing.Point(79, 367);
			this.radButtonSet.Name = "radButtonSet";
			this.radButtonSet.Size = new System.Drawing.Size(75, 25);
			this.radButtonSet.TabIndex = 5;
			this.radButtonSet.Text = "Set";
			this.radButtonSet.Click += new System.EventHandler(this.radButtonSet_Click);
			// 
			// TabStopsPropertiesDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(327, 436);
			this.Controls.Add(this.radButtonSet);
			this.Controls.Add(this.radButtonClear);
			this.Controls.Add(this.radButtonOK);
			this.Controls.Add(this.radButtonClearAll);
			this.Controls.Add(this.radButtonCancel);
			this.Controls.Add(this.radSpinEditorDefaultTabStops);
			this.Controls.Add(this.radTextBoxControlTabStopPosition);
			this.Controls.Add(this.radListControlTabStopPositions);
			this.Controls.Add(this.radGroupBoxLeader);
			this.Controls.Add(this.radGroupBoxAlignment);
			this.Controls.Add(this.radLabelTabsToBeCleared);
			this.Controls.Add(this.radLabelTabStopsToBeCleard);
			this.Controls.Add(this.radLabelDefaultTabStops);
			this.Controls.Add(this.radLabelTabStopPosition);
			this.Name = "TabStopsPropertiesDialog";
			this.RootElement.ApplyShapeToControl = true;
			this.Text = "Tabs";
			((System.ComponentModel.ISupportInitialize)(this.radLabelTabStopPosition)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelDefaultTabStops)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelTabStopsToBeCleard)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabelTabsToBeCleared)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radGroupBoxAlignment)).EndInit();
			this.radGroupBoxAlignment.ResumeLayout(false);
			this.radGroupBoxAlignment.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonDecimal)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonRight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonCenter)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeft)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radGroupBoxLeader)).EndInit();
			this.radGroupBoxLeader.ResumeLayout(false);
			this.radGroupBoxLeader.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderUnderscore)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderMiddleDot)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderNone)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderHyphen)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radRadioButtonLeaderDot)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radListControlTabStopPositions)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlTabStopPosition)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radSpinEditorDefaultTabStops)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonClearAll)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonClear)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radButtonSet)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
