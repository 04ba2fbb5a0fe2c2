using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    /// <summary>
    /// Represents a facade object containing the merged properties of the objects related to the cell in the gallery part related to the cells in the table.
    /// </summary>
    public class CellData : INotifyPropertyChanged
    {
        #region Fields

        /// <summary>
        /// Each field is changed only through its property setter, which raises PropertyChanged
        /// with that property's name.
        /// </summary>
        private Color background;
        private Color foreColor;
        private TableGalleryItemBorders borders;
        private Padding rightBorderMargin;
        private Padding bottomBorderMargin;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CellData" /> class.
        /// </summary>
        /// <param name="backgroundColor">The background of the cell.</param>
        /// <param name="foreColor">The fore color of the cell.</param>
        public CellData(Color backgroundColor, Color foreColor)
            : this(backgroundColor, foreColor, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CellData" /> class.
        /// </summary>
        /// <param name="background">The cell background.</param>
        /// <param name="foreColor">The cell forecolor.</param>
        /// <param name="borders">The cell borders</param>
        public CellData(Color background, Color foreColor, TableGalleryItemBorders borders)
            : this(background, foreColor, borders, new Padding(0, 0, 0, 0), new Padding(0, 0, 0, 0))
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CellData" /> class.
        /// </summary>
        /// <param name="background">The cell background.</param>
        /// <param name="foreColor">The cell forecolor.</param>
        /// <param name="borders">The cell borders</param>
        /// <param name="rightBorderMargin">The right cell border margin.</param>
        /// <param name="bottomBorderMargin">The bottom cell border margin.</param>
        public CellData(Color background, Color foreColor, TableGalleryItemBorders borders, Padding rightBorderMargin, Padding bottomBorderMargin)
        {
            // Setting through the properties raises events here too, though no handler can be
            // attached yet.
            this.Background = background;
            this.ForeColor = foreColor;
            this.Borders = borders;
            this.RightBorderMargin = rightBorderMargin;
            this.BottomBorderMargin = bottomBorderMargin;
        }
        #endregion

        #region Properties
        /// <summary>
        /// <see cref="PropertyChangedEventHandler">Property changed handler</see> to support synchronization between controls and supporting binding.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Gets or sets The background of the cell.
        /// </summary>
        /// <value>The background of the cell.</value>
        public Color Background
        {
            get
            {
                return background;
            }
            set
            {
                // Color equality also compares whether a colour is named, so a named colour and an
                // unnamed one with the same ARGB value count as a change and raise the event.
                if (this.background != value)
                {
                    this.background = value;
                    this.OnPropertyChanged("Background");
                }
            }
        }

        /// <summary>
        /// Gets or sets the foreColor of the cell.
        /// </summary>
        /// <value>The foreColor of the cell.</value>
        public Color ForeColor
        {
            get
            {
                return foreColor;
            }
            set
            {
                if (this.foreColor != value)
                {
                    this.foreColor = value;
                    this.OnPropertyChanged("ForeColor");
                }
            }
        }

        /// <summary>
        /// Gets or sets the borders of the cell.
        /// </summary>
        /// <value>The borders of the cell.</value>
        public TableGalleryItemBorders Borders
        {
            get
            {
                return borders;
            }
            set
            {
                // While no borders are held, the value is always stored and the event raised, even
                // when the new value is null as well; otherwise an equal value is ignored.
                if (this.borders == null || !this.borders.Equals(value))
                {
                    this.borders = value;
                    this.OnPropertyChanged("Borders");
                }
            }
        }

        /// <summary>
        /// Gets or sets the right border margin of the cell.
        /// </summary>
        /// <value>The right border margin of the cell.</value>
        public Padding RightBorderMargin
        {
            get
            {
                return rightBorderMargin;
            }
            set
            {
                // Padding is a value type whose Equals compares all four sides, so assigning a
                // margin with the same sides raises nothing.
                if (!this.rightBorderMargin.Equals(value))
                {
                    this.rightBorderMargin = value;
                    this.OnPropertyChanged("RightBorderMargin");
                }
            }
        }

        /// <summary>
        /// Gets or sets the bottom border margin of the cell.
        /// </summary>
        /// <value>The bottom border margin of the cell.</value>
        public Padding BottomBorderMargin
        {
            get
            {
                return bottomBorderMargin;
            }
            set
            {
                if (!this.bottomBorderMargin.Equals(value))
                {
                    this.bottomBorderMargin = value;
                    this.OnPropertyChanged("BottomBorderMargin");
                }
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Copies the properties from.
        /// </summary>
        /// <param name="cellData">The cell data.</param>
        public void CopyPropertiesFrom(CellData cellData)
        {
            // The source must not be null, since its first member access would throw. Each
            // assignment goes through the setters, so only values that differ raise
            // PropertyChanged.
            this.Background = cellData.Background;
            this.ForeColor = cellData.ForeColor;

            if (this.Borders == null)
            {
                // With no borders yet, the source's borders object itself is taken, so both cells
                // then share one instance.
                this.Borders = cellData.Borders;
            }
            else
            {
                // Otherwise the existing borders object is kept and filled from the source, so
                // anyone holding it sees the new values; this class raises no Borders event on
                // this path.
                this.Borders.CopyPropertiesFrom(cellData.Borders);
            }

            this.RightBorderMargin = cellData.RightBorderMargin;
            this.BottomBorderMargin = cellData.BottomBorderMargin;
        }

        private void OnPropertyChanged(string propertyName)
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
