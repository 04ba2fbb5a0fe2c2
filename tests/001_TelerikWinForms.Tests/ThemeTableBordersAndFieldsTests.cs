using Telerik.WinForms.Documents.Model.Themes;
using Xunit;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The theme's colour slots as a document asks for them.
    /// </summary>
    public class ThemeTableBordersAndFieldsTests
    {
        [Fact]
        public void DefaultThemeGivesTheSecondBackgroundItsLight2Colour()
        {
            Theme theme = new Theme();
            Color color;
            Assert.True(theme.GetColor(ThemeColorsEnum.background2, out color));
            Assert.Equal(theme.ThemeColors.Light2, color);
        }
    }
}
