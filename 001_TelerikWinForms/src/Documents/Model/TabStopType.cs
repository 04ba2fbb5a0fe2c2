/*
 * Tab stop alignment kinds, plus Clear for removing a stop.
 */
using System;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public enum TabStopType
    {
        Left,
        Center,
        Right,
        Decimal,
        Clear,
    }
}
