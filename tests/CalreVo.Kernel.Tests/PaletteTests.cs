/*
 * Checks that the colour picker, configured with the default palette and a start colour,
 * preselects the nearest palette entry. Colours are compared by ARGB value because Color equality
 * also compares names, so Color.Red and an equal FromArgb colour would not be equal.
 */
using System.Drawing;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    [Collection("Formulaires")]
    public class PaletteTests
    {
        [Fact]
        public void ColorPicker_PartDeLaCouleurDeLaPaletteLaPlusProche()
        {
            var oPalette = new claPalette();
            using (var oForm = new frmColorPicker())
            {
                oForm.Formulaire_Configurer(oPalette, Color.FromArgb(250, 12, 8));
                Assert.Equal(Color.Red.ToArgb(), oForm.CouleurChoisie.ToArgb());
            }
            using (var oForm = new frmColorPicker())
            {
                oForm.Formulaire_Configurer(oPalette, Color.White);
                Assert.Equal(Color.White.ToArgb(), oForm.CouleurChoisie.ToArgb());
            }
        }
    }
}
