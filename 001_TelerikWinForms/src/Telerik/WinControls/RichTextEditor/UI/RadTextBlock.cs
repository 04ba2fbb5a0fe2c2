/*
 * Wraps a single inner TextBlock in a framework element so document layout can position, style and
 * fill it through the IRadTextBlock interface. Each styling setter keeps a cached copy and
 * forwards to the inner TextBlock only when the value changes, comparing with the null-safe Equals
 * helper. Top and Left go to Canvas attached values instead. Text arrives as RunProperties objects
 * whose Runs are appended as inlines, and an attached property on each Run points back to its
 * RunProperties so ReleaseAndClearInlines can return them to an object pool.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.Collections.Generic;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.TextBlocks;

namespace Telerik.WinControls.RichTextEditor.UI
{
    internal class RadTextBlock : FrameworkElement, IRadTextBlock
    {
        /// <summary>
        /// Attached property linking a Run to the RunProperties that owns it. It has no change
        /// callback, so setting it only stores the value.
        /// </summary>
        internal static readonly RadProperty RunPropertiesProperty = RadProperty.RegisterAttached("RunProperties", typeof(RunProperties), typeof(RadTextBlock), new RadPropertyMetadata((PropertyChangedCallback)null));

        internal static RunProperties GetRunProperties(RadObject obj)
        {
            return (RunProperties)obj.GetValue(RunPropertiesProperty);
        }

        internal static void SetRunProperties(RadObject obj, RunProperties value)
        {
            obj.SetValue(RunPropertiesProperty, value);
        }

        /// <summary>
        /// The only child. Every forwarded value, inline and measurement belongs to it, not to this
        /// element.
        /// </summary>
        private readonly TextBlock textBlock;
        private double fontSize;
        private FontFamily fontFamily;
        private FontWeight fontWeight;
        private FontStyle fontStyle;
        private Color foregroundColor;
        /// <summary>
        /// Null means no clip. SetClip compares against it to skip repeated updates.
        /// </summary>
        private Rect? clip;
        private FlowDirection flowDirection;
        private double top;
        private double left;
        private double width;
        private double height;
        private double lineHeight;

        public string Text
        {
            get
            {
                return this.textBlock.Text;
            }
            set
            {
                this.textBlock.Text = value;
            }
        }

        public double FontSize
        {
            get
            {
                return this.fontSize;
            }
            set
            {
                if (!Equals(this.fontSize, value))
                {
                    this.fontSize = value;
                    this.textBlock.FontSize = value;
                }
            }
        }

        public FontFamily FontFamily
        {
            get
            {
                return this.fontFamily;
            }
            set
            {
                if (!Equals(this.fontFamily, value))
                {
                    this.fontFamily = value;
                    this.textBlock.FontFamily = value;
                }
            }
        }

        public FontWeight FontWeight
        {
            get
            {
                return this.fontWeight;
            }
            set
            {
                if (!Equals(this.fontWeight, value))
                {
                    this.fontWeight = value;
                    this.textBlock.FontWeight = value;
                }
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return this.fontStyle;
            }
            set
            {
                if (!Equals(this.fontStyle, value))
                {
                    this.fontStyle = value;
                    this.textBlock.FontStyle = value;
                }
            }
        }

        public Color ForegroundColor
        {
            get
            {
                return this.foregroundColor;
            }
            set
            {
                if (!Equals(this.foregroundColor, value))
                {
                    this.foregroundColor = value;
                    // Each change builds a new System.Drawing SolidBrush from the converted color
                    // for the inner TextBlock.
                    this.textBlock.Foreground = new System.Drawing.SolidBrush((System.Drawing.Color)value);
                }
            }
        }

        public double Top
        {
            get
            {
                return this.top;
            }
            set
            {
                // Unlike the styling setters this uses !=, under which NaN never equals itself, so
                // a NaN Top is written to the Canvas value on every assignment.
                if (this.top != value)
                {
                    this.top = value;
                    // The position is attached to this element, not to the inner TextBlock.
                    Canvas.SetTop(this, value);
                }
            }
        }

        public double Left
        {
            get
            {
                return this.left;
            }
            set
            {
                if (this.left != value)
                {
                    this.left = value;
                    Canvas.SetLeft(this, value);
                }
            }
        }

        double IRadTextBlock.Width
        {
            get
            {
                return this.width;
            }
            set
            {
                // Equals on doubles treats NaN as equal to NaN, so assigning NaN while the width
                // is still at its starting NaN forwards nothing.
                if (!Equals(this.width, value))
                {
                    this.width = value;
                    this.textBlock.Width = value;
                }
            }
        }

        double IRadTextBlock.Height
        {
            get
            {
                return this.height;
            }
            set
            {
                if (!Equals(this.height, value))
                {
                    this.height = value;
                    this.textBlock.Height = value;
                }
            }
        }

        FlowDirection IRadTextBlock.FlowDirection
        {
            get
            {
                return this.flowDirection;
            }
            set
            {
                if (!Equals(this.flowDirection, value))
                {
                    this.flowDirection = value;
                    this.textBlock.FlowDirection = value;
                }
            }
        }

        public double LineHeight
        {
            get
            {
                return this.lineHeight;
            }
            set
            {
                // NaN means default line spacing: clearing both values returns the inner TextBlock
                // to its own defaults. Because NaN != NaN is true, assigning NaN again still runs
                // the clearing.
                if (this.lineHeight != value)
                {
                    this.lineHeight = value;
                    if (double.IsNaN(this.lineHeight))
                    {
                        this.textBlock.ClearValue(TextBlock.LineStackingStrategyProperty);
                        this.textBlock.ClearValue(TextBlock.LineHeightProperty);
                        return;
                    }
                    // A number switches stacking to BlockLineHeight before the height itself is
                    // applied.
                    this.textBlock.LineStackingStrategy = LineStackingStrategy.BlockLineHeight;
                    this.textBlock.LineHeight = this.lineHeight;
                }
            }
        }

        public double LineBaselineOffset
        {
            get
            {
                return this.textBlock.LineBaselineOffset;
            }
            set
            {
                this.textBlock.LineBaselineOffset = value;
            }
        }

        public RadTextBlock()
        {
            this.textBlock = new TextBlock();
            // FontSize and FontFamily go through their setters so the inner TextBlock receives
            // them. Weight, style, color, width, height and line height are only cached, which
            // leaves the TextBlock's own values in place.
            this.FontSize = 16;
            this.FontFamily = new FontFamily("Verdana");
            this.fontWeight = FontWeights.Normal;
            this.fontStyle = FontStyles.Normal;
            this.width = double.NaN;
            this.height = double.NaN;
            this.foregroundColor = Colors.Black;
            this.lineHeight = double.NaN;
            this.Children.Add(this.textBlock);
            this.ShouldHandleMouseInput = true;
        }

        public double GetBaselineOffset()
        {
            // Measures with unlimited space only when the last measure is stale, so BaselineOffset
            // is read from a current layout.
            if (!this.textBlock.IsMeasureValid)
            {
                this.textBlock.Measure((System.Drawing.SizeF)new Size(double.PositiveInfinity, double.PositiveInfinity));
            }
            return this.textBlock.BaselineOffset;
        }

        public double GetBaselineRenderingDifference(double lineBaselineOffset)
        {
            // Always returns zero; the argument is not used.
            return 0d;
        }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            // Keeps the caches in step when FlowDirection, Width, Height or Clip are set on this
            // element itself, since the interface setters write to the inner TextBlock instead.
            if (e.Property == FlowDirectionProperty)
            {
                this.flowDirection = (FlowDirection)e.NewValue;
                return;
            }
            if (e.Property == WidthProperty)
            {
                this.width = (double)e.NewValue;
                return;
            }
            if (e.Property == HeightProperty)
            {
                this.height = (double)e.NewValue;
                return;
            }
            if (e.Property == ClipProperty)
            {
                // Only a RectangleGeometry yields a clip rectangle. Any other geometry, or null,
                // leaves the cache empty.
                RectangleGeometry newValue = e.NewValue as RectangleGeometry;
                if (newValue != null)
                {
                    this.clip = new Rect?((Rect)newValue.Rect);
                    return;
                }
                this.clip = new Rect?();
            }
        }

        /// <summary>
        /// Null-safe equality: two nulls are equal, a null first against a non-null second is not,
        /// and otherwise first.Equals(second) decides. An empty Rect? boxes to null, so two empty
        /// clips count as equal.
        /// </summary>
        public static bool Equals<T>(T first, T second)
        {
            if ((object)first != null || (object)second != null)
            {
                if ((object)first != null)
                {
                    return first.Equals((object)second);
                }
                return false;
            }
            return true;
        }

        protected override System.Drawing.SizeF MeasureOverride(System.Drawing.SizeF availableSize)
        {
            // The desired size is whatever the inner TextBlock asks for in the given space.
            this.textBlock.Measure(availableSize);
            return this.textBlock.DesiredSize;
        }

        protected override System.Drawing.SizeF ArrangeOverride(System.Drawing.SizeF finalSize)
        {
            // The inner TextBlock fills the whole final area from the element's top-left corner.
            this.textBlock.Arrange((System.Drawing.RectangleF)new Rect(new Point(), (Size)finalSize));
            return finalSize;
        }

        public FrameworkElement GetUIElement()
        {
            return (FrameworkElement)this;
        }

        public void SetClip(Rect? newClip)
        {
            // Returns early when the clip is unchanged, including from empty to empty.
            if (Equals(this.clip, newClip))
                return;
            this.clip = newClip;
            if (this.clip.HasValue)
            {
                this.textBlock.Clip = new RectangleGeometry { Rect = (System.Drawing.RectangleF)this.clip.Value };
            }
            else
            {
                // Clearing the value, rather than assigning null, returns the inner clip to its
                // unset state.
                this.textBlock.ClearValue(UIElement.ClipProperty);
            }
        }

        public void ReleaseAndClearInlines(ObjectPool pool)
        {
            // Every inline is cast to Run, and only those carrying RunProperties go back to the
            // pool.
            foreach (Run run in this.textBlock.Inlines)
            {
                RunProperties runProperties = RadTextBlock.GetRunProperties(run);
                if (runProperties != null)
                {
                    // A transparent foreground sends the RunProperties to the translation run
                    // pool. Any other color sends it to the ordinary run pool.
                    ObjectPool.PoolId poolId = ObjectPool.PoolId.TranslationRunEntriesPool;
                    if (runProperties.ForegroundColor != Colors.Transparent)
                    {
                        poolId = ObjectPool.PoolId.RunEntriesPool;
                    }
                    pool.ReleaseObject((object)runProperties, poolId);
                }
            }
            // The inlines are removed only after the loop has released their RunProperties.
            // Styling then returns to the defaults.
            this.textBlock.Inlines.Clear();
            this.ResetToDefaultValues();
        }

        private void ResetToDefaultValues()
        {
            // Goes through the setters so the inner TextBlock is updated too. The constructor, by
            // contrast, only caches weight, style and color.
            this.FontWeight = FontWeights.Normal;
            this.FontStyle = FontStyles.Normal;
            this.ForegroundColor = Colors.Black;
            this.FontSize = 16;
            this.FontFamily = new FontFamily("Verdana");
        }

        public void SetInlines(IEnumerable<IRadRun> runs)
        {
            // Each item must be a RunProperties, and its Run is appended after any existing
            // inlines. To replace content, a caller clears first.
            foreach (Run run in Enumerable.Select<IRadRun, Run>(runs, (Func<IRadRun, Run>)(r => ((RunProperties)r).GetRun())))
            {
                this.textBlock.Inlines.Add(run);
            }
        }

        public bool HasInlines()
        {
            return this.textBlock.Inlines.Count > 0;
        }

        public void ClearInlines()
        {
            this.textBlock.Inlines.Clear();
        }

        protected override bool IsInVisibleClipBounds(System.Drawing.Rectangle clipRectangle)
        {
            // Always reports visible, so this element is never ruled out by the clip rectangle
            // check.
            return true;
        }
    }
}
