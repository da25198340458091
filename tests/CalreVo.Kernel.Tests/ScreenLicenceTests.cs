using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using CalreVo.Kernel;
using Xunit;
using static CalreVo.Kernel.Tests.ScreenTests;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// The licence screens that take the root manager, with the fixture of LicenceTests (no
    /// workstation key, placeholder crypto keys). frmConfiguration and frmConfigLicenceNommee take
    /// a claLicenceManager, whose constructor refuses here (LicenceTests), so they are not opened.
    /// </summary>
    [Collection("Screens")]
    public class ScreenLicenceTests
    {
        private static ClaLicence f_Licence(out ClaLicenceManagerRoot p_oManager)
        {
            claClePosteRoot oCP = new claClePoste();
            p_oManager = new GestionnaireLicenceTest(oCP, 2) { Nom_Produit = "Elnovia", Nom_Version = "V1" };
            var table = new ArrayList
            {
                new Dictionary<string, string> { { "activation-key", "A-BCDE" }, { "product-code", "2" }, { "product-version", "1" }, { "env-code", "0000" }, { "description", "" } },
            };
            var oLicence = new ClaLicence(ref p_oManager, "0000", table);
            oLicence.Charger_Liste_CA();
            return oLicence;
        }

        [Fact]
        public void Licence_ShowsTheRefusedLicenceAndAllowsNoNewKey()
        {
            using var fermeur = new FermeurMsgBox();
            ClaLicence oLicence = f_Licence(out ClaLicenceManagerRoot oManager);
            var frm = new frmLicence(ref oManager, ref oLicence, "Volume Elnovia", true) { Msg_Complement = "Complément" };
            DialogResult resultat = DialogResult.None;
            Piloter<frmLicence>(() => resultat = frm.ShowDialog(), f =>
            {
                Assert.Equal("Détail de la licence", f.Text);
                Assert.Equal("Volume Elnovia", Ctl<Label>(f, "lbl_App").Text);
                Assert.Equal("Elnovia", Ctl<Label>(f, "lbl_Produit").Text);
                Assert.Equal("V1", Ctl<Label>(f, "lbl_Version").Text);
                Assert.Equal("0000", Ctl<Label>(f, "lbl_CRCE").Text);
                // No workstation key: its blocks are blank and it cannot be copied.
                Assert.Equal("", Ctl<Label>(f, "lbl_cp0").Text);
                Assert.False(Ctl<Button>(f, "btn_CopierCP").Visible);
                // The malformed key is no key of part 1: nothing to open.
                Assert.Equal("< Pas de licence >", Ctl<Label>(f, "lbl_Desc_P").Text);
                Assert.False(Ctl<Button>(f, "btn_CA_Perm").Visible);
                Assert.False(Ctl<Button>(f, "btn_CA_Temp").Visible);
                Assert.Equal("Licence non valide ou non enregistrée.\r\n[0306] Erreur de saisie de la clé d'activation.\r\nComplément\r\n"
                    + "(Vos droits d'accès ne sont pas suffisants pour saisir une nouvelle licence.)", Ctl<Label>(f, "lbl_Retour").Text);
                // No writable licence file and no valid workstation key: no new licence.
                Assert.False(Ctl<Button>(f, "btn_Nouvelle_CA").Enabled);
                Ctl<Button>(f, "btn_Fermer").PerformClick();
            });
            Assert.Equal(DialogResult.Cancel, resultat);
        }

        [Fact]
        public void CleActivation_OpensEmptyToEnterAKeyOrShowsARefusedKeyReadOnly()
        {
            using var fermeur = new FermeurMsgBox();
            ClaLicence oLicence = f_Licence(out ClaLicenceManagerRoot oManager);

            // As frmConfiguration and frmLicence's "Nouvelle licence" open it.
            var frm = new frmCleActivation(ref oManager, null, null, "Volume Elnovia", true);
            frm.Formulaire_Configurer();
            DialogResult resultat = DialogResult.None;
            Piloter<frmCleActivation>(() => resultat = frm.ShowDialog(), f =>
            {
                Assert.Equal("Saisie d'une nouvelle Clé d'Activation", f.Text);
                Assert.Equal("Clé d'Activation :", Ctl<Label>(f, "lbl_CA").Text);
                Assert.True(Ctl<TextBox>(f, "txt_ca1_L").Enabled);
                Assert.False(Ctl<TextBox>(f, "txt_ca2_L").Visible);
                Assert.Equal("Licence enregistrée le " + DateTime.Today.ToShortDateString(), Ctl<TextBox>(f, "txt_Desc").Text);
                // Nothing to save before a key is checked, nothing to delete.
                Assert.False(Ctl<Button>(f, "btn_OK").Enabled);
                Assert.False(Ctl<Button>(f, "btn_Supprimer").Visible);
                Ctl<Button>(f, "btn_Fermer").PerformClick();
            });
            Assert.Equal(DialogResult.Cancel, resultat);

            // As frmLicence opens one of the licence's keys, here one its CRC refuses.
            claClePosteRoot oCP = oManager.ClePoste;
            var oCA = new ClaCleActivation(ref oCP, ClaCleActivation.eTypeCleActivation.Monoposte, 2, 1, oManager.LIC_CLV, false);
            oCA.Decomposer_CA(ClaCleActivation.Grouper_CA(new string('A', 37)));
            oManager.Set_Message_Erreur_CA(ref oCA);
            var frmCle = new frmCleActivation(ref oManager, oLicence, oCA, "Volume Elnovia", false);
            frmCle.Formulaire_Configurer();
            Piloter<frmCleActivation>(() => frmCle.ShowDialog(), f =>
            {
                Assert.Equal("Clé d'Activation", f.Text);
                Assert.Equal("A", Ctl<TextBox>(f, "txt_ca1_L").Text);
                Assert.Equal("AAAA", Ctl<TextBox>(f, "txt_ca1_8").Text);
                Assert.False(Ctl<TextBox>(f, "txt_ca1_L").Enabled);
                Assert.StartsWith("[0309] ", Ctl<Label>(f, "lbl_Retour").Text);
                Assert.False(Ctl<Button>(f, "btn_OK").Enabled);
                Assert.False(Ctl<Button>(f, "btn_Supprimer").Enabled);
            });
        }
    }
}
