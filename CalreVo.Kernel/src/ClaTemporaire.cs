/*
 * Keeps an encrypted, machine-bound record of the last day a temporary key was used, so that a use
 * on an earlier day is refused. Autoriser_Cle_Temporaire reads the per-product file, decrypts and
 * checks it, compares its date with today, then rewrites it with today's date, while Amorcer_DDUT
 * only writes. The encrypted text passes through _Cle_DDUT between the file steps and the cipher
 * steps, and each failure leaves a code in Code_Erreur.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    public class ClaTemporaire
    {
        private ClaCleActivation _oCA;
        private string _Cle_DDUT;
        private DateTime _DDUT;
        private string _Path_Fichier_DDUT;
        /// <summary>
        /// The cipher key is LIC_IL's text, then this constant, then LIC_VL's text, with
        /// CLE_VECTEUR_DDUT as the vector. Both f_Crypter_DDUT and f_Decrypter_DDUT build it this
        /// way, so changing either constant makes existing files fail to decrypt, which gives
        /// E#0252.
        /// </summary>
        private const string CLE_CRYPTO22 = "CHANGE_ME_CRYPTO_KEY=";
        private const string CLE_VECTEUR_DDUT = "CHANGEME";
        private ClaRegistryBase _RegistryBase = new ClaRegistryBase();
        private string _Code_Erreur = "";
        public ClaTemporaire(ClaCleActivation p_oCA)
        {
            this._oCA = p_oCA;
            this._Cle_DDUT = "";
            this._DDUT = DateTime.MinValue;
            this._Path_Fichier_DDUT = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + @"\VirtualKernel";
            // Dir returns an empty string when the directory is absent, so the directory is
            // created here before any file is written into it.
            if (String.IsNullOrEmpty(FileSystem.Dir(this._Path_Fichier_DDUT, FileAttribute.Directory)))
                FileSystem.MkDir(this._Path_Fichier_DDUT);
            // The file name is DDUT followed by the product key built from LIC_IL and LIC_VL, so
            // each such pair gets its own file.
            this._Path_Fichier_DDUT = this._Path_Fichier_DDUT + @"\DDUT" + ClaLicenceManagerRoot.Construire_Cle_Produit(this._oCA.LIC_IL, this._oCA.LIC_VL);
            this._Code_Erreur = "";
        }
        ~ClaTemporaire()
        {
        }
        public string Code_Erreur
        {
            get
            {
                return this._Code_Erreur;
            }
        }
        public bool Amorcer_DDUT()
        {
            return this.f_Ecrire_DDUT();
        }
        public bool Autoriser_Cle_Temporaire()
        {
            if (!this.f_Lire_DDUT())
                return false;
            // With no file, _DDUT is still DateTime.MinValue, so this test is false and today's
            // date is written.
            if (DateTime.Today < this._DDUT)
            {
                this._Code_Erreur = "E#0253";
                return false; // Demande en avance
            }
            return this.f_Ecrire_DDUT();
        }
        private bool f_Lire_DDUT()
        {
            if (this.f_Lire_DDUT_Fichier())
            {
                if (!this.f_Decrypter_DDUT())
                {
                    this._Code_Erreur = "E#0252";
                    return false; // La clé n'est pas valable
                }
                return true;
            }

            // A missing or blank file is not an error: the caller goes on to write a fresh record.
            return true; // Pas de fichier, donc pas de contrôle
        }
        private bool f_Ecrire_DDUT()
        {

            return f_Crypter_DDUT() && f_Ecrire_DDUT_Fichier();
        }
        private bool f_Crypter_DDUT()
        {
            string ChaineACrypter;
            ClaCryptographie oCryptographie = new ClaCryptographie(this._oCA.LIC_IL.ToString() + CLE_CRYPTO22 + this._oCA.LIC_VL.ToString(), CLE_VECTEUR_DDUT);
            // The plain text is CPC2, then today as yyyy-MM-dd (10 characters), then LIC_CLV, then
            // CPC1. f_Decrypter_DDUT splits it back at fixed offsets.
            ChaineACrypter = this._oCA.ClePoste.CPC2 + System.DateTime.Today.ToString("yyyy-MM-dd") + this._oCA.LIC_CLV + this._oCA.ClePoste.CPC1;
            bool R = oCryptographie.EncrypteChaine(ChaineACrypter);
            this._Cle_DDUT = oCryptographie.ChaineEncryptee;
            return R;
        }
        private bool f_Decrypter_DDUT()
        {
            string ChaineADecrypter, CPC2, DDUT, CLV, CPC1;
            ClaCryptographie oCryptographie = new ClaCryptographie(this._oCA.LIC_IL.ToString() + CLE_CRYPTO22 + this._oCA.LIC_VL.ToString(), CLE_VECTEUR_DDUT);
            if (!oCryptographie.DecrypteChaine(this._Cle_DDUT))
                return false;
            ChaineADecrypter = oCryptographie.ChaineDecryptee;
            // 56 is 2 for CPC2, 10 for the date, 40 for CLV and 4 for CPC1, and any other length
            // is rejected.
            if (ChaineADecrypter.Length != (2 + 10 + 40 + 4))
                return false;
            CPC2 = ChaineADecrypter.Substring(0, 2);
            DDUT = ChaineADecrypter.Substring(2, 10);
            CLV = ChaineADecrypter.Substring(12, 40);
            CPC1 = ChaineADecrypter.Substring(52, 4);
            // Each field must equal the current value, so a record made on another machine or
            // under another license is rejected and surfaces as E#0252.
            if (CPC1 != this._oCA.ClePoste.CPC1)
                return false; // La différence porte sur l'ordi, normal
            if (CPC2 != this._oCA.ClePoste.CPC2)
                return false; // Changement de l'ordinateur => On n'est pas bons
            if (CLV != this._oCA.LIC_CLV)
                return false; // La licence a changé !!

            // In yyyy-MM-dd the year sits at positions 0–3, the month at 5–6 and the day at 8–9,
            // which skips the dashes at 4 and 7.
            int An = Conversions.ToInteger(DDUT.Substring(0, 4));
            int Mois = Conversions.ToInteger(DDUT.Substring(5, 2));
            int Jour = Conversions.ToInteger(DDUT.Substring(8, 2));
            if (Information.IsDate(DDUT))
            {
                this._DDUT = new DateTime(An, Mois, Jour);
                return true;
            }
            return false;
        }
        private bool f_Lire_DDUT_Fichier()
        {
            try
            {
                short F = (short)FileSystem.FreeFile();
                FileSystem.FileOpen(F, this._Path_Fichier_DDUT, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1);
                // Input reads back the single quoted field that WriteLine wrote in
                // f_Ecrire_DDUT_Fichier.
                FileSystem.Input(F, ref this._Cle_DDUT);
                FileSystem.FileClose(F);
            }
            catch
            {
                // Any failure, a missing file included, leaves an empty key, which the return
                // treats as no file.
                this._Cle_DDUT = "";
            }
            return !String.IsNullOrWhiteSpace(this._Cle_DDUT);
        }
        private bool f_Ecrire_DDUT_Fichier()
        {
            try
            {
                short F = (short)FileSystem.FreeFile();
                FileSystem.FileOpen(F, this._Path_Fichier_DDUT, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1);
                FileSystem.WriteLine(F, this._Cle_DDUT);
                FileSystem.FileClose(F);
            }
            catch (Exception)
            {
                // Only a write failure sets E#0251. A failed encryption returns false without
                // setting a code.
                this._Code_Erreur = "E#0251";
                return false;

            }
            return true;
        }
        public void Nettoyer_DDUT()
        {
            try
            {
                System.IO.File.Delete(this._Path_Fichier_DDUT);
            }
            catch
            {
            }
        }
    }

}
