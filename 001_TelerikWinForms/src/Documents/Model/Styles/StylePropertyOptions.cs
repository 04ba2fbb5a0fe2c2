using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Describes how a property value affects the layouting system.
    /// </summary>
    [Flags]
    public enum StylePropertyOptions
    {
        /// <summary>
        /// Flag values; AffectsLayout equals 0x03, which covers both arrange and measure.
        /// </summary>
        None = 0,

        /// <summary>
        /// A change of the measured property will make item arrangement invalid.
        /// </summary>
        AffectsArrange = 0x01,

        /// <summary>
        /// A change of the measured property will make item measurement invalid.
        /// </summary>
        AffectsMeasure = 0x02,

        /// <summary>
        /// A change of the measured property will affect the item layout.
        /// </summary>
        AffectsLayout = AffectsArrange | AffectsMeasure,

        Inherited = 0x04,

        Inheritable = 0x08,

        CanInherit = 0x10,

        NotXamlSerializable = 0x20,

        SkipInStyleDefinitionPersistence = 0x40,

        AffectsBoxesMeasure = 0x80,

        AffectsEntireDocumentLayout = 0x100,

    }
}
