using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the vertical position of a FloatingBlock in the document.
    /// </summary>
    public class FloatingBlockVerticalPosition
    {
        /// <summary>
        /// Gets or sets the vertical reference for the FloatingBlock position.
        /// </summary>
        [XamlSerializable]
        public VerticalRelativeFrom RelativeFrom
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the position type (alignment or offset) of the FloatingBlock.
        /// </summary>
        [XamlSerializable]
        public PositionValueType ValueType
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the alignment. The FloatingBlock's should be aligned to the specified page element.
        /// </summary>
        [XamlSerializable]
        public RadVerticalAlignment Alignment
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the offset of the FloatingBlock.
        /// </summary>
        [XamlSerializable]
        public double Offset
        {
            get;
            set;
        }

        /// <summary>
        /// The default is an offset of 0 from the paragraph.
        /// </summary>
        public FloatingBlockVerticalPosition()
            : this(VerticalRelativeFrom.Paragraph, 0d)
        {
        }

        public FloatingBlockVerticalPosition(VerticalRelativeFrom relativeFrom, double offset)
        {
            this.RelativeFrom = relativeFrom;
            this.ValueType = PositionValueType.Offset;
            this.Offset = offset;
        }

        /// <summary>
        /// Offset is left at 0 here. It only counts when ValueType is Offset.
        /// </summary>
        public FloatingBlockVerticalPosition(VerticalRelativeFrom relativeFrom, RadVerticalAlignment alignment)
        {
            this.RelativeFrom = relativeFrom;
            this.ValueType = PositionValueType.Alignment;
            this.Alignment = alignment;
        }
    }
}
