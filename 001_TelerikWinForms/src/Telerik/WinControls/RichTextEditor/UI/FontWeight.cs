/*
 * Wraps an OpenType weight number. Every comparison, the hash and the text form go through
 * ToOpenTypeWeight, so a default value behaves as weight 400. Named weights come from FontWeights.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The weight (thickness) of a font, on the 1..999 OpenType scale (400 normal, 700 bold).
    /// </summary>
    public struct FontWeight
    {
        private readonly int weight;

        internal FontWeight(int weight)
        {
            this.weight = weight;
        }

        public int ToOpenTypeWeight()
        {
            // A default(FontWeight) holds 0, which is reported as 400, so it equals
            // FontWeights.Normal and has the same hash.
            return weight == 0 ? 400 : weight;
        }

        public static bool operator ==(FontWeight a, FontWeight b)
        {
            return a.ToOpenTypeWeight() == b.ToOpenTypeWeight();
        }

        public static bool operator !=(FontWeight a, FontWeight b)
        {
            return !(a == b);
        }

        public static bool operator <(FontWeight a, FontWeight b)
        {
            return a.ToOpenTypeWeight() < b.ToOpenTypeWeight();
        }

        public static bool operator >(FontWeight a, FontWeight b)
        {
            return a.ToOpenTypeWeight() > b.ToOpenTypeWeight();
        }

        public static bool operator <=(FontWeight a, FontWeight b)
        {
            return a.ToOpenTypeWeight() <= b.ToOpenTypeWeight();
        }

        public static bool operator >=(FontWeight a, FontWeight b)
        {
            return a.ToOpenTypeWeight() >= b.ToOpenTypeWeight();
        }

        public override bool Equals(object obj)
        {
            return obj is FontWeight && this == (FontWeight)obj;
        }

        public override int GetHashCode()
        {
            return ToOpenTypeWeight();
        }

        public override string ToString()
        {
            // Only two names are used, split at 600: SemiBold and Bold print "Bold", and Medium
            // prints "Normal".
            return ToOpenTypeWeight() >= 600 ? "Bold" : "Normal";
        }
    }

    public static class FontWeights
    {
        /// <summary>
        /// Normal and Regular both hold 400, so they compare equal.
        /// </summary>
        public static FontWeight Normal { get { return new FontWeight(400); } }
        public static FontWeight Regular { get { return new FontWeight(400); } }
        public static FontWeight Medium { get { return new FontWeight(500); } }
        public static FontWeight SemiBold { get { return new FontWeight(600); } }
        public static FontWeight Bold { get { return new FontWeight(700); } }
    }
}
