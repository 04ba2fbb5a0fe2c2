/*
 * Represents one run of span text in layout: it stores the text, caches its measured size behind a
 * validity flag, and decides merging and splitting against neighbouring boxes. Setting Text to a
 * different value clears the spell-check result, invalidates the text and layout measure, and
 * raises PropertyChanged. Line breaking uses binary searches over prefix widths. CreateNewFragment
 * measures on the new fragment box itself. The static BinarySearchSplitIndex measures on a scratch
 * box and then rounds to the nearest character boundary using half the width of the boundary
 * character. Update hands new text to the parent paragraph, which rebuilds its boxes.
 */
using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;

namespace Telerik.WinForms.Documents.Layout
{
	public class SpanLayoutBox : InlineLayoutBox, INotifyPropertyChanged
	{
		#region Fields

		/// <summary>
		/// Lock taken only around reads and writes of spellCheckResult.
		/// </summary>
		private readonly object syncRoot = new object();
		private string text;
		/// <summary>
		/// A flagged box refuses to merge in either direction; see ShouldMerge.
		/// </summary>
		private bool isSingleSymbolBox;

		[NonSerialized]
		PropertyChangedEventHandler onPropertyChanged;

		/// <summary>
		/// Set by MeasureText; null before the first measurement, which BaselineOffset reports as
		/// 0.
		/// </summary>
		private BoxMeasurementInfo boxMeasurementInfo;

		/// <summary>
		/// While true, MeasureText returns at once and keeps the old measurement;
		/// InvalidateTextMeasure clears it on a text or associated-element change.
		/// </summary>
		bool isMeasureTextValid;
		/// <summary>
		/// Null means no result yet; cleared whenever the text changes and on Update.
		/// </summary>
		bool? spellCheckResult;

		#endregion

		#region Properties

		public bool IsDecimal
		{
			get;
			set;
		}

		public override bool HasWidthAtTheEndOfLine
		{
			get
			{
				return true;
			}
		}

		public override bool IsReadonly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// One position per character, so empty or null text gives 0.
		/// </summary>
		public override int PositionsCountInBox
		{
			get
			{
				return this.Text.Length;
			}
		}

		internal virtual bool? SpellCheckResult
		{
			get
			{
				lock (this.syncRoot)
				{
					return this.spellCheckResult;
				}
			}
			set
			{
				lock (this.syncRoot)
				{
					this.spellCheckResult = value;
				}
			}
		}

		internal bool IsSingleSymbolBox
		{
			get
			{
				return this.isSingleSymbolBox;
			}
			set
			{
				this.isSingleSymbolBox = value;
			}
		}

		internal bool ShouldAddGapBefore
		{
			get;
			set;
		}
		#endregion

		public SpanLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection, bool isFragment)
			: base(parentElement, collection, isFragment)
		{
		}

