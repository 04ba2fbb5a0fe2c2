/*
 * A quick access toolbar button element that reports RadButtonElement as its theme type, so it
 * takes standard button styling.
 */
using System;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    public class RichTextEditorQuickAccessToolbarButtonElement : RadButtonElement
    {
        protected override Type ThemeEffectiveType
        {
            get
            {
                return typeof(RadButtonElement);
            }
        }
        public RichTextEditorQuickAccessToolbarButtonElement()
        {
            
        }
    }
}
