/*
 * Flag values choosing built-in style sets; the two distinct bits can be combined.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    [Flags]
    public enum BuiltInStylesVersion
    {
        Office2010 = 0x0001,
        Office2013 = 0x0002,
    }
}
