using System;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// The layout state flags of a layout element.
    /// </summary>
    [Flags]
    public enum DocumentElementStates
    {
        None = 0,
        MeasureDirtyStateKey = 1 << 0,
        ArrangeDirtyStateKey = 1 << 1,
        MeasureInProgressStateKey = 1 << 2,
        ArrangeInProgressStateKey = 1 << 3,
        NeverMeasuredStateKey = 1 << 4,
        NeverArrangedStateKey = 1 << 5,
        MeasureDuringArrangeStateKey = 1 << 6,
        InvalidateOnArrangeStateKey = 1 << 7,
        BypassLayoutPoliciesStateKey = 1 << 8,
        MeasureWithoutParentNotification = 1 << 9,
    }
}
