/*
 * Runs a fixed-length evaluation period for a product licence and decides on each call whether an
 * evaluation run may proceed. Autoriser_Cle_Evaluation builds file paths, reads the evaluation end
 * date from three copies on disk (or writes them on first use), checks a last-use date against the
 * clock, then stores today as the new last-use date. Every date is encrypted together with values
 * from the licence manager and the workstation key, so a copy only decrypts to a date when those
 * values match. Failures leave a code in Code_Erreur, and Nettoyer_DL_Evaluation deletes all four
 * files.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;

namespace CalreVo.Kernel
{
    public class ClaEvaluation
    {
        private ClaRegistryBase _RegistryBase = new ClaRegistryBase();

        private claLicenceManager _oLicenceManager;
        private claClePoste _oClePoste;
        /// <summary>
        /// Last day of the evaluation, held three times; f_Lire_DL requires all three decrypted
        /// copies to be equal.
        /// </summary>
        private DateTime _DL_1;
        private DateTime _DL_2;
        private DateTime _DL_3;
        /// <summary>
        /// Date of the last authorised run, read back by f_Lire_DDU and replaced with today by
        /// f_Ecrire_DDU.
        /// </summary>
        private DateTime _DDU;
        /// <summary>
        /// Encrypted text of the matching date, as read from or written to its file; empty means
        /// the file was missing or unreadable.
        /// </summary>
        private string _Cle_DL_1;
        private string _Cle_DL_2;
        private string _Cle_DL_3;
        private string _Cle_DDU;
        /// <summary>
        /// Full file paths, completed by f_Construire_Chemins, which must run before any read,
        /// write or delete.
        /// </summary>
        private string _Path_Fichier_1;
        private string _Path_Fichier_2;
        private string _Path_Fichier_3;
        private string _Path_Fichier_DDU;
        private bool _Activee;
        private bool _Nouvelle_Installation;
        private DateTime _Date_Installation;
        /// <summary>
        /// Days left including today; the run is refused when it drops below 1.
        /// </summary>
        private int _Nb_Jours_Restant;
        private int _Nb_Jours_Eval;
        /// <summary>
        /// Set by f_Decrypter_DL when the workstation key parts differ, so callers can pick the
        /// E#0226–E#0229 codes instead of the generic decryption codes.
        /// </summary>
        private bool _Flag_Erreur_CP_Detectee;
        private string _Code_Erreur = "";

        /// <summary>
        /// Key suffix and per-file vectors; the same values serve both f_Crypter_DL and
        /// f_Decrypter_DL, so reads and writes of one file must use the same vector.
        /// </summary>
        private const string CLE_CRYPTO22 = "7iynl5d3g1s576i2e2r4d=";

        private const string CLE_VECTEUR_1 = "17tkx18=";
        private const string CLE_VECTEUR_2 = "823dpm1=";
        private const string CLE_VECTEUR_3 = "922zmlq=";
        private const string CLE_VECTEUR_DDU = "47e21ff=";

        /// <summary>
        /// The evaluation length starts at 30 days and is not assigned anywhere else in this class.
        /// </summary>
        public ClaEvaluation(claLicenceManager p_LicenceManager)
        {
            _oLicenceManager = p_LicenceManager;
            _oClePoste = p_LicenceManager.ClePoste;
            _DL_1 = DateTime.MinValue;
            _DL_2 = DateTime.MinValue;
            _DL_3 = DateTime.MinValue;
            _DDU = DateTime.MinValue;
            _Cle_DL_1 = "";
            _Cle_DL_2 = "";
            _Cle_DL_3 = "";
            _Cle_DDU = "";
            _Activee = false;
            _Nouvelle_Installation = false;
            _Date_Installation = DateTime.MinValue;
            _Nb_Jours_Restant = 0;
            _Nb_Jours_Eval = 30;
            _Code_Erreur = "";
            _Flag_Erreur_CP_Detectee = false;
        }

        ~ClaEvaluation()
        {
        }

        public bool Activee
        {
            get
            {
                return _Activee;
            }
        }

        public string Code_Erreur
        {
            get
            {
                return _Code_Erreur;
            }
        }

        public int Nb_jours_restant
        {
            get
            {
                return _Nb_Jours_Restant;
            }
        }

        public int Nb_jours_eval
        {
            get
            {
                return _Nb_Jours_Eval;
            }
        }

        /// <summary>
        /// Order matters: f_Lire_DL sets _Nouvelle_Installation and _Nb_Jours_Restant, which decide
        /// whether the end dates are written or the last-use date is checked. Only when every step
        /// passes is _Activee set and true returned.
        /// </summary>
        public bool Autoriser_Cle_Evaluation()
        {
            f_Construire_Chemins();
            if (!f_Lire_DL())
            {
                return false;
            }

            if (_Nouvelle_Installation)
            {
                if (!f_Ecrire_DL())
                {
                    return false;
                }
            }

            else if (!f_Lire_DDU())
            {
                return false;
            }

            // An expired evaluation still records today as the last-use date before failing with
            // E#0207, so a later clock rollback is still caught.
            if (_Nb_Jours_Restant < 1)
            {
                f_Ecrire_DDU();
                _Code_Erreur = "E#0207";
                return false;
            }

            if (!f_Ecrire_DDU())
            {
                return false;
            }

            _Activee = true;
            return true;
        }

        /// <summary>
        /// Resets all per-run state, then reads and validates the three end-date copies. Returns
        /// true with _Nouvelle_Installation set when none exist, and otherwise derives the
        /// installation date and remaining days.
        /// </summary>
        private bool f_Lire_DL()
        {
            _Nouvelle_Installation = false;
            _Date_Installation = DateTime.MinValue;
            _Nb_Jours_Restant = 0;
            _Code_Erreur = "";
            _Flag_Erreur_CP_Detectee = false;

            // LIC_CEV also names the third file, in lower case.
            if (_oLicenceManager.LIC_CEV.Length != 4)
            {
                _Code_Erreur = "E#0208";
                return false;
            }

            f_Lire_DL_Fichier();

            // Only all three files being absent counts as a first install; a partial set is an
            // error.
            if (string.IsNullOrEmpty(_Cle_DL_1) && string.IsNullOrEmpty(_Cle_DL_2) && string.IsNullOrEmpty(_Cle_DL_3))
            {
                _Nouvelle_Installation = true;
                _Nb_Jours_Restant = _Nb_Jours_Eval;
                return true;
            }

            // Each missing copy adds a bit: 1, 2 or 4. With files 1 and 3 missing, err is 5,
            // giving "E#0205"; the range is E#0201–E#0206, since 7 was handled above.
            int err = 0;
            if (string.IsNullOrEmpty(_Cle_DL_1)) err++;
            if (string.IsNullOrEmpty(_Cle_DL_2)) err += 2;
            if (string.IsNullOrEmpty(_Cle_DL_3)) err += 4;

            if (err > 0)
            {
                _Code_Erreur = "E#" + (err + 200).ToString().PadLeft(4, '0');
                return false;
            }

            // Each copy is decoded with its own vector; the code shows which copy failed and
            // whether the workstation key was the cause.
            if (!f_Decrypter_DL(_Cle_DL_1, ref _DL_1, CLE_VECTEUR_1))
            {
                _Code_Erreur = _Flag_Erreur_CP_Detectee ? "E#0226" : "E#0209";
                return false;
            }

            if (!f_Decrypter_DL(_Cle_DL_2, ref _DL_2, CLE_VECTEUR_2))
            {
                _Code_Erreur = _Flag_Erreur_CP_Detectee ? "E#0227" : "E#0210";
                return false;
            }

            if (!f_Decrypter_DL(_Cle_DL_3, ref _DL_3, CLE_VECTEUR_3))
            {
                _Code_Erreur = _Flag_Erreur_CP_Detectee ? "E#0228" : "E#0211";
                return false;
            }

            if (_DL_1 != _DL_2 | _DL_1 != _DL_3 | _DL_2 != _DL_3)
            {
                _Code_Erreur = "E#0212";
                return false;
            }

            // The end date lies _Nb_Jours_Eval − 1 days after installation, so with 30 days the
            // installation date is the end date minus 29. A current date before it fails with
            // E#0213.
            _Date_Installation = _DL_1.AddDays(-_Nb_Jours_Eval + 1);
            if (DateTime.Today < _Date_Installation)
            {
                _Code_Erreur = "E#0213";
                return false;
            }

            // Whole days from today to the end date plus one. On install day this is 29 + 1 = 30;
            // on the end date it is 0 + 1 = 1; the next day it is 0 and the run is refused.
            _Nb_Jours_Restant = (int)DateAndTime.DateDiff(DateInterval.Day, DateTime.Today, _DL_1, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1;
            return true;
        }

        /// <summary>
        /// The end date is today plus 29 for a 30-day evaluation, written identically to all three
        /// copies.
        /// </summary>
        private bool f_Ecrire_DL()
        {
            _DL_1 = DateTime.Today.AddDays(_Nb_Jours_Eval - 1);
            _DL_2 = _DL_1;
            _DL_3 = _DL_1;

            if (!f_Crypter_DL(ref _Cle_DL_1, _DL_1, CLE_VECTEUR_1))
            {
                _Code_Erreur = "E#0214";
                return false;
            }

            if (!f_Crypter_DL(ref _Cle_DL_2, _DL_2, CLE_VECTEUR_2))
            {
                _Code_Erreur = "E#0215";
                return false;
            }

            if (!f_Crypter_DL(ref _Cle_DL_3, _DL_3, CLE_VECTEUR_3))
            {
                _Code_Erreur = "E#0216";
                return false;
            }

            // The files are written in order; if a later write fails, the earlier ones stay, and
            // the next f_Lire_DL sees an incomplete set and returns an E#0201–E#0206 code.
            if (!f_Ecrire_DL_Fichier())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// A missing or blank last-use file is accepted without checks. A present one must decrypt
        /// and lie between the installation date and today; otherwise E#0218 or E#0219 is returned.
        /// </summary>
        private bool f_Lire_DDU()
        {
            if (!f_Lire_DDU_Fichier())
            {
                return true;
            }

            if (!f_Decrypter_DL(_Cle_DDU, ref _DDU, CLE_VECTEUR_DDU))
            {
                _Code_Erreur = _Flag_Erreur_CP_Detectee ? "E#0229" : "E#0217";
                return false;
            }

            if (_DDU < _Date_Installation)
            {
                _Code_Erreur = "E#0218";
                return false;
            }

            if (DateTime.Today < _DDU)
            {
                _Code_Erreur = "E#0219";
                return false;
            }

            return true;
        }

        /// <summary>
        /// Always stores today, overwriting any earlier last-use value.
        /// </summary>
        private bool f_Ecrire_DDU()
        {
            _DDU = DateTime.Today;

            if (!f_Crypter_DL(ref _Cle_DDU, _DDU, CLE_VECTEUR_DDU))
            {
                _Code_Erreur = "E#0220";
                return false;
            }

            if (!f_Ecrire_DDU_Fichier())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// The plaintext is workstation key parts CPC1 and CPC2, the date as yyyy-MM-dd, then
        /// LIC_CLV. The key is LIC_IL, LIC_VL and CLE_CRYPTO22 joined, and the vector is chosen by
        /// the caller.
        /// </summary>
        private bool f_Crypter_DL(ref string p_cle_DL, DateTime p_DL, string p_vecteur_crypto)
        {
            string s;
            ClaCryptographie o = new ClaCryptographie(_oLicenceManager.LIC_IL.ToString() + _oLicenceManager.LIC_VL.ToString() + CLE_CRYPTO22, p_vecteur_crypto);

            s = _oClePoste.CPC1 + _oClePoste.CPC2 + p_DL.ToString("yyyy-MM-dd") + _oLicenceManager.LIC_CLV;
            var cryptRes = o.EncrypteChaine(s);
            p_cle_DL = o.ChaineEncryptee;
            return cryptRes;
        }

        /// <summary>
        /// Reverses f_Crypter_DL and writes p_DL only on success; p_DL is left unchanged on every
        /// false return.
        /// </summary>
        private bool f_Decrypter_DL(string p_cle_DL, ref DateTime p_DL, string p_vecteur_crypto)
        {
            string s, s1, s2, s3, s4;
            ClaCryptographie o = new ClaCryptographie(_oLicenceManager.LIC_IL.ToString() + _oLicenceManager.LIC_VL.ToString() + CLE_CRYPTO22, p_vecteur_crypto);

            if (!o.DecrypteChaine(p_cle_DL))
            {
                return false;
            }

            s = o.ChaineDecryptee;
            // 56 = 4 (CPC1) + 2 (CPC2) + 10 (yyyy-MM-dd) + 40 (LIC_CLV); the fixed offsets below
            // only line up when the parts have these lengths.
            if (s.Length != 56)
            {
                return false;
            }

            s1 = s.Substring(0, 4);
            s2 = s.Substring(4, 2);
            s3 = s.Substring(6, 10);
            s4 = s.Substring(16, 40);
            // Only the workstation key mismatches set the flag; a LIC_CLV mismatch returns a plain
            // failure.
            if (s1 != _oClePoste.CPC1)
            {
                _Flag_Erreur_CP_Detectee = true;
                return false;
            }

            if (s2 != _oClePoste.CPC2)
            {
                _Flag_Erreur_CP_Detectee = true;
                return false;
            }

            if (s4 != _oLicenceManager.LIC_CLV)
            {
                return false;
            }

            // Year, month and day sit at positions 0–3, 5–6 and 8–9 of the yyyy-MM-dd text.
            int a = Conversions.ToInteger(s3.Substring(0, 4));
            int m = Conversions.ToInteger(s3.Substring(5, 2));
            int j = Conversions.ToInteger(s3.Substring(8, 2));
            if (Information.IsDate(s3))
            {
                p_DL = new DateTime(a, m, j);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Builds three folders under the machine-wide application data folder and one under the
        /// user's application data folder, and creates any that are missing. Only then does it
        /// append file names, because the Dir checks must see folder paths.
        /// </summary>
        private void f_Construire_Chemins()
        {
            _Path_Fichier_1 = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Volume Software";
            _Path_Fichier_2 = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Volume Software\" + _oLicenceManager.Nom_Produit;
            _Path_Fichier_3 = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\VirtualKernel";
            _Path_Fichier_DDU = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\VirtualKernel";

            // FileSystem.Dir returns an empty string when the folder does not exist.
            if (string.IsNullOrEmpty(FileSystem.Dir(_Path_Fichier_1, FileAttribute.Directory)))
            {
                FileSystem.MkDir(_Path_Fichier_1);
            }

            if (string.IsNullOrEmpty(FileSystem.Dir(_Path_Fichier_2, FileAttribute.Directory)))
            {
                FileSystem.MkDir(_Path_Fichier_2);
            }

            if (string.IsNullOrEmpty(FileSystem.Dir(_Path_Fichier_3, FileAttribute.Directory)))
            {
                FileSystem.MkDir(_Path_Fichier_3);
            }

            if (string.IsNullOrEmpty(FileSystem.Dir(_Path_Fichier_DDU, FileAttribute.Directory)))
            {
                FileSystem.MkDir(_Path_Fichier_DDU);
            }

            // The file names depend on LIC_IL, LIC_VL, Nom_Produit, LIC_CEV and a product key, so
            // each product and version keeps separate evaluation files.
            _Path_Fichier_1 = _Path_Fichier_1 + @"\index-" + _oLicenceManager.LIC_IL + "-" + _oLicenceManager.LIC_VL + ".xml";
            _Path_Fichier_2 = _Path_Fichier_2 + @"\ProductId" + _oLicenceManager.LIC_VL + ".xml";
            _Path_Fichier_3 = _Path_Fichier_3 + @"\" + _oLicenceManager.LIC_CEV.ToLower() + ".sys";
            _Path_Fichier_DDU = _Path_Fichier_DDU + @"\DDU" + ClaLicenceManagerRoot.Construire_Cle_Produit(_oLicenceManager.LIC_IL, _oLicenceManager.LIC_VL);
        }

        /// <summary>
        /// Each copy is read independently; a missing or unreadable file leaves its key empty
        /// rather than failing, and f_Lire_DL decides what that means.
        /// </summary>
        private void f_Lire_DL_Fichier()
        {
            int o;
            try
            {
                o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_1, OpenMode.Input);
                FileSystem.Input(o, ref _Cle_DL_1);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Cle_DL_1 = "";
            }

            try
            {
                o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_2, OpenMode.Input);
                FileSystem.Input(o, ref _Cle_DL_2);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Cle_DL_2 = "";
            }

            try
            {
                o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_3, OpenMode.Input);
                FileSystem.Input(o, ref _Cle_DL_3);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Cle_DL_3 = "";
            }
        }

        /// <summary>
        /// Writes each key with WriteLine, the form Input reads back as one field in
        /// f_Lire_DL_Fichier, and reports which file failed through E#0222–E#0224.
        /// </summary>
        private bool f_Ecrire_DL_Fichier()
        {
            int o;
            try
            {
                o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_1, OpenMode.Output);
                FileSystem.WriteLine(o, _Cle_DL_1);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Code_Erreur = "E#0222";
                return false;
            }

            try
            {
                o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_2, OpenMode.Output);
                FileSystem.WriteLine(o, _Cle_DL_2);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Code_Erreur = "E#0223";
                return false;
            }

            try
            {
                o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_3, OpenMode.Output);
                FileSystem.WriteLine(o, _Cle_DL_3);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Code_Erreur = "E#0224";
                return false;
            }

            return true;
        }

        private bool f_Lire_DDU_Fichier()
        {
            try
            {
                int o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_DDU, OpenMode.Input);
                FileSystem.Input(o, ref _Cle_DDU);
                FileSystem.FileClose(o);
            }
            catch
            {
                _Cle_DDU = "";
            }

            // True only when a non-blank value was read; f_Lire_DDU treats false as "no last-use
            // date yet".
            return string.IsNullOrWhiteSpace(_Cle_DDU) == false;
        }

        /// <summary>
        /// Overwrites the last-use file; any exception becomes E#0225.
        /// </summary>
        private bool f_Ecrire_DDU_Fichier()
        {
            try
            {
                int o = FileSystem.FreeFile();
                FileSystem.FileOpen(o, _Path_Fichier_DDU, OpenMode.Output);
                FileSystem.WriteLine(o, _Cle_DDU);
                FileSystem.FileClose(o);
            }
            catch (Exception)
            {
                _Code_Erreur = "E#0225";
                return false;
            }

            return true;
        }

        /// <summary>
        /// Rebuilds the paths first, so it works without a prior Autoriser_Cle_Evaluation call,
        /// then deletes all four files. Each delete ignores its own exception, so the next
        /// authorisation sees a first install.
        /// </summary>
        public void Nettoyer_DL_Evaluation()
        {
            f_Construire_Chemins();

            try
            {
                System.IO.File.Delete(_Path_Fichier_1);
            }
            catch
            {
            }

            try
            {
                System.IO.File.Delete(_Path_Fichier_2);
            }
            catch
            {
            }

            try
            {
                System.IO.File.Delete(_Path_Fichier_3);
            }
            catch
            {
            }

            try
            {
                System.IO.File.Delete(_Path_Fichier_DDU);
            }
            catch
            {
            }
        }
    }
}