		public SpanLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection)
			: this(parentElement, collection, false)
		{
		}

		public SpanLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection, string text)
			: this(parentElement, collection)
		{
			this.text = text;
		}

		/// <summary>
		/// Only text exactly equal to the SPACE, ENTER or TAB constant becomes a
		/// FormattingSymbolLayoutBox. Any other text, including longer strings that contain these
		/// symbols, becomes a plain span box.
		/// </summary>
		public static SpanLayoutBox CreateSpanLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection, string text)
		{
			if (text == FormattingSymbolLayoutBox.SPACE)
			{
				return new FormattingSymbolLayoutBox(parentElement, collection, FormattingSymbols.Space);
			}
			if (text == FormattingSymbolLayoutBox.ENTER)
			{
				return new FormattingSymbolLayoutBox(parentElement, collection, FormattingSymbols.Enter);
			}
			if (text == FormattingSymbolLayoutBox.TAB)
			{
				return new FormattingSymbolLayoutBox(parentElement, collection, FormattingSymbols.Tab);
			}

			return new SpanLayoutBox(parentElement, collection, text);
		}

		#region overrides
		public override bool IsContainerBox
		{
			get 
			{ 
				return false; 
			}
		}

		/// <summary>
		/// The setter compares against the raw field, so assigning an empty string while the field
		/// is null still counts as a change and raises notification.
		/// </summary>
		public override string Text
		{
			get
			{
				return this.text ?? string.Empty;
			}
			set
			{
				if (this.text != value)
				{
					this.text = value;
					this.SpellCheckResult = null;
					this.OnPropertyChanged("Text");
				}
			}
		}

		protected override bool CanCreateLayoutBoxesFromContent
		{
			get
			{
				return false;
			}
		}
        #endregion

        /// <summary>
        /// Gets size of the text
        /// </summary>
        public SizeF DesiredTextSize
		{
			get
			{
				return this.boxMeasurementInfo.Size;
			}
		}

		public Span AssociatedSpan
		{
			get
			{
				return (Span)this.AssociatedDocumentElement;
			}
			set
			{
				this.AssociatedDocumentElement = value;
			}
		}

		public bool IsParagraphSymbol
		{
			get
			{
				return this.IsFormattingSymbol && (this as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.Enter;
			}
		}

        public override float BaselineOffset
        {
			get
			{
				if (this.boxMeasurementInfo == null)
				{
					return 0;
				}

				return this.boxMeasurementInfo.BaselineOffset;
			}
        }

		internal BoxMeasurementInfo MeasurementInfo
		{
			get 
			{
				return this.boxMeasurementInfo;
			}
		}

		internal bool IsMeasureTextValid
		{
			get
			{
				return this.isMeasureTextValid;
			}
		}

		/// <summary>
		/// Merging needs base approval first. It is refused when either side is a single-symbol box
		/// or is associated with a Break. A next span box must also have the same IsDecimal value;
		/// a next box that is not a span merges on base approval alone.
		/// </summary>
		internal override bool ShouldMerge(LayoutBox nextLayoutBox)
		{
			if (base.ShouldMerge(nextLayoutBox))
			{
                if (this.IsSingleSymbolBox)
                {
                    // Linearized text like to linearization a B<image/>T column. if we merge the "B" with the box identifing the image Text would return as a string "BT" 
                    // avoid merging these formatting symbol boxes
                    return false;
                }

				if (this.AssociatedDocumentElement is Break || nextLayoutBox.AssociatedDocumentElement is Break)
				{
					return false;
				}

				SpanLayoutBox span = nextLayoutBox as SpanLayoutBox;
				if (span != null)
				{
                    if (span.IsSingleSymbolBox)
                    {
                        return false;
                    }

					return this.IsDecimal == span.IsDecimal;
				}

				return true;
			}

			return false;
		}

		/// <summary>
		/// Returns an empty fragment box tied to the same document element and collection.
		/// </summary>
		public override LayoutElement CreateLayoutElement()
		{
			return new SpanLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, true);
		}

		#region NotifyPropertyChanged
		/// <summary>
		/// For "Text", both measure caches are invalidated before handlers run, so a handler that
		/// re-measures sees the new text.
		/// </summary>
		protected virtual void OnPropertyChanged(string propName)
		{
			if (propName == "Text")
			{
				this.InvalidateTextMeasure();
				this.InvalidateMeasure();
			}

			if (this.onPropertyChanged != null)
			{
				this.onPropertyChanged(this, new PropertyChangedEventArgs(propName));
			}
		}

		public event PropertyChangedEventHandler PropertyChanged
		{
			// Lock-free subscribe: the combined delegate is swapped in only if the field still
			// holds the value it was built from; otherwise the loop retries, so concurrent
			// subscriptions are not lost.
			add
			{
				PropertyChangedEventHandler handler = this.onPropertyChanged;
				PropertyChangedEventHandler comparand;

				do
				{
					comparand = handler;
					PropertyChangedEventHandler newValue = (PropertyChangedEventHandler)Delegate.Combine(comparand, value);
					handler = System.Threading.Interlocked.CompareExchange(ref this.onPropertyChanged, newValue, comparand);
				}
				while (handler != comparand);
			}
			remove
			{
				PropertyChangedEventHandler handler = this.onPropertyChanged;
				PropertyChangedEventHandler comparand;

				do
				{
					comparand = handler;
					PropertyChangedEventHandler newValue = (PropertyChangedEventHandler)Delegate.Remove(comparand, value);
					handler = System.Threading.Interlocked.CompareExchange(ref this.onPropertyChanged, newValue, comparand);
				}
				while (handler != comparand);
			}
		}
		#endregion

		public override string ToString()
		{
			return "\"" + this.Text + "\"";
		}

		protected override void OnAssociateDocumentElementChanged()
		{
			base.OnAssociateDocumentElementChanged();
			this.InvalidateTextMeasure();
		}

		/// <summary>
		/// Only formatting symbol boxes qualify, and only as line or page breaks.
		/// </summary>
		internal static bool IsAssociatedWithBreak(SpanLayoutBox box)
		{
			if (box is FormattingSymbolLayoutBox)
			{
				return ((FormattingSymbolLayoutBox)box).IsLineBreak || ((FormattingSymbolLayoutBox)box).IsPageBreak;
			}
			return false;
		}

        /// <summary>
        /// Returns false only when the previous sibling is a plain span box that is not a
        /// formatting symbol. Formatting symbols themselves, first boxes, and boxes following a
        /// symbol or any non-span box all start a word.
        /// </summary>
        public bool IsWordStart()
        {
            if (this.IsFormattingSymbol == true)
            {
                return true;
            }

            LayoutBox previousLayoutBox = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(this, null);
            if (previousLayoutBox == null || previousLayoutBox.IsFormattingSymbol == true)
            {
                return true;
            }

            return !(previousLayoutBox is SpanLayoutBox);
        }

        /// <summary>
        /// The desired size is the whole text measured with no substring position, and it is reused
        /// until the text measure is invalidated.
        /// </summary>
        protected override SizeF MeasureOverride(SizeF availableSize)
		{
			this.MeasureText(Core.TextMeasurer.SubStringPosition.None);
			return this.DesiredTextSize;
		}

		/// <summary>
		/// Requires the next box to be a SpanLayoutBox; appending goes through the Text setter and
		/// so invalidates measurement.
		/// </summary>
		public override void MergeWithNext(LayoutBox nextSpanBox)
		{
			this.Text += (nextSpanBox as SpanLayoutBox).Text;
		}

		/// <summary>
		/// Builds one character class from the five symbol constants and returns true if any one of
		/// them occurs anywhere in text.
		/// </summary>
		public static bool ContainsFormattingSymbol(string text)
		{
			string pattern = string.Format(@"[{0}{1}{2}{3}{4}]+", FormattingSymbolLayoutBox.SPACE, FormattingSymbolLayoutBox.ENTER, FormattingSymbolLayoutBox.TAB, FormattingSymbolLayoutBox.LINE_BREAK, FormattingSymbolLayoutBox.PAGE_BREAK);
			return Regex.IsMatch(text, pattern);
		}

		/// <summary>
		/// A box needs at least two characters to be split.
		/// </summary>
		public override bool IsSplittable
		{
			get
			{
                return !string.IsNullOrEmpty(this.text) && this.text.Length > 1;
			}
		}

		/// <summary>
		/// The search returns the index of the last character that fits, and +1 turns it into the
		/// prefix length kept here. Example: "abcdef" at 10 units per character with 35 available
		/// returns 2, so this box keeps "abc" and the fragment gets "def". If nothing fits, middle
		/// is 0; a first-in-line box is then forced to keep one character, and otherwise null is
		/// returned and the text is left as it was. If all the text fits, the fragment gets empty
		/// text.
		/// </summary>
		public override LayoutBox CreateNewFragment(float availableWidth, bool isFirstBoxInLine)
		{
            SpanLayoutBox nextSpanBox = new SpanLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, true);
            nextSpanBox.IsDecimal = this.IsDecimal;

            int middle = 0;
            string input = this.text;
            middle = BinarySearchSplitIndex(nextSpanBox, input, availableWidth) + 1;

			if (middle <= 0 && isFirstBoxInLine)
			{
				middle = 1;
			}

			if (middle > 0)
			{
				this.Text = input.Substring(0, middle);
				nextSpanBox.Text = input.Substring(middle);
                return nextSpanBox;
			}

			return null;
		}

		/// <summary>
		/// splitIndex must lie strictly inside the text. With isBefore, the new box takes the
		/// prefix and goes before this box; otherwise it takes the suffix and goes after. Example:
		/// "hello", 2, isBefore gives a new "he" followed by this box holding "llo".
		/// </summary>
		public void SplitSpanByIndex(int splitIndex, bool isBefore)
		{
			if (splitIndex <= 0 || splitIndex >= this.Text.Length)
			{
				throw new ArgumentOutOfRangeException("splitIndex should be greater than 0 and less than this.Text.Length");
			}

			base.OnElementStructureChanging();
			SpanLayoutBox newSpan = new SpanLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, false);
			newSpan.IsDecimal = this.IsDecimal;

			string text = this.text;
			if (isBefore)
			{
				newSpan.Text = text.Substring(0, splitIndex);
				this.DocumentCollection.AddLeafSiblingBefore(this, newSpan);
				this.Text = text.Substring(splitIndex);
			}
			else
			{
				newSpan.Text = text.Substring(splitIndex);
				this.DocumentCollection.AddLeafSiblingAfter(this, newSpan);
				this.Text = text.Substring(0, splitIndex);
			}
			base.OnElementStructureChanged();
		}

		/// <summary>
		/// Returns a character count: the boundary nearest availableWidth, with character spacing
		/// included. A tab counts as 1 if half its width fits, else 0. After the search, middle is
		/// advanced so that the measured text is always the prefix of length middle. The next
		/// character is then added if half of it still fits, or one character is dropped if even
		/// half would overflow. Example: "abcd" at 10 units each, no spacing, 26 available gives 3;
		/// 24 available gives 2.
		/// </summary>
		internal static int BinarySearchSplitIndex(SpanLayoutBox spanBox, float availableWidth)
		{
			if (spanBox is FormattingSymbolLayoutBox && (spanBox as FormattingSymbolLayoutBox).FormattingSymbol == FormattingSymbols.Tab)
			{
                // when tab is the first symbol in the row and the available width is less that the tab size it will should rendered.
                if (spanBox.ControlBoundingRectangle.Width / 2 <= availableWidth)
                {
                    return 1;
                }

                return 0;
			}			

            string input = spanBox.Text;
            if (string.IsNullOrEmpty(input))
            {
                return 0;
            }
            
			// A scratch box with no collection does the measuring, so the measured box's own text
			// and cached size stay untouched.
			var measurementSpanBox = new SpanLayoutBox((Span)spanBox.AssociatedDocumentElement, null);
			int middle = -1;
            int left = 0;
            int right = input.Length - 1;
            float leftWidth = 0;

            while (left <= right)
            {
                middle = left + ((right - left) >> 1);
                measurementSpanBox.Text = input.Substring(0, middle + 1);
                measurementSpanBox.MeasureText(Core.TextMeasurer.SubStringPosition.Start);
                leftWidth = measurementSpanBox.DesiredTextSize.Width + (middle + 1) * spanBox.CharacterSpacing;

                if (leftWidth <= availableWidth)
                {
                    left = middle + 1;
                }
                else
                {
                    right = middle - 1;
                }
            }

            if (middle + 1 < input.Length)
            {
                middle = middle + 1;
            }
            else
            {
                measurementSpanBox.Text = input.Substring(0, middle);
                measurementSpanBox.MeasureText(Core.TextMeasurer.SubStringPosition.Start);
            }

            leftWidth = measurementSpanBox.DesiredTextSize.Width + middle * spanBox.CharacterSpacing;

            if (availableWidth != leftWidth)
            {
                float leftSideWidth = leftWidth;
                measurementSpanBox.Text = input[middle] + string.Empty;
                var subStringPosition = GetSubstringPosition(middle, measurementSpanBox);
                measurementSpanBox.MeasureText(subStringPosition);
                float middleSymbolWidth = measurementSpanBox.DesiredTextSize.Width / 2;
                if (!spanBox.IsLastInSegment || middle != input.Length - 1)
                {
                    middleSymbolWidth = middleSymbolWidth + spanBox.CharacterSpacing / 2;
                }

                if (leftSideWidth < availableWidth)
                {
                    if (leftSideWidth + middleSymbolWidth <= availableWidth)
                    {
                        middle = middle + 1;
                    }
                }
                else if (leftSideWidth - middleSymbolWidth > availableWidth)
                {
                    middle = middle - 1;
                }
            }

            return Math.Max(middle, 0);
		}

		/// <summary>
		/// Index 0 maps to Start, an index equal to the last index of the scratch box's current
		/// text maps to End, and anything else maps to Middle.
		/// </summary>
		private static Core.TextMeasurer.SubStringPosition GetSubstringPosition(int middle, SpanLayoutBox measurementSpanBox)
		{
			var subStringPosition = Core.TextMeasurer.SubStringPosition.Middle;
			if (middle == 0)
			{
				subStringPosition = Core.TextMeasurer.SubStringPosition.Start;
			}
			else if (middle == measurementSpanBox.Text.Length - 1)
			{
				subStringPosition = Core.TextMeasurer.SubStringPosition.End;
			}

			return subStringPosition;
		}

		/// <summary>
		/// Measures prefixes on spanBox itself, overwriting its text. It returns the index of the
		/// last character whose prefix fits, or -1 when not even the first character fits. If the
		/// last probe overflowed, the step back makes up for it. Example: "ab" at 10 units each
		/// with 5 available probes "a", overflows, and returns -1.
		/// </summary>
		private static int BinarySearchSplitIndex(SpanLayoutBox spanBox, string input, float availableWidth)
		{
			int middle = -1;
			int left = 0, 
                right = input.Length - 1;

			while (left <= right)
			{
				middle = left + ((right - left) >> 1);
				spanBox.Text = input.Substring(0, middle + 1);
				spanBox.MeasureText();
				if (spanBox.DesiredTextSize.Width <= availableWidth)
				{
					left = middle + 1;
				}
				else
				{
					right = middle - 1;
				}
			}

			if (spanBox.DesiredTextSize.Width > availableWidth)
			{
				middle = middle - 1;
			}

			return middle;
		}

        /// <summary>
        /// The parent must be a ParagraphLayoutBox, or the cast throws; the paragraph rebuilds the
        /// boxes starting from this one, and then layout and long-word fragmentation are
        /// invalidated.
        /// </summary>
        public void Update(string text)
		{
            this.SpellCheckResult = null;

            ParagraphLayoutBox paragraphBox = (ParagraphLayoutBox)DocumentStructureCollection.GetParent(this);
			//here, a reference to the exact Span instance is passed to CreateLayoutBoxesFromContent. 
			//The extra parameter in the method signature is done to avoid the reasearch of the Span in Content
			paragraphBox.CreateLayoutBoxesFromContent(this, (Span)this.AssociatedDocumentElement, text, false);
			this.InvalidateLayoutAfterEdit();
			paragraphBox.InvalidateLongWordsFragmentation();
		}

		/// <summary>
		/// Clearing goes through the Text setter, so invalidation and notification happen before
		/// the rebuild.
		/// </summary>
		internal void Update(string text, bool clearTextBeforeUpdate)
		{
			if (clearTextBeforeUpdate)
			{
				this.Text = string.Empty;
			}

			this.Update(text);
		}

		/// <summary>
		/// While the cached result is valid, the call returns whatever subStringPosition is passed;
		/// only the first measurement after an invalidation uses it.
		/// </summary>
		internal void MeasureText(Core.TextMeasurer.SubStringPosition subStringPosition = Core.TextMeasurer.SubStringPosition.None)
		{
			if (this.isMeasureTextValid == true)
			{
				return;
			}

			this.boxMeasurementInfo = this.MeasureTextOverride(subStringPosition);
			this.isMeasureTextValid = true;
		}

        /// <summary>
        /// Measures the raw text field with the formatting of the associated Span; subclasses can
        /// replace how boxes are measured.
        /// </summary>
        protected virtual BoxMeasurementInfo MeasureTextOverride(Core.TextMeasurer.SubStringPosition subStringPosition = Core.TextMeasurer.SubStringPosition.None)
        {
            return RadTextMeasurer.Measure(this.text, (Span)this.AssociatedDocumentElement, subStringPosition);
        }

        public void InvalidateTextMeasure()
		{
			this.isMeasureTextValid = false;
		}

		public override PositionHandler GetPositionHandler()
		{
			return new SpanBoxPositionHandler(this);
		}
	}
}
