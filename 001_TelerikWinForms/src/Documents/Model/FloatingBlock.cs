/*
 * Models an object that floats over the page text and sits in the document as an annotation
 * marker. It holds the horizontal and vertical position, margin, overlap flag, wrapping style and
 * side choice, plus one Content element that a subclass fills. Each setter for these values calls
 * InvalidateAssociatedBoxesLayout. EffectiveMargin folds WrappingStyle and TextWrap into one
 * margin, and AffectsLayout tells whether the block moves text at all. CopyPropertiesFromOverride
 * copies all of these values and deep-copies Content.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// TextWrap is the first member, so its value is 0 and a block whose field was never set
    /// reports TextWrap.
    /// </summary>
    public enum WrappingStyle
    {
        TextWrap,
        InFrontOfText,
        BehindText,
        TopAndBottom,
        ThroughText,
        // The dialogs and the DOCX format name the text wrap "square".
        Square = TextWrap
    }

    public abstract class FloatingBlock : AnnotationMarkerBase
    {
        private FloatingBlockHorizontalPosition horizontalPosition;
        private FloatingBlockVerticalPosition verticalPosition;
        private Thickness margin;
        private bool allowOverlap;
        /// <summary>
        /// The single child element. FloatingBlock never assigns it itself, and the Content setter
        /// refuses null, so once assigned it stays non-null.
        /// </summary>
        private DocumentElement content;
        private WrappingStyle wrappingStyle;
        private TextWrap textWrap;

        [XamlCompositePropertySerializable]
        public FloatingBlockHorizontalPosition HorizontalPosition
        {
            get
            {
                return this.horizontalPosition;
            }
            set
            {
                // Null is refused so layout never meets a missing position. The constructor sets
                // both positions, so every block starts paragraph-relative with an offset of 0.
                if (value == null)
                {
                    throw new ArgumentNullException("Value cannot be null");
                }

                this.horizontalPosition = value;

                this.InvalidateAssociatedBoxesLayout();
            }
        }

        [XamlCompositePropertySerializable]
        public FloatingBlockVerticalPosition VerticalPosition
        {
            get
            {
                return this.verticalPosition;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("Value cannot be null");
                }

                this.verticalPosition = value;

                this.InvalidateAssociatedBoxesLayout();
            }
        }

        [XamlSerializable]
        public bool AllowOverlap
        {
            get
            {
                return this.allowOverlap;
            }
            set
            {
                // Layout is invalidated only on a real change, so assigning the same flag again
                // does nothing; Margin, WrappingStyle and TextWrap follow the same rule.
                if (value != this.allowOverlap)
                {
                    this.allowOverlap = value;

                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        [XamlSerializable]
        public Thickness Margin
        {
            get
            {
                return this.margin;
            }
            set
            {
                if (value != this.margin)
                {
                    this.margin = value;
                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        [XamlSerializable]
        public WrappingStyle WrappingStyle
        {
            get
            {
                return this.wrappingStyle;
            }
            set
            {
                if (value != this.wrappingStyle)
                {
                    this.wrappingStyle = value;
                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        [XamlSerializable]
        public TextWrap TextWrap
        {
            get
            {
                return this.textWrap;
            }
            set
            {
                if (value != this.textWrap)
                {
                    this.textWrap = value;
                    this.InvalidateAssociatedBoxesLayout();
                }
            }
        }

        /// <summary>
        /// The margin after wrapping is taken into account: some horizontal sides are replaced by
        /// DocumentDefaultSettings.MAX_MARGIN. With the default Margin (10, 0, 10, 0), TopAndBottom
        /// gives (MAX_MARGIN, 0, MAX_MARGIN, 0). TextWrap with LeftOnly gives (10, 0, MAX_MARGIN,
        /// 0), and with RightOnly it gives (MAX_MARGIN, 0, 10, 0). TextWrap with BothSides, like
        /// the other wrapping styles, gives (10, 0, 10, 0).
        /// </summary>
        internal Thickness EffectiveMargin
        {
            get
            {
                Thickness result;

                if (this.WrappingStyle == WrappingStyle.TopAndBottom)
                {
                    result = new Thickness(DocumentDefaultSettings.MAX_MARGIN, Margin.Top, DocumentDefaultSettings.MAX_MARGIN, Margin.Bottom);
                }
                else if (this.WrappingStyle == WrappingStyle.TextWrap)
                {
                    // Square is an alias of TextWrap, so it also reaches this switch.
                    switch (this.TextWrap)
                    {
                        case TextWrap.BothSides:
                            result = this.Margin;
                            break;
                        case TextWrap.LeftOnly:
                            result = new Thickness(this.Margin.Left, this.Margin.Top, DocumentDefaultSettings.MAX_MARGIN, this.Margin.Bottom);
                            break;
                        case TextWrap.RightOnly:
                            result = new Thickness(DocumentDefaultSettings.MAX_MARGIN, this.Margin.Top, this.Margin.Right, this.Margin.Bottom);
                            break;
                        // While WrappingStyle is TextWrap, any TextWrap value other than the three
                        // handled ones makes reading EffectiveMargin throw.
                        default:
                            throw new NotImplementedException("Unexpected TextWrap: " + this.TextWrap);
                    }
                }
                else
                {
                    // InFrontOfText, BehindText and ThroughText keep the plain Margin.
                    result = this.Margin;
                }

                return result;
            }
        }

        /// <summary>
        /// False only for BehindText and InFrontOfText. TextWrap (Square), TopAndBottom and
        /// ThroughText report true.
        /// </summary>
        public bool AffectsLayout
        {
            get
            {
                return this.WrappingStyle != WrappingStyle.BehindText && this.WrappingStyle != WrappingStyle.InFrontOfText;
            }
        }

        internal DocumentElement Content
        {
            get
            {
                return this.content;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                if (this.content != value)
                {
                    this.content = value;
                }
            }
        }

        /// <summary>
        /// Content is the only child, so walks of the element tree descend into it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        internal override IEnumerable<DocumentElement> HierarchicalChildren
        {
            get
            {
                yield return this.Content;
            }
        }

        public override bool SkipPositionBefore
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Delete, backspace and deleting a selection all report RemoveAnnotation, so the three
        /// cases behave alike for every floating block.
        /// </summary>
        public override AnnotationMarkerDeleteBehavior DeleteBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.RemoveAnnotation;
            }
        }

        public override AnnotationMarkerDeleteBehavior BackspaceBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.RemoveAnnotation;
            }
        }

        public override AnnotationMarkerDeleteBehavior DeleteSelectedBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.RemoveAnnotation;
            }
        }

        /// <summary>
        /// Left and right margins start at 10 and top and bottom at 0. The positions are assigned
        /// through their setters, so those setters also call InvalidateAssociatedBoxesLayout here.
        /// </summary>
        public FloatingBlock()
        {
            this.Margin = new Thickness(10, 0, 10, 0);
            this.HorizontalPosition = new FloatingBlockHorizontalPosition();
            this.VerticalPosition = new FloatingBlockVerticalPosition();
        }

        /// <summary>
        /// Base properties are copied first. The cast throws InvalidCastException for any element
        /// that is not a FloatingBlock.
        /// </summary>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);

            FloatingBlock fromFloatingBlock = (FloatingBlock)fromElement;

            this.HorizontalPosition = fromFloatingBlock.HorizontalPosition;
            this.VerticalPosition = fromFloatingBlock.VerticalPosition;
            this.Margin = fromFloatingBlock.Margin;
            this.AllowOverlap = fromFloatingBlock.AllowOverlap;
            this.WrappingStyle = fromFloatingBlock.WrappingStyle;
            this.TextWrap = fromFloatingBlock.TextWrap;

            // Content is deep-copied rather than shared. When the source has none, this block
            // keeps its current Content, since the setter would refuse null.
            if (fromFloatingBlock.Content != null)
            {
                this.Content = fromFloatingBlock.Content.CreateDeepCopy();
            }
        }

        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            LayoutBox layoutbox = new FloatingBlockLayoutBox(this, documentCollection);
            return layoutbox;
        }

        /// <summary>
        /// Does nothing, because Content is already copied by CopyPropertiesFromOverride.
        /// </summary>
        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
