/*
 * Creates one shared instance of each built-in underline provider in a static constructor and
 * registers each under a string key in RegisteredUnderlineTypes. DecorationUIConverter looks up a
 * provider by that key. It also maps a provider back to its key by comparing references.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Holder for the default underline providers. (all instances are in fact singletons)
    /// </summary>
    public static class UnderlineTypes
    {
        public static readonly NoneLineDecoration None;
        public static readonly LineDecoration Line;
        public static readonly DoubleLineDecoration DoubleLine;
        public static readonly ThickLineDecoration ThickLine;
        public static readonly WaveDecoration Wave;
        public static readonly LineDecoration DottedLine;
        public static readonly LineDecoration DashedLine;
        public static readonly LineDecoration DotDashedLine;
        public static readonly LineDecoration DotDotDashedLine;
        internal static readonly LineDecoration ImeLine;

        /// <summary>
        /// Keys must be unique, since Dictionary.Add throws on a duplicate. The field is internal
        /// and not readonly.
        /// </summary>
        internal static Dictionary<string, IUnderlineUIDecorationProvider> RegisteredUnderlineTypes;

        /// <summary>
        /// Initializes static members of the <see cref="UnderlineTypes"/> class.
        /// </summary>
        static UnderlineTypes()
        {
            None = new NoneLineDecoration();
            Line = new LineDecoration();
            DoubleLine = new DoubleLineDecoration();
            ThickLine = new ThickLineDecoration();
            Wave = new WaveDecoration();

            // The patterned variants are LineDecoration instances built with a dash collection.
            // The LineDecoration constructor calls Freeze on each collection, and its
            // StrokeDashArray getter returns a copy rather than the shared collection.
            DoubleCollection dotted = new DoubleCollection();
            dotted.Add(2);
            dotted.Add(2);
            DottedLine = new LineDecoration(dotted);

            DoubleCollection dashed = new DoubleCollection();
            dashed.Add(8);
            dashed.Add(4);
            DashedLine = new LineDecoration(dashed);

            DoubleCollection dotDashed = new DoubleCollection();
            dotDashed.Add(2);
            dotDashed.Add(2);
            dotDashed.Add(8);
            dotDashed.Add(2);
            DotDashedLine = new LineDecoration(dotDashed);

            DoubleCollection dotDotDashed = new DoubleCollection();
            dotDotDashed.Add(2);
            dotDotDashed.Add(2);
            dotDotDashed.Add(2);
            dotDotDashed.Add(2);
            dotDotDashed.Add(8);
            dotDotDashed.Add(2);
            DotDotDashedLine = new LineDecoration(dotDotDashed);

            // ImeLine uses the same 2,2 pattern as DottedLine but is a separate instance, so a
            // reference lookup maps each one back to its own key. Unlike the public fields, it is
            // internal.
            DoubleCollection imeLine = new DoubleCollection();
            imeLine.Add(2);
            imeLine.Add(2);
            ImeLine = new LineDecoration(imeLine);

            // Registration runs after every field has been assigned, so no entry holds null. Each
            // key repeats the name of its field.
            RegisteredUnderlineTypes = new Dictionary<string, IUnderlineUIDecorationProvider>();
            RegisteredUnderlineTypes.Add("None", None);
            RegisteredUnderlineTypes.Add("Line", Line);
            RegisteredUnderlineTypes.Add("DoubleLine", DoubleLine);
            RegisteredUnderlineTypes.Add("ThickLine", ThickLine);
            RegisteredUnderlineTypes.Add("Wave", Wave);
            RegisteredUnderlineTypes.Add("DottedLine", DottedLine);
            RegisteredUnderlineTypes.Add("DashedLine", DashedLine);
            RegisteredUnderlineTypes.Add("DotDashedLine", DotDashedLine);
            RegisteredUnderlineTypes.Add("DotDotDashedLine", DotDotDashedLine);
            RegisteredUnderlineTypes.Add("ImeLine", ImeLine);
        }
    }
}
