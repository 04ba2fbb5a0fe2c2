/*
 * Maps each theme color key (the accents, hyperlinks, text and background) to the palette slot
 * that should supply its color. Twelve fields hold the current mapping, and each starts at the
 * slot that IsDefault and the property attributes treat as its default. GetMappedColor picks the
 * field for the requested key and passes it to GetInternalMappedColor. That method treats a field
 * set to none as "no redirection" and returns the requested key itself. The ShouldSerialize
 * implementation returns the negation of IsDefault, so an unchanged mapping is not written out.
 */
using
 System.Collections.Generic;
 using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model.Themes
{
    [XamlSerializable]
    public class ThemeColorMapping : ISupportShouldSerialize
    {
        /// <summary>
        /// Each field's initializer is repeated in two places: the XamlSerializable argument on its
        /// property and the comparison in IsDefault. A changed default has to be changed in all
        /// three places, or an untouched mapping will stop counting as default.
        /// </summary>
        private ThemeColorsEnum accent1  = ThemeColorsEnum.accent1;
        private ThemeColorsEnum accent2  = ThemeColorsEnum.accent2;
        private ThemeColorsEnum accent3 = ThemeColorsEnum.accent3;
        private ThemeColorsEnum accent4 = ThemeColorsEnum.accent4;
        private ThemeColorsEnum accent5 = ThemeColorsEnum.accent5;
        private ThemeColorsEnum accent6 = ThemeColorsEnum.accent6;
        private ThemeColorsEnum followedHyperlink  = ThemeColorsEnum.followedHyperlink;
        private ThemeColorsEnum hyperlink = ThemeColorsEnum.hyperlink;
        /// <summary>
        /// Text1, Text2, Background1 and Background2 default to the dark1, dark2, light1 and
        /// light2 slots. The text1, text2, background1 and background2 enum values are the keys
        /// that GetMappedColor receives.
        /// </summary>
        private ThemeColorsEnum text1 = ThemeColorsEnum.dark1;
        private ThemeColorsEnum text2 = ThemeColorsEnum.dark2;
        private ThemeColorsEnum background1 = ThemeColorsEnum.light1;
        private ThemeColorsEnum background2 = ThemeColorsEnum.light2;

        [XamlSerializable(ThemeColorsEnum.accent1)]
        public ThemeColorsEnum Accent1
        {
            get
            {
                return this
.accent1;
            }
            // Setters store any enum value without checks. Setting none is allowed, and it makes
            // GetMappedColor return the requested key unchanged.
            set
            {
                this
.accent1 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.accent2)]
        public ThemeColorsEnum Accent2
        {
            get
            {
                return this
.accent2;
            }
            set
            {
                this
.accent2 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.accent3)]
        public ThemeColorsEnum Accent3
        {
            get
            {
                return this
.accent3;
            }
            set
            {
                this
.accent3 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.accent4)]
        public ThemeColorsEnum Accent4
        {
            get
            {
                return this
.accent4;
            }
            set
            {
                this
.accent4 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.accent5)]
        public ThemeColorsEnum Accent5
        {
            get
            {
                return this
.accent5;
            }
            set
            {
                this
.accent5 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.accent6)]
        public ThemeColorsEnum Accent6
        {
            get
            {
                return this
.accent6;
            }
            set
            {
                this
.accent6 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.followedHyperlink)]
        public ThemeColorsEnum FollowedHyperlink
        {
            get
            {
                return this
.followedHyperlink;
            }
            set
            {
                this
.followedHyperlink =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.hyperlink)]
        public ThemeColorsEnum Hyperlink
        {
            get
            {
                return this
.hyperlink;
            }
            set
            {
                this
.hyperlink =
 value;
            }
        }

        /// <summary>
        /// The attribute default here is dark1, not text1, matching the field initializer. Text2,
        /// Background1 and Background2 follow the same pattern with dark2, light1 and light2.
        /// </summary>
        [XamlSerializable(ThemeColorsEnum.dark1)]
        public ThemeColorsEnum Text1
        {
            get
            {
                return this
.text1;
            }
            set
            {
                this
.text1 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.dark2)]
        public ThemeColorsEnum Text2
        {
            get
            {
                return this
.text2;
            }
            set
            {
                this
.text2 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.light1)]
        public ThemeColorsEnum Background1
        {
            get
            {
                return this
.background1;
            }
            set
            {
                this
.background1 =
 value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.light2)]
        public ThemeColorsEnum Background2
        {
            get
            {
                return this
.background2;
            }
            set
            {
                this
.background2 =
 value;
            }
        }

        /// <summary>
        /// True only when all twelve properties still hold their initial values. A single change,
        /// for example Accent2 set to accent5, makes it false and causes the mapping to be
        /// serialized.
        /// </summary>
        public bool IsDefault
        {
            get
            {
                return this
.Accent1 == ThemeColorsEnum.accent1 &&
                    this
.Accent2 == ThemeColorsEnum.accent2 &&
                    this
.Accent3 == ThemeColorsEnum.accent3 &&
                    this
.Accent4 == ThemeColorsEnum.accent4 &&
                    this
.Accent5 == ThemeColorsEnum.accent5 &&
                    this
.Accent6 == ThemeColorsEnum.accent6 &&
                    this
.Hyperlink == ThemeColorsEnum.hyperlink &&
                    this
.FollowedHyperlink == ThemeColorsEnum.followedHyperlink &&
                    this
.Text1 == ThemeColorsEnum.dark1 &&
                    this
.Text2 == ThemeColorsEnum.dark2 &&
                    this
.Background1 == ThemeColorsEnum.light1 &&
                    this
.Background2 == ThemeColorsEnum.light2;
            }
        }

        /// <summary>
        /// Only the accent, hyperlink, text and background keys have cases. Passing dark1, dark2,
        /// light1, light2, none or any other value skips the switch.
        /// </summary>
        public ThemeColorsEnum GetMappedColor(ThemeColorsEnum enumColor)
        {
            // Unmatched keys return this starting value, which is the enum member whose underlying
            // number is zero.
            ThemeColorsEnum result = default(ThemeColorsEnum
);

            switch (enumColor)
            {
                // Example: with Accent1 set to accent4, GetMappedColor(accent1) returns accent4.
                // With Accent1 set to none, it returns accent1.
                case ThemeColorsEnum.accent1:
                    result = this
.GetInternalMappedColor(this.Accent1, enumColor);
                    break;
                case ThemeColorsEnum.accent2:
                    result = this
.GetInternalMappedColor(this.Accent2, enumColor);
                    break;
                case ThemeColorsEnum.accent3:
                    result = this
.GetInternalMappedColor(this.Accent3, enumColor);
                    break;
                case ThemeColorsEnum.accent4:
                    result = this
.GetInternalMappedColor(this.Accent4, enumColor);
                    break;
                case ThemeColorsEnum.accent5:
                    result = this
.GetInternalMappedColor(this.Accent5, enumColor);
                    break;
                case ThemeColorsEnum.accent6:
                    result = this
.GetInternalMappedColor(this.Accent6, enumColor);
                    break;
                case ThemeColorsEnum.followedHyperlink:
                    result = this
.GetInternalMappedColor(this.FollowedHyperlink, enumColor);
                    break;
                case ThemeColorsEnum.hyperlink:
                    result = this
.GetInternalMappedColor(this.Hyperlink, enumColor);
                    break;
                // The background and text keys read fields that default to light and dark slots.
                // With a default mapping, text1 comes back as dark1 and background2 as light2,
                // which are keys that ThemeColors.GetColor resolves.
                case ThemeColorsEnum.background1:
                    result = this
.GetInternalMappedColor(this.Background1, enumColor);
                    break;
                case ThemeColorsEnum.background2:
                    result = this
.GetInternalMappedColor(this.Background2, enumColor);
                    break;
                case ThemeColorsEnum.text1:
                    result = this
.GetInternalMappedColor(this.Text1, enumColor);
                    break;
                case ThemeColorsEnum.text2:
                    result = this
.GetInternalMappedColor(this.Text2, enumColor);
                    break;

            };

            return result;
        }

        /// <summary>
        /// Returns the stored mapping, or the requested key when the stored value is none. No other
        /// value is treated specially, so a mapping to an unrelated key such as hyperlink is
        /// returned as is.
        /// </summary>
        private ThemeColorsEnum GetInternalMappedColor(ThemeColorsEnum internalColorEnum, ThemeColorsEnum passedColorEnum)
        { 
            if (internalColorEnum == ThemeColorsEnum.none)
            {
                return passedColorEnum;
            }
            else
            {
                return internalColorEnum;
            }
        }

        /// <summary>
        /// Returning false when IsDefault holds means a mapping whose twelve values are all
        /// unchanged is left out of serialization.
        /// </summary>
        bool
 ISupportShouldSerialize.ShouldSerialize()
        {
            return !this
.IsDefault;
        }
    }
}
