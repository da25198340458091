/*
 * Checks that named-licence server keys, the server licence manager, named licences and their
 * blacklist refuse bad or missing input with the expected error codes and messages. Each fact
 * first opens a FermeurMsgBox, because these classes can raise modal message boxes that would
 * otherwise block the run. The Licences collection keeps these facts from running in parallel with
 * the other licence tests.
 */
using System.IO;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    [Collection("Licences")]
    public class LicenceNommeeTests
    {
        [Fact]
        public void CleServeur_NeedsAUncFolderAndAWellFormedKey()
        {
            using var fermeur = new FermeurMsgBox();
            var oCle = new claCleServeurLN();
            // A blank path gives E#0117; a local temp path, not a UNC share, gives E#0118.
            Assert.False(oCle.Generer_CP("  "));
            Assert.Equal("E#0117", oCle.Code_Erreur);
            Assert.False(oCle.Generer_CP(Path.GetTempPath()));
            Assert.Equal("E#0118", oCle.Code_Erreur);
            // A two-group key is malformed and gets E#0102, the code claClePoste also gives a
            // malformed key.
            Assert.False(oCle.Decomposer_et_Valider_CP(Path.Combine(Path.GetTempPath(), "a.vla"), "1ABC-DEFG"));
            Assert.Equal("E#0102", oCle.Code_Erreur);
            Assert.False(oCle.Valide);
        }

        [Fact]
        public void ServeurLN_LocalFolderIsRefused()
        {
            using var fermeur = new FermeurMsgBox();
            var oManager = new claLicenceManagerServeurLN();
            Assert.False(oManager.Charger_Licences_Serveur(Path.GetTempPath()));
            // The message puts the code digits in brackets before the text.
            Assert.Equal("[0118] Clé SLN non valide.", oManager.Message_Erreur);
        }

        [Fact]
        public void LicenceNommee_MissingFileGivesNoLicenceToAnyUser()
        {
            using var fermeur = new FermeurMsgBox();
            var oManager = new claLicenceManagerServeurLN { LIC_IL = 1, LIC_VL = 1 };
            string chemin = Path.Combine(Path.GetTempPath(), "absent.test.vla");
            // Opening a missing file gives a licence that is neither loaded nor valid, and the
            // file is not created, as the last assertion checks.
            ClaLicenceNommee oLicence = oManager.Ouvrir_Fichier_Licence_Application(chemin, false);
            Assert.False(oLicence.Valide);
            Assert.False(oLicence.Fichier_charge);
            Assert.Equal("E#0401", oLicence.Code_Erreur);
            Assert.StartsWith("[0401] ", oLicence.Message_Erreur);

            var oUser = new claUserLN("poste", "utilisateur");
            // The user takes the licence's error message as its own.
            oUser.Valider_User(oLicence);
            Assert.False(oUser.Valide);
            Assert.Equal(oLicence.Message_Erreur, oUser.Message_Erreur);
            oUser.Verifier_Licence(oLicence);
            Assert.False(oUser.Valide);
            Assert.False(File.Exists(chemin));
        }

        [Fact]
        public void BlacklistLN_MissingFileFailsTheLicenceOfIL1Or3()
        {
            using var fermeur = new FermeurMsgBox();
            var oManager = new claLicenceManagerServeurLN();
            ClaLicenceNommee oLicence = oManager.Initialiser_Nouvelle_Licence();
            // With LIC_IL 3 a missing blacklist file fails the licence with E#0505 and clears
            // BL_CP.
            oLicence.LIC_IL = 3;
            oLicence.BL_CP = true;
            Assert.False(new claBlacklistLN().Verifier_cle_SLN(oLicence));
            Assert.Equal("E#0505", oLicence.Code_Erreur);
            Assert.False(oLicence.BL_CP);
            Assert.False(oLicence.Valide);
            // With LIC_IL 2 the missing file does not fail the check.
            oLicence.LIC_IL = 2;
            Assert.True(new claBlacklistLN().Verifier_cle_SLN(oLicence));
        }
    }
}
