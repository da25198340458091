/*
 * Opens the two error report screens modally and drives them through ScreenTests.Piloter, nesting
 * a second Piloter call for the detail window each one opens. The outer form is ended with its
 * Abort button, and the returned DialogResult is checked after ShowDialog returns. The SMTP
 * variant is only configured and read, never shown.
 */
using System;
using System.Windows.Forms;
using CalreVo.Kernel;
using Xunit;
using static CalreVo.Kernel.Tests.ScreenTests;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// The error report screens opened the way their callers open them (run under xvfb-run),
    /// driven and closed from a timer (ScreenTests.Piloter).
    /// </summary>
    [Collection("Screens")]
    public class ScreenErreurTests
    {
        [Fact]
        public void Erreur_ShowsTheExceptionOpensItsReportAndEndsWithAbort()
        {
            // As the monitor's OnApplicationError opens it.
            var frm = new frmErreur { AppName = "VAS", Version = "1.0", SmtpServer = "", Source_Exception = "f_Test" };
            frm.Formulaire_Configurer(f_Exception());
            DialogResult resultat = DialogResult.None;
            // The lambda assigns resultat from inside ShowDialog, which blocks until the driving
            // callback presses Abort or Piloter closes the form.
            Piloter<frmErreur>(() => resultat = frm.ShowDialog(), f =>
            {
                Assert.Equal("Erreur logicielle VAS", f.Text);
                Assert.Equal("boum", Ctl<Label>(f, "lbl_Message").Text);
                Assert.Equal("Madame, monsieur,\r\nAfin d'améliorer la qualité de nos produits, pouvez-vous nous indiquer les actions réalisées qui ont induit cette anomalie ?\r\nPar avance merci.",
                    Ctl<Label>(f, "lbl_Declaration").Text);
                Assert.False(Ctl<Button>(f, "btn_OK").Visible);

                // Détails opens the environment report of this error.
                Piloter<frmInfos>(() => Ctl<Button>(f, "btn_Details").PerformClick(), infos =>
                {
                    string l_Texte = Ctl<TextBox>(infos, "txt_Infos").Text;
                    Assert.Contains("Rapport d'erreur VAS", l_Texte);
                    Assert.Contains("Message : boum", l_Texte);
                    Assert.Contains("Source exception : f_Test", l_Texte);
                    Assert.Contains("Version            : 1.0", l_Texte);
                    Ctl<Button>(infos, "btn_Fermer").PerformClick();
                });
                Ctl<Button>(f, "btn_Abort").PerformClick();
            });
            Assert.Equal(DialogResult.Abort, resultat);

            // With an SMTP server the notice on the connection it needs is added.
            var frmSmtp = new frmErreur { AppName = "VAS", SmtpServer = "smtp.example.test" };
            frmSmtp.Formulaire_Configurer(f_Exception());
            Assert.EndsWith("Par avance merci. Vous devez disposer d'une connexion Internet active et votre administrateur doit avoir au préalable configuré un serveur smtp valide.",
                Ctl<Label>(frmSmtp, "lbl_Declaration").Text);
            frmSmtp.Dispose();
        }

        [Fact]
        public void DialogErreur2_ShowsTheClosingNoticeAndItsDetail()
        {
            var frm = new frmDialogErreur2();
            frm.Formulaire_Configurer("VAS", f_Exception());
            DialogResult resultat = DialogResult.None, resultatDetail = DialogResult.None;
            Piloter<frmDialogErreur2>(() => resultat = frm.ShowDialog(), f =>
            {
                Assert.Equal("Anomalie logicielle rencontrée", f.Text);
                Assert.Equal("VAS a rencontré une anomalie logicielle.\r\nL'application va maintenant se terminer.\r\nMerci de contacter le support VAS.",
                    Ctl<Label>(f, "lbl_Message").Text);

                Piloter<frmDetailErreur2>(() => Ctl<Button>(f, "btn_Details").PerformClick(), detail =>
                {
                    Assert.Equal("Détail de l'anomalie", detail.Text);
                    string l_Texte = Ctl<TextBox>(detail, "txt_Infos").Text;
                    Assert.Contains("Rapport d'erreur VAS", l_Texte);
                    Assert.Contains("Message : boum", l_Texte);
                    // Fermer ends the detail with Abort, not the Cancel of its designer.
                    Ctl<Button>(detail, "btn_Fermer").PerformClick();
                    // The detail form is only in scope inside this callback, so its result is
                    // captured here, straight after the Fermer click.
                    resultatDetail = detail.DialogResult;
                });
                Ctl<Button>(f, "btn_Abort").PerformClick();
            });
            Assert.Equal(DialogResult.Abort, resultatDetail);
            Assert.Equal(DialogResult.Abort, resultat);
        }
    }
}
