/*
 * An immutable color value made of cyan, magenta, yellow, key and alpha components, each passed
 * through MathUtilities.Clamp with bounds 0 and 1 when constructed. Equality, through both
 * operators and both Equals overloads, funnels into AreEqual, which compares all five components
 * exactly.
 */
using System.Diagnostics;
namespace Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas
{
    [DebuggerDisplay("{Cyan} {Magenta} {Yellow} {Key} {Alpha}")]
    public struct CmykaColor
    {
        readonly double alpha;
        readonly double cyan;
        readonly double key;
        readonly double magenta;
        readonly double yellow;
        /// <summary>
        /// Every component, alpha included, is clamped with the same bounds and the same extra
        /// argument 5, so all five share one range.
        /// </summary>
        public CmykaColor(double cyan, double magenta, double yellow, double key, double alpha)
        {
            this.cyan = MathUtilities.Clamp(cyan, 0d, 1d, 5);
            this.magenta = MathUtilities.Clamp(magenta, 0d, 1d, 5);
            this.yellow = MathUtilities.Clamp(yellow, 0d, 1d, 5);
            this.key = MathUtilities.Clamp(key, 0d, 1d, 5);
            this.alpha = MathUtilities.Clamp(alpha, 0d, 1d, 5);
        }
        public double Alpha
        {
            get
            {
                return this.alpha;
            }
        }
        public double Cyan
        {
            get
            {
                return this.cyan;
            }
        }
        public double Key
        {
            get
            {
                return this.key;
            }
        }
        public double Magenta
        {
            get
            {
                return this.magenta;
            }
        }
        public double Yellow
        {
            get
            {
                return this.yellow;
            }
        }
        /// <summary>
        /// For two struct values the comparison ends in AreEqual, the same test Equals uses, so ==
        /// and Equals agree.
        /// </summary>
        public static bool operator ==(CmykaColor instance1, CmykaColor instance2)
        {
            if (ReferenceEquals(instance1, instance2))
            {
                return true;
            }
            if ((object)instance1 == null || (object)instance2 == null)
            {
                return false;
            }
            return AreEqual(instance1, instance2);
        }
        public static bool operator !=(CmykaColor instance1, CmykaColor instance2)
        {
            return !(instance1 == instance2);
        }
        public override bool Equals(object obj)
        {
            // A null or an object of any other type is never equal; a boxed CmykaColor is unboxed
            // and compared field by field.
            if (obj == null || !(obj is CmykaColor))
                return false;
            CmykaColor objectToCompare = (CmykaColor)obj;
            return AreEqual(this, objectToCompare);
        }
        public bool Equals(CmykaColor otherInstance)
        {
            return AreEqual(this, otherInstance);
        }
        public override int GetHashCode()
        {
            // Equal colors produce equal hashes, since the hash is built only from the five
            // components that AreEqual compares.
            return (int)this.Cyan ^ (int)this.Magenta ^ (int)this.Yellow ^ (int)this.Key ^ (int)this.Alpha;
        }
        private static bool AreEqual(CmykaColor instance1, CmykaColor instance2)
        {
            // Doubles are compared with == and no tolerance, so components that differ only by
            // rounding, such as 0.1 + 0.2 against 0.3, make the colors unequal.
            if (instance1.Cyan == instance2.Cyan &&
                instance1.Magenta == instance2.Magenta &&
                instance1.Yellow == instance2.Yellow &&
                instance1.Key == instance2.Key &&
                instance1.Alpha == instance2.Alpha)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
