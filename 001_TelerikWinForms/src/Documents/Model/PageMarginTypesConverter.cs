/*
 * Maps each of the five PageMarginTypes values to a fixed Padding. Each Padding is built from inch
 * amounts converted by Unit.InchToDip and truncated to int. Any other value makes ToPadding throw
 * ArgumentException.
 */
using System;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public static class PageMarginTypesConverter
    {
        private static Padding NormalPageMargin = new Padding((int)Unit.InchToDip(1.0));
        private static Padding NarrowPageMargin = new Padding((int)Unit.InchToDip(0.5));
        /// <summary>
        /// Moderate, Wide and Office2003 use the four-value form: 0.75, 2.0 or 1.25 inch in the
        /// first and third places, and 1.0 inch in the second and fourth.
        /// </summary>
        private static Padding ModeratePageMargin = new Padding((int)Unit.InchToDip(0.75), (int)Unit.InchToDip(1.0), (int)Unit.InchToDip(0.75), (int)Unit.InchToDip(1.0));
        private static Padding WidePageMargin = new Padding((int)Unit.InchToDip(2.0), (int)Unit.InchToDip(1.0), (int)Unit.InchToDip(2.0), (int)Unit.InchToDip(1.0));
        private static Padding Office2003PageMargin = new Padding((int)Unit.InchToDip(1.25), (int)Unit.InchToDip(1.0), (int)Unit.InchToDip(1.25), (int)Unit.InchToDip(1.0));

        public static Padding ToPadding(this PageMarginTypes type)
        {
            // Each case returns its stored static field, so every call with the same type gets the
            // value of the same field.
            switch (type)
            {
                case PageMarginTypes.Normal:
                    return NormalPageMargin;
                case PageMarginTypes.Narrow:
                    return NarrowPageMargin;
                case PageMarginTypes.Moderate:
                    return ModeratePageMargin;
                case PageMarginTypes.Wide:
                    return WidePageMargin;
                case PageMarginTypes.Office2003:
                    return Office2003PageMargin;
                default:
                    throw new ArgumentException("Invalid PaperType.");
            }
        }
    }
}
