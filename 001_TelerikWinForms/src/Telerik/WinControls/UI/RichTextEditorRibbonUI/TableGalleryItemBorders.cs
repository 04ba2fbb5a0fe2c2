/*
 * Holds the four edge borders of a gallery table item and raises PropertyChanged with the edge's
 * name when one of them is set to a different value. Each setter compares the stored border with
 * the new one through Border.Equals, and only assigns and notifies when they differ; a null stored
 * edge always counts as different. The constructor and CopyPropertiesFrom both go through the
 * setters, so each edge they change raises its own notification.
 */
using System;
using Telerik.WinForms.Documents.Model;
using System.ComponentModel;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    public class TableGalleryItemBorders : INotifyPropertyChanged
    {
        private Border left;
        private Border top;
        private Border right;
        private Border bottom;

        public TableGalleryItemBorders(Border left, Border top, Border right, Border bottom)
        {
            this.Left = left;
            this.Top = top;
            this.Right = right;
            this.Bottom = bottom;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public Border Left
        {
            get
            {
                return this.left;
            }
            set
            {
                // While the stored edge is null the setter always assigns and notifies, even when
                // value is also null; otherwise Equals decides. Top, Right and Bottom follow the
                // same rule.
                if (this.left == null || !this.left.Equals(value))
                {
                    this.left = value;
                    this.OnPropertyChanged("Left");
                }
            }
        }

        public Border Top
        {
            get
            {
                return this.top;
            }
            set
            {
                if (this.top == null || !this.top.Equals(value))
                {
                    this.top = value;
                    this.OnPropertyChanged("Top");
                }
            }
        }

        public Border Right
        {
            get
            {
                return this.right;
            }
            set
            {
                if (this.right == null || !this.right.Equals(value))
                {
                    this.right = value;
                    this.OnPropertyChanged("Right");
                }
            }
        }

        public Border Bottom
        {
            get
            {
                return this.bottom;
            }
            set
            {
                if (this.bottom == null || !this.bottom.Equals(value))
                {
                    this.bottom = value;
                    this.OnPropertyChanged("Bottom");
                }
            }
        }

        /// <summary>
        /// Copies edge by edge in Left, Top, Right, Bottom order, so listeners get one notification
        /// per differing edge and none for equal ones.
        /// </summary>
        public void CopyPropertiesFrom(TableGalleryItemBorders other)
        {
            this.Left = other.Left;
            this.Top = other.Top;
            this.Right = other.Right;
            this.Bottom = other.Bottom;
        }

        /// <summary>
        /// Raises nothing when there are no subscribers.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
