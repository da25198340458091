using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// The placeholder crypto keys make ClaCryptographie show a modal "[Internal error] Longueur
    /// clé erronée !" box. While a test runs, a timer closes every message box from its own thread
    /// (BeginInvoke on the box), so no test waits on one. Counts the boxes it closed.
    /// </summary>
    internal sealed class FermeurMsgBox : IDisposable
    {
        private readonly System.Threading.Timer _Timer;
        public int Nb_Fermees;

        public FermeurMsgBox()
        {
            _Timer = new System.Threading.Timer(_ => f_Fermer(), null, 100, 100);
        }

        private void f_Fermer()
        {
            foreach (Form f in new ArrayList(Application.OpenForms))
            {
                if (f.GetType().FullName.Contains("MessageBox") && f.IsHandleCreated)
                {
                    Form boite = f;
                    boite.BeginInvoke((Action)(() => { if (boite.Visible) { Nb_Fermees++; boite.Close(); } }));
                }
            }
        }

        public void Dispose()
        {
            _Timer.Dispose();
        }
    }

    /// <summary>The abstract root of the licence managers, with the workstation key given.</summary>
    internal sealed class GestionnaireLicenceTest : ClaLicenceManagerRoot
    {
        public GestionnaireLicenceTest(claClePosteRoot p_oClePoste, byte p_IL)
        {
            _oClePoste = p_oClePoste;
            LIC_IL = p_IL;
            LIC_VL = 1;
            LIC_CLV = new string('A', 40);
        }
    }

    [Collection("Licences")]
    public class LicenceTests
    {
        [Fact]
        public void ClePoste_MalformedOrWrongCrcKeyIsRefusedWithItsCode()
        {
            using var fermeur = new FermeurMsgBox();
            var oCP = new claClePoste();
            Assert.False(oCP.Decomposer_CP("ABCD-EFGH"));
            Assert.Equal("E#0102", oCP.Code_Erreur);
            Assert.False(oCP.Decomposer_CP("AAAA-AAAA-AAAA-AAAA-AAAA"));
            Assert.Equal("E#0104", oCP.Code_Erreur);
            Assert.False(oCP.Valide);
            // The placeholder key of claClePosteRoot is refused with its box.
            Assert.True(fermeur.Nb_Fermees >= 1);
        }

        [Fact]
        public void LicenceManager_CannotWriteTheWorkstationKeyFileWithThePlaceholderKey()
        {
            using var fermeur = new FermeurMsgBox();
            // No workstation key file exists: the manager makes one and encrypts it with the
            // placeholder key, which has no algorithm, so no licence manager and no evaluation start.
            var ex = Assert.Throws<ArgumentNullException>(() => new claLicenceManager());
            Assert.Equal("symmetricAlgorithm", ex.ParamName);
        }

        [Fact]
        public void CleActivation_MalformedNotBase32OrWrongCrcKeyIsRefusedWithItsCode()
        {
            using var fermeur = new FermeurMsgBox();
            claClePosteRoot oCP = new claClePoste();
            var oManager = new GestionnaireLicenceTest(oCP, 1);
            var cas = new Dictionary<string, string>
            {
                { "ABCD-1234", "E#0306" },
                { new string('A', 36) + "!", "E#0307" },
                { new string('A', 37), "E#0309" },
            };
            foreach (var cas1 in cas)
            {
                var oCA = new ClaCleActivation(ref oCP, ClaCleActivation.eTypeCleActivation.Monoposte, 1, 1, new string('A', 40), false);
                Assert.False(oCA.Decomposer_CA(ClaCleActivation.Grouper_CA(cas1.Key)));
                Assert.False(oCA.Valider_CA());
                Assert.Equal(cas1.Value, oCA.Code_Erreur);
                oManager.Set_Message_Erreur_CA(ref oCA);
                Assert.StartsWith("[" + cas1.Value.Substring(2) + "] ", oCA.Message_Erreur);
                Assert.Equal("Non Valide", oCA.Texte_Statut);
            }
            // Without the licence's CLV no key is even read.
            var oCA2 = new ClaCleActivation(ref oCP, ClaCleActivation.eTypeCleActivation.Monoposte, 1, 1, "", false);
            Assert.False(oCA2.Decomposer_CA(new string('A', 37)));
            Assert.Equal("E#0313", oCA2.Code_Erreur);
        }

        [Fact]
        public void CleTemporaire_DateOfUseCannotBeWrittenWithThePlaceholderKey()
        {
            using var fermeur = new FermeurMsgBox();
            claClePosteRoot oCP = new claClePoste();
            var oCA = new ClaCleActivation(ref oCP, ClaCleActivation.eTypeCleActivation.Monoposte, 1, 1, new string('A', 40), false);
            Assert.False(new ClaTemporaire(oCA).Autoriser_Cle_Temporaire());
            Assert.False(oCA.Amorcer_CA_Temporaire());
            Assert.False(oCA.Valider_Temporaire());
            Assert.False(oCA.Valide);
        }

        [Fact]
        public void Licence_WithABadKeyNoKeyOrNoWorkstationKeyIsNotValid_AndAFailedSaveAddsNoKey()
        {
            using var fermeur = new FermeurMsgBox();
            claClePosteRoot oCP = new claClePoste();
            ClaLicenceManagerRoot oManager = new GestionnaireLicenceTest(oCP, 2);
            var table = new ArrayList
            {
                new Dictionary<string, string> { { "activation-key", "A-BCDE" }, { "product-code", "2" }, { "product-version", "1" }, { "env-code", "0000" }, { "description", "" } },
                new Dictionary<string, string> { { "activation-key", "A-BCDE" }, { "product-code", "3" }, { "product-version", "1" }, { "env-code", "1234" }, { "description", "" } },
            };
            var oLicence = new ClaLicence(ref oManager, "0000", table);
            Assert.Equal(new ArrayList { "0000" }, oLicence.Get_List_CRCE());

            // Its one key is malformed: the licence is not valid and says why.
            oLicence.Charger_Liste_CA();
            Assert.False(oLicence.Valide);
            Assert.Equal("E#0306", oLicence.Code_Erreur);
            Assert.Equal("[0306] Erreur de saisie de la clé d'activation.", oLicence.Message_Erreur);
            Assert.Equal("Non Valide", Assert.Single(oLicence.Dic_CA.Values).Texte_Statut);

            // The workstation key was never read, so the manager would not even load the keys.
            Assert.False(oLicence.Valider_Licence());
            Assert.Equal("E#0312", oLicence.Code_Erreur);

            var oVide = new ClaLicence(ref oManager, "0000", new ArrayList());
            oVide.Charger_Liste_CA();
            Assert.False(oVide.Valide);
            Assert.Equal("Licence non valide ou non enregistrée.", oVide.Texte_Statut);
            Assert.Null(oVide.Chercher_CA(1, false));

            // The root writes no file: the key is not kept and the licence is not marked changed.
            var oCA = new ClaCleActivation(ref oCP, ClaCleActivation.eTypeCleActivation.Monoposte, 2, 1, new string('A', 40), false);
            Assert.ThrowsAny<Exception>(() => oVide.Ajouter_CA(oCA));
            Assert.Empty(oVide.Dic_CA);
            Assert.False(oManager.LicenceModifiee);
        }

        [Fact]
        public void BlacklistMono_MissingFileFailsTheLicenceOfIL1Or3Only()
        {
            using var fermeur = new FermeurMsgBox();
            claClePosteRoot oCP = new claClePoste();
            foreach (byte il in new byte[] { 1, 3 })
            {
                ClaLicenceManagerRoot oManager = new GestionnaireLicenceTest(oCP, il);
                var oLicence = new ClaLicence(ref oManager, "0000", new ArrayList());
                Assert.False(new claBlacklistMono().Verifier_cle_Monoposte(oLicence));
                Assert.Equal("E#0505", oLicence.Code_Erreur);
                Assert.StartsWith("[0505] ", oLicence.Message_Erreur);
                Assert.Contains("File not found", oLicence.Message_Erreur);
                Assert.False(oLicence.Valide);
            }
            ClaLicenceManagerRoot oManager2 = new GestionnaireLicenceTest(oCP, 2);
            Assert.True(new claBlacklistMono().Verifier_cle_Monoposte(new ClaLicence(ref oManager2, "0000", new ArrayList())));
        }
    }
}
