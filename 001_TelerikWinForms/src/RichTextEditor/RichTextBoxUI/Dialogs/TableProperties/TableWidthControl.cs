/*
 * Lets the user set a table's preferred width: a checkbox enables a spin editor for the amount and
 * a drop-down for the unit, Percent or Fixed. SetValue loads an existing TableWidthUnit into the
 * controls, and TryGetValue reads them back, returning the stored default width when the checkbox
 * is off. Changing the unit adjusts the spin editor's range and precision, and toggling the
 * checkbox enables or disables both inputs together.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.UI.Data;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties
{
    [ToolboxItem(false)]
    public partial class TableWidthControl : UserControl
    {
        /// <summary>
        /// Returned by TryGetValue when preferred width is unchecked; assigned only in
        /// SetDefaultValue, which the shown code always calls with an Auto unit.
        /// </summary>
        private TableWidthUnit defaultTableWidthUnit;

        /// <summary>
        /// Creates a new <see cref="TableWidthControl"/>
        /// </summary>
        public TableWidthControl()
        {
            this.InitializeComponent();
 
            // Shows each tuple's localized text (Item1) and binds its unit type (Item2), so
            // SelectedValue yields a TableWidthUnitType.
            this.comboBoxMeasureIn.DisplayMember = "Item1";
            this.comboBoxMeasureIn.ValueMember = "Item2";
            this.comboBoxMeasureIn.DataSource = new List<Tuple<string, TableWidthUnitType>>
                                                {
                                                    Tuple.Create(LocalizationManager.GetString("Documents_ColumnProperties_Percents"), TableWidthUnitType.Percent),
                                                    Tuple.Create(LocalizationManager.GetString("Documents_ColumnProperties_Pixels"), TableWidthUnitType.Fixed)
                                                };
            // Starts with the checkbox off, the value at 0 and Auto as the fallback width.
            this.SetDefaultValue(new TableWidthUnit(TableWidthUnitType.Auto));
            this.checkBoxPreferredWidth.Text = LocalizationManager.GetString("Documents_ColumnProperties_PreferredWidth");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_ColumnProperties_MeasureIn");
        } 

        /// <summary>
        /// Trys to get the chosen value 
        /// </summary>
        /// <param name="tableWidthUnit">The chosen table width unit</param>
        /// <returns>Returns <b>true</b> if the <see cref="TableWidthUnit"/> is correctly set, <b>false</b> otherwise</returns>
        public bool TryGetValue(out TableWidthUnit tableWidthUnit)
        {
            tableWidthUnit = null;
            if (this.checkBoxPreferredWidth.IsChecked)
            {
                // A zero width with the checkbox on is rejected: the out parameter stays null and
                // the method returns false.
                if (this.numericUpDownWidth.Value == 0)
                {
                    return false;
                }

                // Example: Percent selected with a spin value of 50 gives TableWidthUnit(Percent,
                // 50).
                tableWidthUnit = new TableWidthUnit((TableWidthUnitType)this.comboBoxMeasureIn.SelectedValue, (double)this.numericUpDownWidth.Value);
            }
            else
            {
                tableWidthUnit = this.defaultTableWidthUnit;
            }

            return true;
        }

        /// <summary>
        /// Sets a value for the controls
        /// </summary>
        /// <param name="tableWidthUnit">The <see cref="TableWidthUnit"/> object to set</param>
        public void SetValue(TableWidthUnit tableWidthUnit)
        {
            // Both null and Auto mean no preferred width, so the controls are reset instead of
            // showing a value.
            if (tableWidthUnit == null || tableWidthUnit.Type == TableWidthUnitType.Auto)
            { 
                this.SetDefaultValue(new TableWidthUnit(TableWidthUnitType.Auto));
                return;
            }

            this.checkBoxPreferredWidth.IsChecked = true;
            this.comboBoxMeasureIn.SelectedValue = tableWidthUnit.Type;

            // Range and precision are set before the value, so a fixed width such as 250 is not
            // limited by a Percent maximum of 100 left over from before.
            this.SetNumericUpDownProperties(tableWidthUnit.Type);
            this.SetNumericUpdownValue(tableWidthUnit);
        }

        private void SetDefaultValue(TableWidthUnit tableWidthUnit)
        {
            this.defaultTableWidthUnit = tableWidthUnit;
            this.checkBoxPreferredWidth.IsChecked = false;
            this.numericUpDownWidth.Value = 0;
            // Keeps any unit already chosen and falls back to Percent only when nothing is
            // selected.
            if (this.comboBoxMeasureIn.SelectedValue == null)
            {
                this.comboBoxMeasureIn.SelectedValue = TableWidthUnitType.Percent;
            }
        }

        private void SetNumericUpdownValue(TableWidthUnit tableWidthUnit)
        {
            if (tableWidthUnit == null || tableWidthUnit.Type == TableWidthUnitType.Auto)
            {
                this.numericUpDownWidth.Value = 0;
                return;
            }

            this.numericUpDownWidth.Value = (decimal)tableWidthUnit.Value;
        }

        private void SetNumericUpDownProperties(TableWidthUnitType tableWidthUnitType)
        {
            // Other types, such as Auto, leave the current range and precision unchanged.
            switch (tableWidthUnitType)
            {
                case TableWidthUnitType.Fixed:
                    this.numericUpDownWidth.Maximum = int.MaxValue;
                    this.numericUpDownWidth.DecimalPlaces = 0;
                    return;
                case TableWidthUnitType.Percent:
                    // Percent allows values up to 100 with four decimal places, for example
                    // 33.3333, while Fixed allows whole pixels up to int.MaxValue.
                    this.numericUpDownWidth.Maximum = 100;
                    this.numericUpDownWidth.DecimalPlaces = 4;
                    return;
            }
        }

        private void comboBoxMeasureIn_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            this.SetNumericUpDownProperties((TableWidthUnitType)this.comboBoxMeasureIn.SelectedValue);
        }

        private void checkBoxPreferredWidth_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            // Both inputs follow the checkbox, so the amount and unit can only be edited while a
            // preferred width is turned on.
            this.numericUpDownWidth.Enabled = this.checkBoxPreferredWidth.IsChecked;
            this.comboBoxMeasureIn.Enabled = this.checkBoxPreferredWidth.IsChecked;
        }
    }
}
