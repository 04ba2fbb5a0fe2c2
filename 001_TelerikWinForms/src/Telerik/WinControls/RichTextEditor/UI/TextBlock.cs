/*
 * Lays out and paints a line of text made of Runs, or of the block's own Text when there are no
 * Runs, one character at a time. MeasureOverride measures each character with RadTextMeasurer,
 * adds pair kerning corrections and stores per-letter and per-run layout in runLayoutInfos, keyed
 * by Run, with Run.Empty as the key when there are no Runs. The result is cached until a layout
 * property, the Inlines collection, the available size or the accumulated scale changes.
 * PaintElement remeasures if the cache no longer matches the Runs, then draws through a
 * NativeTextRenderer when the angle is zero, or through Graphics.DrawString when the element is
 * rotated, each run starting where the previous one ended. Complex-script runs are measured and
 * drawn as whole strings rather than letter by letter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Drawing;
using Telerik.WinControls.Paint;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Core.TextMeasurer;
using Telerik.WinForms.Documents.Layout;
using Telerik.Collections.Generic;
using Telerik.WinControls;
using Telerik.WinControls.Data;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class TextBlock : FrameworkElement
    {
        /// <summary>
        /// These registered properties are separate from the FontSize, FontWeight, FontStyle,
        /// LineHeight and LineStackingStrategy CLR properties below, which read and write private
        /// fields rather than GetValue/SetValue.
        /// </summary>
        public static readonly RadProperty FontSizeProperty = RadProperty.Register("FontSize", typeof(float), typeof(TextBlock), new RadPropertyMetadata((object)9));
        public static readonly RadProperty FontFamilyProperty = RadProperty.Register("FontFamily", typeof(FontFamily), typeof(TextBlock), new RadPropertyMetadata(null));
        public static readonly RadProperty FontWeightProperty = RadProperty.Register("FontWeight", typeof(float), typeof(TextBlock), new RadPropertyMetadata((object)0));
        public static readonly RadProperty FontStyleProperty = RadProperty.Register("FontStyle", typeof(FontStyle), typeof(TextBlock), new RadPropertyMetadata((object)FontStyles.Normal));
        public static RadProperty LineHeightProperty = RadProperty.Register("LineHeight", typeof(double), typeof(TextBlock), new RadPropertyMetadata(0));
        public static RadProperty LineStackingStrategyProperty = RadProperty.Register("LineStackingStrategy", typeof(double), typeof(TextBlock), new RadPropertyMetadata(0));
        private FontStyle fontStyle;
        private FontWeight fontWeight;
        private double fontSize;
        private double baseLineOffset;
        private Brush foreground;
        private FontFamily fontFamily;

        private FlowDirection flowDirection;
        private ItemNotifyCollection<Run> inlines;
        private LineStackingStrategy lineStackingStrategy;
        private double lineHeight;
        /// <summary>
        /// NaN means no line baseline is set; DrawGdi applies a vertical correction only when this
        /// holds a number.
        /// </summary>
        private double lineBaselineOffset = double.NaN;
        /// <summary>
        /// Filled by MeasureOverride with one entry per Run, or a single Run.Empty entry when
        /// Inlines is empty. It is read by DrawGdi and DrawGdiPlus and checked by
        /// ValidateRunsAndRunInfos before painting.
        /// </summary>
        private Dictionary<Run, RunLayoutInfo> runLayoutInfos = new Dictionary<Run, RunLayoutInfo>();

        /// <summary>
        /// previousAvailableSize and previousScaleFactor are the cache keys for MeasureOverride.
        /// previousMeasuredSize is the cached result and is also used for text alignment when
        /// drawing. measuredSize is the running total that MeasureRun adds to.
        /// </summary>
        private SizeF previousAvailableSize = SizeF.Empty;
        private SizeF previousMeasuredSize = SizeF.Empty;
        private SizeF measuredSize = SizeF.Empty;
        /// <summary>
        /// Dirty flag for the measure cache. The setters of Text, FontFamily, FlowDirection,
        /// LineHeight, FontStyle, FontWeight and FontSize, and any change to Inlines, set it; it is
        /// cleared only at the end of a full MeasureOverride pass.
        /// </summary>
        private bool cachedPropertiesChanged = true;
        private float previousScaleFactor = -1f;

        /// <summary>
        /// Starts at font size 12 with a black foreground and hooks Inlines changes so that Text
        /// always mirrors the concatenated run texts.
        /// </summary>
        public TextBlock()
        {
            fontStyle = FontStyles.Normal;
            fontWeight = FontWeights.Normal;
            fontSize = 12;
            this.foreground = Brushes.Black;
            this.inlines = new ItemNotifyCollection<Run>();
            this.inlines.CollectionChanged += Inlines_CollectionChanged;
        }

        /// <summary>
        /// Marks the cache dirty and rebuilds Text from the runs in order; runs "Ab" and "c" give
        /// Text "Abc".
        /// </summary>
        private void Inlines_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            cachedPropertiesChanged = true;

            StringBuilder builder = new StringBuilder();
            foreach (Run run in this.Inlines)
            {
                builder.Append(run.Text);
            }
            this.Text = builder.ToString();
        }

        /// <summary>
        /// When it holds a number, DrawGdi shifts the text down by LineBaselineOffset *
        /// fontSizeScale - BaselineOffset.
        /// </summary>
        internal double LineBaselineOffset
        {
            get
            {
                return lineBaselineOffset;
            }
            set
            {
                lineBaselineOffset = value;
            }
        }

        /// <summary>
        /// Marks the cache dirty only when the value actually differs, so assigning the same string
        /// keeps the cached measurement.
        /// </summary>
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                if (this.Text != value)
                {
                    cachedPropertiesChanged = true;
                    base.Text = value;
                }
            }
        }

        public FontFamily FontFamily
        {
            get
            {
                return fontFamily;
            }
            set
            {
                if (fontFamily != value)
                {
                    this.cachedPropertiesChanged = true;
                    fontFamily = value;
                    OnNotifyPropertyChanged(nameof(FontFamily));
                }
            }
        }

        public FlowDirection FlowDirection
        {
            get
            {
                return flowDirection;
            }
            set
            {
                if (flowDirection != value)
                {
                    cachedPropertiesChanged = true;
                    flowDirection = value;
                    OnNotifyPropertyChanged(nameof(FlowDirection));
                }
            }
        }

        /// <summary>
        /// The collection instance never changes; only its contents do, and every change is
        /// reported through Inlines_CollectionChanged.
        /// </summary>
        public ItemNotifyCollection<Run> Inlines
        {
            get
            {
                return inlines;
            }
        }

        public LineStackingStrategy LineStackingStrategy
        {
            get
            {
                return lineStackingStrategy;
            }
            set
            {
                if (lineStackingStrategy != value)
                {
                    lineStackingStrategy = value;
                    OnNotifyPropertyChanged(nameof(LineStackingStrategy));
                }
            }
        }

        public double LineHeight
        {
            get
            {
                return lineHeight;
            }
            set
            {
                if (lineHeight != value)
                {
                    cachedPropertiesChanged = true;
                    lineHeight = value;
                    OnNotifyPropertyChanged(nameof(LineHeight));
                }
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return fontStyle;
            }
            set
            {
                if (fontStyle != value)
                {
                    cachedPropertiesChanged = true;
                    fontStyle = value;
                    OnNotifyPropertyChanged(nameof(FontStyle));
                }
            }
        }

        public FontWeight FontWeight
        {
            get
            {
                return fontWeight;
            }
            set
            {
                if(fontWeight != value)
                {
                    cachedPropertiesChanged = true;
                    fontWeight = value;
                    OnNotifyPropertyChanged(nameof(FontWeight));
                }                
            }
        }

        public double FontSize
        {
            get
            {
                return fontSize;
            }
            set
            {
                if (fontSize != value)
                {
                    cachedPropertiesChanged = true;
                    fontSize = value;
                    OnNotifyPropertyChanged(nameof(FontSize));
                }
            }
        }

        /// <summary>
        /// MeasureOverride writes the backing field directly, without notification, replacing it
        /// with the largest letter baseline offset it finds, so a value set here lasts only until
        /// the next full measure.
        /// </summary>
        public double BaselineOffset
        {
            get
            {
                return baseLineOffset;
            }
            set
            {
                if(baseLineOffset != value)
                {
                    baseLineOffset = value;
                    OnNotifyPropertyChanged(nameof(BaselineOffset));
                }
            }
        }

        /// <summary>
        /// Read only by CreateRunFromBlockProperties, which casts it to SolidBrush; any other brush
        /// type becomes null there, and drawing then falls back to ForeColor.
        /// </summary>
        public Brush Foreground
        {
            get
            {
                return this.foreground;
            }
            set
            {
                if (this.foreground != value)
                {
                    this.foreground = value;
                    this.OnNotifyPropertyChanged(nameof(Foreground));
                }
            }
        }

        /// <summary>
        /// Width is the sum of all letter advances and height is the tallest letter. availableSize
        /// serves only as a cache key, so, for example, measuring with 300x20 and then with 100x20
        /// gives the same size through two full passes.
        /// </summary>
        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            float scale = GetFontSizeTransform();

            // All three must match for a cache hit. A scale change, for example a parent zoom from
            // 1 to 1.5, forces a remeasure because glyphs are measured at FontSize * scale.
            if(!this.cachedPropertiesChanged && availableSize == previousAvailableSize && this.previousScaleFactor == scale)
            {
                //if the available size is the same an no properties have changed use the measured size from the last call of measure.                
                return previousMeasuredSize;
            }

            Telerik.WinForms.Documents.Core.TextMeasurer.RadTextMeasurer measurer = new Telerik.WinForms.Documents.Core.TextMeasurer.RadTextMeasurer();
            this.measuredSize = SizeF.Empty;
            this.runLayoutInfos.Clear();
            // Reset before measuring because MeasureRun only raises baseLineOffset through
            // Math.Max; without the reset, a larger offset from an earlier pass would remain.
            baseLineOffset = 0;

            foreach (Run run in this.Inlines)
            {
                RunLayoutInfo runLayoutInfo = MeasureRun(run, measurer, scale);
                baseLineOffset = Math.Max(baseLineOffset, runLayoutInfo.BaselineOffset);
                // Dictionary.Add throws if the same Run instance appears twice in Inlines.
                this.runLayoutInfos.Add(run, runLayoutInfo);
            }

            if (this.Inlines.Count == 0)
            {
                //we are measuring "properties only" - i.e. there are no Runs at all and the 'Text' is persisted in the block itself. Create new run with the 
                //parent properties.
                var tempRun = this.CreateRunFromBlockProperties();
                RunLayoutInfo runLayoutInfo = MeasureRun(tempRun, measurer, scale);
                baseLineOffset = Math.Max(baseLineOffset, runLayoutInfo.BaselineOffset);
                // Stored under Run.Empty rather than under tempRun because the draw methods build
                // a new temporary run and look it up by this fixed key.
                this.runLayoutInfos.Add(Run.Empty, runLayoutInfo);
            }

            // Recorded only after a full pass, so a pass that throws leaves the previous cache
            // keys in place.
            this.previousMeasuredSize = this.measuredSize;
            this.previousAvailableSize = availableSize;
            this.previousScaleFactor = scale;
            cachedPropertiesChanged = false;

            return this.measuredSize;
        }

        /// <summary>
        /// Measures each character separately at FontSize * fontSizeScale and adds a pair kerning
        /// error scaled by FontSize / 100. For example, a kerning value of 5 at FontSize 20 adds
        /// 1.0 to the first letter of the pair. One LetterLayoutInfo is added per character, so
        /// index i matches the text positions that the draw methods walk.
        /// </summary>
        private RunLayoutInfo MeasureRun(Run run, Telerik.WinForms.Documents.Core.TextMeasurer.RadTextMeasurer measurer, float fontSizeScale)
        {
            RunLayoutInfo runLayoutInfo = new RunLayoutInfo();
            double layoutDpi = 100; //this is the layout dpi used in the documents framework
            bool containsComplexScript = Telerik.WinForms.RichTextEditor.Uniscribe.ContainsComplexScript(run.Text);

            //measure every letter in the run
            for (int i = 0; i < run.Text.Length; i++)
            {
                char currentChar = run.Text[i];
                double widthKerningError = 0;

                // The last character has no following pair, so its kerning error stays 0.
                if (i + 1 < run.Text.Length)
                {
                    widthKerningError = Telerik.WinForms.Documents.Core.TextMeasurer.RadTextMeasurer.GetPairWidthKerningError(string.Format("{0}{1}", currentChar, run.Text[i + 1]), new FontProperties(run.FontFamily, run.FontStyle, run.FontWeight));
                    widthKerningError *= ((double)run.FontSize / layoutDpi);
                }

                var measurementInfo = measurer.MeasureText(new TextProperties(currentChar.ToString(), run.FontSize * fontSizeScale, SubStringPosition.None), new FontProperties(run.FontFamily, run.FontStyle, run.FontWeight));

                // Complex-script runs still record per-letter sizes, but their width and height
                // come from the whole-string measurement after the loop.
                if (!containsComplexScript)
                {
                    this.measuredSize.Width += (float)measurementInfo.Size.Width + (float)widthKerningError;
                    runLayoutInfo.Width += ((float)measurementInfo.Size.Width + (float)widthKerningError);
                }

                // The test covers the whole run text, so a run made only of whitespace adds width
                // but no height and no baseline.
                if (!String.IsNullOrWhiteSpace(run.Text))
                {
                    //New lines don't have size, but set the baseline so we don't skip material when drawing.
                    if (!containsComplexScript)
                    {
                        runLayoutInfo.Height = Math.Max(runLayoutInfo.Height, (float)measurementInfo.Size.Height);
                        measuredSize.Height = Math.Max(measuredSize.Height, (float)measurementInfo.Size.Height);
                    }
                    // The block baseline is the largest letter baseline offset. When drawing, each
                    // letter is moved down by baseLineOffset minus its own offset: with offsets 10
                    // and 12, the block value is 12 and the first letter moves down by 2.
                    baseLineOffset = Math.Max(baseLineOffset, measurementInfo.BaselineOffset);
                }
                //kerning errors are added to the previous letter size. So we don't lose layout information about the kerning errors
                runLayoutInfo.LetterLayoutInfos.Add(new LetterLayoutInfo(measurementInfo.Size, widthKerningError, measurementInfo.BaselineOffset));
            }

            // Measures the whole string twice: once unscaled, then multiplied by the scale, and
            // once at the scaled font size. The ratio of the two widths is used by DrawRunGDI as a
            // horizontal world scale. Example: an unscaled width of 100 at scale 1.5 gives 150,
            // and a scaled measurement of 140 gives a ratio of about 1.07.
            if (containsComplexScript)
            {
                var completeWordTextMeasurementInfo = measurer.MeasureText(new TextProperties(run.Text, run.FontSize, SubStringPosition.None), new FontProperties(run.FontFamily, run.FontStyle, run.FontWeight));
                var completeWordTextMeasurementInfoScaled = measurer.MeasureText(new TextProperties(run.Text, run.FontSize * fontSizeScale, SubStringPosition.None), new FontProperties(run.FontFamily, run.FontStyle, run.FontWeight));

                this.measuredSize.Width += (float)completeWordTextMeasurementInfo.Size.Width * fontSizeScale;
                this.measuredSize.Height = Math.Max(this.measuredSize.Height, (float)completeWordTextMeasurementInfo.Size.Height * fontSizeScale);

                // Assigned rather than added, so any per-letter values are replaced by the
                // whole-string values.
                runLayoutInfo.Width = (float)completeWordTextMeasurementInfo.Size.Width * fontSizeScale;
                runLayoutInfo.Height = (float)completeWordTextMeasurementInfo.Size.Height * fontSizeScale;
                runLayoutInfo.WidthCorrectionRatio = runLayoutInfo.Width / completeWordTextMeasurementInfoScaled.Size.Width;
            }

            // FlowDirection comes from TextProperties built from the run text, not from
            // Run.FlowDirection or the block's FlowDirection.
            var textproperties = new TextProperties(run.Text, run.FontSize * fontSizeScale, SubStringPosition.None);
            runLayoutInfo.FlowDirection = textproperties.FlowDirection;

            return runLayoutInfo;
        }

        /// <summary>
        /// True only when the cache is clean and runLayoutInfos holds exactly one entry per current
        /// Run, or the single Run.Empty entry when there are no Runs; otherwise the draw lookups
        /// could miss a key.
        /// </summary>
        private bool ValidateRunsAndRunInfos()
        {
            if (cachedPropertiesChanged)
            {
                return false;
            }

            if (this.Inlines.Count == 0)
            {
                if (this.runLayoutInfos.Count == 1)
                {
                    //if we don't have runs but have measure info only a let this return here so the next method uses the "temporary" run.
                    return this.runLayoutInfos.ContainsKey(Run.Empty);
                }

                return false;
            }

            if (this.Inlines.Count != this.runLayoutInfos.Count)
            {
                return false;
            }

            foreach (Run inline in this.Inlines)
            {
                if (!runLayoutInfos.ContainsKey(inline))
                {
                    return false;
                }
            }

            return true;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);

            if (!ValidateRunsAndRunInfos())
            {
                // Remeasuring with SizeF.Empty also stores Empty as previousAvailableSize, so the
                // next layout measure with a real size starts a full pass.
                MeasureOverride(SizeF.Empty);
            }

            // Requires UnderlayGraphics to be a System.Drawing.Graphics; for any other type
            // nativeGraphics is null and the next line throws.
            Graphics nativeGraphics = graphics.UnderlayGraphics as System.Drawing.Graphics;
            System.Drawing.Text.TextRenderingHint previousHint = nativeGraphics.TextRenderingHint;
            // The ClearTypeGridFit hint applies only while this block draws; the previous hint is
            // restored afterwards, so other elements on the same Graphics keep theirs.
            nativeGraphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

            // Only the vertical scale is used as the font scale.
            float fontScale = scale.Height;

            if (angle == 0)
            {
                this.DrawGdi(angle, nativeGraphics, fontScale);
            }
            else
            {
                this.DrawGdiPlus(angle, nativeGraphics, fontScale);
            }

            nativeGraphics.TextRenderingHint = previousHint;
        }

        /// <summary>
        /// Starts at the bounding rectangle origin and aligns with the last measured width: a box
        /// 200 wide holding text measured at 120 moves right by 40 for Center and by 80 for Right.
        /// </summary>
        protected virtual void DrawGdi(float angle, Graphics nativeGraphics, float fontSizeScale)
        {
            PointF location = this.ControlBoundingRectangle.Location;

            if (this.TextAlignment == TextAlignment.Center)
            {
                location.X = location.X + (this.ControlBoundingRectangle.Width - this.previousMeasuredSize.Width) / 2;
            }

            if (this.TextAlignment == TextAlignment.Right)
            {
                location.X = location.X + (this.ControlBoundingRectangle.Width - this.previousMeasuredSize.Width);
            }

            if(!double.IsNaN(this.LineBaselineOffset))
            {
                //If we have BaselineOffsetProperty set on a line this will be defined and this reference point will be used to correct the position of the text.
                float yCorrection = (float)(this.LineBaselineOffset * fontSizeScale - this.BaselineOffset);
                // Example: LineBaselineOffset 15 at scale 2 with BaselineOffset 24 moves the text
                // down by 6.
                location.Y += yCorrection;
            }

            NativeTextRenderer renderer = new NativeTextRenderer(nativeGraphics);
            // Runs are drawn in Inlines order, each one starting at the X that the previous
            // DrawRunGDI returned.
            foreach (Run run in this.Inlines)
            {
                RunLayoutInfo runInfo = this.runLayoutInfos[run];
                location = this.DrawRunGDI(run, runInfo, fontSizeScale, location, renderer);
            }

            if (this.Inlines.Count == 0)
            {
                var tempRun = this.CreateRunFromBlockProperties();
                RunLayoutInfo runInfo = this.runLayoutInfos[Run.Empty];
                location = this.DrawRunGDI(tempRun, runInfo, fontSizeScale, location, renderer);
            }

            renderer.Dispose();
        }

        /// <summary>
        /// Creates a pixel-sized font at FontSize * fontSizeScale and tracks width as the running
        /// advance. A left-to-right letter is drawn at the start plus the advance before it. A
        /// right-to-left letter is mirrored from the run's right edge, where offset is the element
        /// Width minus the measured width. Example: with letters of 10 and 8 and offset 0,
        /// left-to-right gives X and X+10, and right-to-left gives X+8 and X.
        /// </summary>
        private PointF DrawRunGDI(Run run, RunLayoutInfo runInfo, float fontSizeScale, PointF location, NativeTextRenderer renderer)
        {
            Color cor = new Color();
            Font font = new Font(run.FontFamily.Source, (float)run.FontSize * fontSizeScale, GetSystemFontStyle(run.FontFamily.Source, run.FontStyle, run.FontWeight), GraphicsUnit.Pixel);

            float width = 0;
            double referenceXPosition = location.X;
            PointF newLocation = location;
            double offset = this.Width - this.measuredSize.Width;

            bool containsComplexScript = Telerik.WinForms.RichTextEditor.Uniscribe.ContainsComplexScript(run.Text);

            for (int i = 0; i < run.Text.Length; i++)
            {
                char character = run.Text[i];

                LetterLayoutInfo letterLayoutInfo = runInfo.LetterLayoutInfos[i];

                // Each letter uses the run's foreground color, or the element's ForeColor when the
                // run has none.
                if (run.Foreground == null)
                {
                    cor = this.ForeColor;
                }
                else
                {
                    cor = run.Foreground.Color;
                }

                width = width + (float)(letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError);

                //This is required when the RTL character is not on the first or the only posiotion alone in the text.
                double x = runInfo.FlowDirection == FlowDirection.LeftToRight ? location.X + width - (letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError) : location.X + offset + runInfo.Width - width;

                // An Opacity of exactly 1 draws opaque text. Any other value sets alpha to Opacity
                // * 255, truncated, so 0.5 gives 127, and draws through DrawTransparentText with a
                // box the size of the letter.
                if (this.Opacity == 1)
                {
                    if (!containsComplexScript)
                        renderer.DrawString(character.ToString(), font, cor, new Point((int)Math.Round(x), (int)Math.Round(location.Y + this.baseLineOffset - letterLayoutInfo.BaselineOffset)));
                    else
                    {
                        // Complex-script runs draw nothing until the last index, then draw the
                        // whole string once at the run start. X is divided by the ratio because
                        // the world scale multiplies it back: a start of 107 with ratio 1.07 is
                        // passed as 100.
                        if (i == run.Text.Length - 1)
                        {
                            renderer.SetWorldScale((float)runInfo.WidthCorrectionRatio, 1);
                            renderer.DrawString(run.Text, font, cor, new Point((int)Math.Round(referenceXPosition / runInfo.WidthCorrectionRatio), (int)Math.Round(location.Y + this.baseLineOffset - letterLayoutInfo.BaselineOffset)));
                            // The scale is reset so later letters and runs are not stretched.
                            renderer.SetWorldScale(1, 1);
                        }
                    }
                }
                else
                {
                    if (!containsComplexScript)
                    {
                        cor = Color.FromArgb((int)(this.Opacity * 255), cor);

                        renderer.DrawTransparentText(character.ToString(), font, cor, new Point((int)Math.Round(x), (int)Math.Round(location.Y + (this.baseLineOffset - letterLayoutInfo.BaselineOffset))), new Size((int)(letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError), (int)letterLayoutInfo.Size.Height));
                    }
                    else
                    {
                        if (i == run.Text.Length - 1)
                        {
                            cor = Color.FromArgb((int)(this.Opacity * 255), cor);

                            renderer.SetWorldScale((float)runInfo.WidthCorrectionRatio, 1);
                            renderer.DrawTransparentText(run.Text, font, cor, new Point((int)Math.Round(referenceXPosition / runInfo.WidthCorrectionRatio), (int)Math.Round(location.Y + (this.baseLineOffset - letterLayoutInfo.BaselineOffset))), new Size((int)runInfo.Width, (int)runInfo.Height));
                            renderer.SetWorldScale(1, 1);
                        }
                    }
                }

                // Plain runs advance one letter at a time; complex-script runs advance by the
                // whole run width once, after the loop.
                if (!containsComplexScript)
                {
                    newLocation.X = newLocation.X + (float)(letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError);
                }
            }

            if (containsComplexScript)
            {
                newLocation.X = newLocation.X + (float)runInfo.Width;
            }

            font.Dispose();


            return newLocation;
        }

        /// <summary>
        /// Translates by half the element size, so drawing at (-w/2, -h/2) lands at the current
        /// transform's origin. Alignment here uses Bounds.Width, and no LineBaselineOffset
        /// correction is applied.
        /// </summary>
        protected virtual void DrawGdiPlus(float angle, Graphics nativeGraphics, float fontSizeScale)
        {
            //translate the drawing canvas in order to be able to draw the text in the correct position with rotation
            PointF location = new PointF(-this.ControlBoundingRectangle.Width / 2, -this.ControlBoundingRectangle.Height / 2);
            PointF r = location;
            nativeGraphics.TranslateTransform(-location.X, -location.Y);

            if (this.TextAlignment == TextAlignment.Center)
            {
                location.X = location.X + (this.Bounds.Width - this.previousMeasuredSize.Width) / 2;
            }

            if (this.TextAlignment == TextAlignment.Right)
            {
                location.X = location.X + (this.Bounds.Width - this.previousMeasuredSize.Width);
            }

            foreach (Run run in this.Inlines)
            {
                RunLayoutInfo runInfo = this.runLayoutInfos[run];

                location = this.DrawRunGDIPlus(run, runInfo, fontSizeScale, location, nativeGraphics);
            }

            if (this.Inlines.Count == 0)
            {
                var tempRun = this.CreateRunFromBlockProperties();
                RunLayoutInfo runInfo = this.runLayoutInfos[Run.Empty];
                location = this.DrawRunGDIPlus(tempRun, runInfo, fontSizeScale, location, nativeGraphics);
            }

            //translate back
            nativeGraphics.TranslateTransform(r.X, r.Y);
        }

        /// <summary>
        /// Uses the run's brush as is at full opacity. Otherwise it builds a SolidBrush with the
        /// adjusted alpha or with ForeColor. Only brushes created here are disposed, so the run's
        /// own brush is never disposed. Positions are rounded to whole pixels even though
        /// DrawString takes PointF. Complex-script text is drawn once, at the run start held in
        /// highestLetter, without the width correction ratio.
        /// </summary>
        private PointF DrawRunGDIPlus(Run run, RunLayoutInfo runInfo, float fontSizeScale, PointF location, Graphics nativeGraphics)
        {
            Font font = new Font(run.FontFamily.Source, (float)run.FontSize * fontSizeScale, GetSystemFontStyle(run.FontFamily.Source, run.FontStyle, run.FontWeight), GraphicsUnit.Pixel);

            float width = 0;
            PointF newLocation = location;
            double offset = this.Width - this.measuredSize.Width;

            Brush brush = run.Foreground;

            bool shouldDisposeBrush = false;

            double highestLetter = location.X;
            bool containsComplexScript = Telerik.WinForms.RichTextEditor.Uniscribe.ContainsComplexScript(run.Text); 

            if (brush == null)
            {
                if (this.Opacity == 1)
                {
                    brush = new SolidBrush(this.ForeColor);
                }
                else
                {
                    brush = new SolidBrush(Color.FromArgb((int)(this.Opacity * 255), this.ForeColor));
                }

                shouldDisposeBrush = true;
            }
            else if (this.Opacity != 1)
            {
                brush = new SolidBrush(Color.FromArgb((int)(this.Opacity * 255), run.Foreground.Color));
                shouldDisposeBrush = true;

            }

            for (int i = 0; i < run.Text.Length; i++)
            {
                char character = run.Text[i];

                LetterLayoutInfo letterLayoutInfo = runInfo.LetterLayoutInfos[i];

                width = width + (float)(letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError);

                //This is required when the RTL character is not on the first or the only posiotion alone in the text.
                double x = runInfo.FlowDirection == FlowDirection.LeftToRight ? location.X + width - (letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError) : location.X + offset + runInfo.Width - width;

                if (!containsComplexScript)
                {
                    nativeGraphics.DrawString(character.ToString(), font, brush, new PointF((int)Math.Round(x), (int)Math.Round(location.Y + (this.baseLineOffset - letterLayoutInfo.BaselineOffset))));
                    newLocation.X = newLocation.X + (float)(letterLayoutInfo.Size.Width + letterLayoutInfo.KerningError);
                }
                else
                    if (i == run.Text.Length - 1)
                    {
                        nativeGraphics.DrawString(run.Text, font, brush, new PointF((int)Math.Round(highestLetter), (int)Math.Round(location.Y + (this.baseLineOffset - letterLayoutInfo.BaselineOffset))));
                    }
            }

            if (containsComplexScript)
            {
                newLocation.X = newLocation.X + (float)runInfo.Width;
            }

            font.Dispose();
            if (shouldDisposeBrush)
            {
                brush.Dispose();
            }

            return newLocation;
        }

        /// <summary>
        /// Builds a new Run from the block's current properties on each call. MeasureOverride and
        /// the draw methods both call it, so their results agree only while those properties stay
        /// unchanged between measure and paint.
        /// </summary>
        private Run CreateRunFromBlockProperties()
        {
            return new Run
            {
                Text = this.Text,
                FontFamily = this.FontFamily,
                FontSize = this.FontSize,
                FontWeight = this.FontWeight,
                Foreground = this.Foreground as SolidBrush,
                FontStyle = this.FontStyle,
                FlowDirection = this.FlowDirection
            };
        }

        /// <summary>
        /// Multiplies ScaleTransform up the parent chain and returns only the height factor: scales
        /// of 1, 2 and 1.5 give 3.
        /// </summary>
        private float GetFontSizeTransform()
        {
            SizeF scale = new SizeF(1, 1);
            var current = (RadElement)this;
            while (current != null)
            {
                scale = new SizeF(scale.Width * current.ScaleTransform.Width, scale.Height * current.ScaleTransform.Height);
                current = current.Parent;
            }
            return scale.Height;
        }

        /// <summary>
        /// The base style is Regular if the family supports it, else Bold, else Italic. Italic is
        /// then added when requested and available, and Bold when the weight is at least Bold and
        /// available. A family with only a bold face therefore yields Bold even for a normal
        /// weight.
        /// </summary>
        private static System.Drawing.FontStyle GetSystemFontStyle(string fontFamily, FontStyle originalStyle, FontWeight weight)
        {

            System.Drawing.FontFamily family = new System.Drawing.FontFamily(fontFamily);

            System.Drawing.FontStyle fontStyleToReturn = family.IsStyleAvailable(System.Drawing.FontStyle.Regular) ? System.Drawing.FontStyle.Regular : family.IsStyleAvailable(System.Drawing.FontStyle.Bold) ? System.Drawing.FontStyle.Bold : System.Drawing.FontStyle.Italic;

            if (((System.Drawing.FontStyle)originalStyle & System.Drawing.FontStyle.Italic) == System.Drawing.FontStyle.Italic && family.IsStyleAvailable(System.Drawing.FontStyle.Italic))
            {
                fontStyleToReturn = fontStyleToReturn | System.Drawing.FontStyle.Italic;
            }

            if (weight >= FontWeights.Bold && family.IsStyleAvailable(System.Drawing.FontStyle.Bold))
            {
                fontStyleToReturn = fontStyleToReturn | System.Drawing.FontStyle.Bold;
            }

            return fontStyleToReturn;
        }

        /// <summary>
        /// Produces, for example, "TextBlock{Hello}"; the doubled braces are format escapes.
        /// </summary>
        public override string ToString()
        {
            return String.Format("TextBlock{{{0}}}", this.Text);
        }

        /// <summary>
        /// Per-character measurement: glyph size, the kerning error added to that letter's advance,
        /// and its baseline offset.
        /// </summary>
        private class LetterLayoutInfo
        {
            public Size Size { get; set; }
            public double KerningError { get; set; }
            public double BaselineOffset { get; set; }
            public LetterLayoutInfo(Size size, double kerningError, double baselineOffset)
            {
                this.Size = size;
                this.KerningError = kerningError;
                this.BaselineOffset = baselineOffset;

            }
        }

        /// <summary>
        /// WidthCorrectionRatio defaults to 1, so runs without complex script are never stretched.
        /// </summary>
        private class RunLayoutInfo
        {
            public List<LetterLayoutInfo> LetterLayoutInfos { get; private set; }
            public FlowDirection FlowDirection { get; set; }
            public double Width { get; set; }
            public double Height { get; set; }
            public double BaselineOffset { get; set; }
            public double WidthCorrectionRatio { get; set; }
            public RunLayoutInfo()
            {
                this.LetterLayoutInfos = new List<LetterLayoutInfo>();
                this.Height = this.Width = 0;
                this.WidthCorrectionRatio = 1;
            }
        }


        /// <summary>
        /// A plain auto-property that does not mark the cache dirty; only Center and Right move the
        /// drawing start, and any other value draws from the left edge.
        /// </summary>
        public TextAlignment TextAlignment { get; set; }
    }
}
