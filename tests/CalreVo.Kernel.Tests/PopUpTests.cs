/*
 * Shows the update notice and pumps the message loop for up to 15 s, recording whether the popup
 * ever sat exactly on the bottom edge of the working area. The popup must end hidden and moved
 * back down to that edge.
 */
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    [Collection("Formulaires")]
    public class PopUpTests
    {
        [Fact]
        public void ShowUpdatePopup_LaNoticeMonteRedescendPuisSeCache()
        {
            new claAutoUpdate().ShowUpdatePopup();
            var oPopup = Application.OpenForms.OfType<frmPopUp>().Last();
            int l_Bas = Screen.PrimaryScreen.WorkingArea.Bottom;
            bool l_EnVue = false;
            var oChrono = Stopwatch.StartNew();
            while (oPopup.Visible && oChrono.ElapsedMilliseconds < 15000)
            {
                Application.DoEvents();
                // The |= keeps the flag true once any poll has seen the fully raised position.
                l_EnVue |= oPopup.Top == l_Bas - oPopup.Height;
                // The short sleep keeps the polling loop from spinning while the popup animates.
                Thread.Sleep(5);
            }
            Assert.True(l_EnVue);
            Assert.False(oPopup.Visible);
            Assert.Equal(l_Bas, oPopup.Top);
            oPopup.Dispose();
        }
    }
}
