/*
 * Models one selectable border preset (image, border type and description) whose checked state can
 * be driven by other presets it depends on. SetDependingInstances subscribes this instance to each
 * dependency's IsCheckedChanged event. Whenever a dependency's IsChecked setter changes its value,
 * CheckForChanges recomputes this preset's state based on that dependency's priority. SetIsChecked
 * changes the state and raises only PropertyChanged, while the IsChecked setter also raises
 * IsCheckedChanged, so only setter-driven changes reach presets that depend on this one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    public class BorderTypePredefinedSettings : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing state for IsChecked; it is written only through SetIsChecked.
        /// </summary>
        private bool isChecked;

        /// <summary>
        /// Null until SetDependingInstances runs; CheckForChanges reads it, but it only runs from
        /// handlers attached there.
        /// </summary>
        public List<PriorityDependencySettings> DependingInstances { get; private set; }
        public Image BitmapImage { get; set; }
        public BorderTypes BorderType { get; set; }
        public string Description { get; set; }

        public BorderTypePredefinedSettings(Image bitmapImage, BorderTypes borderType, string description)
        {
            BitmapImage = bitmapImage;
            BorderType = borderType;
            Description = description;
        }

        public void SetDependingInstances(List<PriorityDependencySettings> dependingInstances)
        {
            // Must be called before dependencies change state, since only the handlers attached in
            // this loop ever trigger CheckForChanges.
            DependingInstances = dependingInstances;

            foreach (PriorityDependencySettings priorityDependencySettings in DependingInstances)
            {
                priorityDependencySettings.Settings.IsCheckedChanged += new EventHandler(Settings_PropertyChanged);
            }
        }

        public bool IsChecked
        {
            get
            {
                return isChecked;
            }
            set
            {
                if (isChecked != value)
                {
                    // The state and PropertyChanged are updated first, so IsCheckedChanged
                    // listeners already see the new value.
                    SetIsChecked(value);
                    OnIsCheckedChanged();
                }
            }
        }

        public void SetIsChecked(bool isChecked)
        {
            if (this.isChecked != isChecked)
            {
                this.isChecked = isChecked;
                OnPropertyChanged("IsChecked");
            }
        }
        private void Settings_PropertyChanged(object sender, EventArgs e)
        {
            // The sender is the dependency itself, because OnIsCheckedChanged passes this.
            CheckForChanges((BorderTypePredefinedSettings)sender);
        }

        private void CheckForChanges(BorderTypePredefinedSettings settings)
        {
            // Any change on a NoBorders dependency clears it silently and clears this preset
            // through the setter, which notifies presets that depend on this one.
            if (settings.BorderType == BorderTypes.NoBorders)
            {
                settings.SetIsChecked(false);
                this.IsChecked = false;
                return;
            }

            // Only the first entry with the sender's border type decides the outcome; if none
            // matches, or its priority is neither 1 nor 2, nothing changes.
            PriorityDependencySettings secondarySettings = this.DependingInstances.Where(p => p.Settings.BorderType == settings.BorderType && p.Settings.BorderType != BorderTypes.NoBorders).FirstOrDefault();

            if (secondarySettings != null)
            {
                // Priority 1 mirrors the sender's state without raising IsCheckedChanged.
                if (secondarySettings.Priority == 1)
                {
                    this.SetIsChecked(settings.IsChecked);
                    return;
                }

                if (secondarySettings.Priority == 2)
                {
                    // Priority 2 makes this preset checked only when every priority-2 dependency
                    // is checked; with two such entries, checking one while the other is unchecked
                    // sets this to false.
                    var higherPrioritySettings = this.DependingInstances.Where(i => i.Priority == 2).ToArray();
                    if (settings.IsChecked)
                    {
                        foreach (var secondaryBorder in higherPrioritySettings)
                        {
                            if (!secondaryBorder.Settings.IsChecked)
                            {
                                this.IsChecked = secondaryBorder.Settings.IsChecked;
                                return;
                            }
                        }
                        this.IsChecked = settings.IsChecked;
                    }
                    else
                    {
                        // When the sender was unchecked, this preset and every non-NoBorders
                        // priority-1 entry end up false: the first branch writes the sender's
                        // false state, and the second writes the entry's state, which is false
                        // whenever the first branch is skipped.
                        foreach (PriorityDependencySettings dependendingSetting in higherPrioritySettings)
                        {
                            var dependentSecondaryBorders = this.DependingInstances.Where(i => i.Priority == 1 && i.Settings.BorderType != BorderTypes.NoBorders).ToArray();
                            if (dependendingSetting.Settings.IsChecked)
                            {
                                this.SetIsChecked(settings.IsChecked);

                                foreach (var secondaryBorder in dependentSecondaryBorders)
                                {
                                    secondaryBorder.Settings.SetIsChecked(settings.IsChecked);
                                }
                                return;
                            }

                            this.SetIsChecked(dependendingSetting.Settings.IsChecked);

                            foreach (var secondaryBorder in dependentSecondaryBorders)
                            {
                                secondaryBorder.Settings.SetIsChecked(dependendingSetting.Settings.IsChecked);
                            }

                        }
                    }
                }
            }
        }
        #region INotifyPropertyChanged Members

        /// <summary>
        /// Raised only by the IsChecked setter, never by SetIsChecked.
        /// </summary>
        public event EventHandler IsCheckedChanged;
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        private void OnIsCheckedChanged()
        {
            if (this.IsCheckedChanged != null)
            {
                this.IsCheckedChanged(this, EventArgs.Empty);
            }
        }
        #endregion

    }
}
