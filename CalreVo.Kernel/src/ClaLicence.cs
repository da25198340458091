/*
 * Holds the activation keys of one product, version and environment, taken from rows of a licence
 * file, and works out from them whether the licence is valid. The constructor copies the product
 * settings from the manager and resets the state. Valider_Licence checks the workstation key.
 * Charger_Liste_CA then builds the dictionary of keys, indexed by their cleaned text, and calls
 * f_Accepter_CA. That method picks the accepted keys and sets the users, options, date and status
 * of the licence. Ajouter_CA and Supprimer_CA change the dictionary, write the file through the
 * manager, and undo the change if the write throws.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace CalreVo.Kernel
{
    /// <summary>
    /// One workstation licence: a product (IL/VL) in one environment (CRCE) with its activation
    /// keys, read from the rows of the "licenses" section of the licence file. A key counts only
    /// once it has passed every check of ClaCleActivation; the licence is valid only with an
    /// accepted key for each of its parts.
    /// </summary>
    public class ClaLicence
    {
        // Keys of the rows of the "licenses" section, as claLicenceManager writes them.
        private const string KEY_CA_PRODUCT_CODE = "product-code";
        private const string KEY_CA_PRODUCT_VERSION = "product-version";
        private const string KEY_CA_ENV_CODE = "env-code";
        private const string KEY_CA_DESCRIPTION = "description";
        private const string KEY_CA_ACTIVATION_KEY = "activation-key";

        /// <summary>
        /// Shared manager: supplies the workstation key, the key type, the blacklist and the key
        /// error texts, and writes the licence file.
        /// </summary>
        private ClaLicenceManagerRoot _oLicenceManager;
        /// <summary>
        /// Each element is read as a Dictionary&lt;string, string&gt; of column name to value. A
        /// null list becomes empty, so the loops below simply see no rows.
        /// </summary>
        private ArrayList _Table_Xml_CA;
        /// <summary>
        /// Keys indexed by CA_Clean. A later row with the same cleaned key is not added, so the
        /// first one read stays in the list.
        /// </summary>
        private Dictionary<string, ClaCleActivation> _Dic_CA;
        /// <summary>
        /// Option parts. f_RAZ_Etat recreates this with NbParties parts; a successful acceptance
        /// replaces it with one filled from the accepted keys in order.
        /// </summary>
        private claChaineOptions _oChaineOptions;
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");

        /// <summary>
        /// Product settings copied once from the manager at construction; later changes to the
        /// manager do not reach them.
        /// </summary>
        private byte _LIC_IL;
        private byte _LIC_VL;
        private string _LIC_CLV;
        private string _LIC_CRCE;
        private byte _LIC_NbParties;
        private bool _LIC_AvecCRCE;
        private bool _LIC_DL2023;
        private string _Nom_Produit;
        private string _Nom_Version;

        /// <summary>
        /// Licence state taken from the accepted part 1 key by f_Accepter_CA and cleared by
        /// f_RAZ_Etat.
        /// </summary>
        private int _NU;
        private bool _Open;
        private bool _Temporaire;
        private DateTime _DL_Date;
        private string _Description = "";

        private bool _Valide;
        /// <summary>
        /// Set only by Set_Message_Erreur_Licence and never cleared here. Once it is true,
        /// f_Accepter_CA keeps the licence error and only refreshes the key messages.
        /// </summary>
        private bool _Licence_Refusee;
        private string _Code_Erreur = "";
        private string _Message_Erreur = "";
        private string _Texte_Statut = "";

        public ClaLicence(ref ClaLicenceManagerRoot p_oLicenceManager, string p_CRCE, ArrayList p_Table_Xml_CA)
        {
            _oLicenceManager = p_oLicenceManager;
            _Table_Xml_CA = p_Table_Xml_CA ?? new ArrayList();
            _Dic_CA = new Dictionary<string, ClaCleActivation>();

            _LIC_IL = p_oLicenceManager.LIC_IL;
            _LIC_VL = p_oLicenceManager.LIC_VL;
            _LIC_CLV = p_oLicenceManager.LIC_CLV;
            _LIC_CRCE = p_CRCE;
            _LIC_NbParties = p_oLicenceManager.LIC_NbParties;
            _LIC_AvecCRCE = p_oLicenceManager.LIC_AvecCRCE;
            _LIC_DL2023 = p_oLicenceManager.LIC_DL2023;
            _Nom_Produit = p_oLicenceManager.Nom_Produit;
            _Nom_Version = p_oLicenceManager.Nom_Version;

            // Runs last because it builds the option string from _LIC_NbParties, which must
            // already be copied.
            f_RAZ_Etat();
        }

        #region "Propriétés"
        public ClaLicenceManagerRoot LicenceManager
        {
            get { return _oLicenceManager; }
            set { _oLicenceManager = value; }
        }

        /// <summary>
        /// Read through the manager on every access, so it always reflects the manager's current
        /// key.
        /// </summary>
        public claClePosteRoot ClePoste
        {
            get { return _oLicenceManager.ClePoste; }
        }

        public Dictionary<string, ClaCleActivation> Dic_CA
        {
            get { return _Dic_CA; }
        }

        public claChaineOptions ChaineOptions
        {
            get { return _oChaineOptions; }
        }

        public byte LIC_IL
        {
            get { return _LIC_IL; }
        }

        public byte LIC_VL
        {
            get { return _LIC_VL; }
        }

        public string LIC_CRCE
        {
            get { return _LIC_CRCE; }
        }

        public byte LIC_NbParties
        {
            get { return _LIC_NbParties; }
        }

        public string Nom_Produit
        {
            get { return _Nom_Produit; }
        }

        public string Nom_Version
        {
            get { return _Nom_Version; }
        }

        public int NU
        {
            get { return _NU; }
        }

        public bool Open
        {
            get { return _Open; }
        }

        public bool Temporaire
        {
            get { return _Temporaire; }
        }

        public DateTime DL_Date
        {
            get { return _DL_Date; }
        }

        public string Description
        {
            get { return _Description; }
        }

        public bool Valide
        {
            get { return _Valide; }
        }

        public string Code_Erreur
        {
            get { return _Code_Erreur; }
        }

        public string Message_Erreur
        {
            get { return _Message_Erreur; }
        }

        public string Texte_Statut
        {
            get { return _Texte_Statut; }
        }
        #endregion

        #region "Méthodes publiques"
        /// <summary>
        /// The distinct environments of the rows of this product and version.
        /// </summary>
        public ArrayList Get_List_CRCE()
        {
            ArrayList liste = new ArrayList();
            foreach (Dictionary<string, string> ligne in _Table_Xml_CA)
            {
                // ArrayList.Contains compares strings by value. For example, rows with env codes
                // "0001", "0001" and "0002" give the list "0001", "0002".
                if (f_Ligne_Produit(ligne) && !liste.Contains(f_Valeur(ligne, KEY_CA_ENV_CODE)))
                {
                    liste.Add(f_Valeur(ligne, KEY_CA_ENV_CODE));
                }
            }
            return liste;
        }

        /// <summary>
        /// The keys are worth loading only with a valid workstation key, against which every key
        /// was made.
        /// </summary>
        public bool Valider_Licence()
        {
            if (ClePoste == null || !ClePoste.Valide)
            {
                // A workstation key code longer than two characters is passed on; otherwise, or
                // when there is no key, E#0312 is used.
                Set_Message_Erreur_Licence(ClePoste != null && ClePoste.Code_Erreur.Length > 2 ? ClePoste.Code_Erreur : "E#0312", "");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Loads the keys of this licence from the rows, checks each one, then accepts the best
        /// one of each part.
        /// </summary>
        public void Charger_Liste_CA()
        {
            // Cleared first so a reload starts from the rows alone.
            _Dic_CA.Clear();
            foreach (Dictionary<string, string> ligne in _Table_Xml_CA)
            {
                // Compares as text: for IL 5 a row needs product-code "5", so "05" does not match.
                if (!f_Ligne_Produit(ligne) || f_Valeur(ligne, KEY_CA_ENV_CODE) != _LIC_CRCE)
                {
                    continue;
                }

                ClaCleActivation oCA = f_Charger_CA(ligne);
                // The check runs before the add, so only a second row with a key already loaded is
                // declared a duplicate.
                Controler_CA_Doublon(oCA);
                if (!_Dic_CA.ContainsKey(oCA.CA_Clean))
                {
                    _Dic_CA.Add(oCA.CA_Clean, oCA);
                }
            }
            // Acceptance runs once, after all rows, so each part chooses among every loaded key.
            f_Accepter_CA();
        }

        public void Controler_CA_Doublon(ClaCleActivation p_oCA)
        {
            Controler_CA_Doublon(_Dic_CA, p_oCA);
        }

        /// <summary>A key already in the list of its licence is a duplicate (ClaLicenceNommee too).</summary>
        internal static void Controler_CA_Doublon(Dictionary<string, ClaCleActivation> p_Dic_CA, ClaCleActivation p_oCA)
        {
            if (p_Dic_CA.ContainsKey(p_oCA.CA_Clean))
            {
                p_oCA.Declarer_CA_Doublon();
            }
        }

        /// <summary>
        /// Adds a declared key and saves the licence file; on failure the key is taken out again
        /// and the exception goes to the caller.
        /// </summary>
        public void Ajouter_CA(ClaCleActivation p_oCA)
        {
            // The indexer replaces an entry with the same cleaned key instead of throwing, as Add
            // would.
            _Dic_CA[p_oCA.CA_Clean] = p_oCA;
            try
            {
                // A temporary key must start up before the file is written. If it cannot, the
                // thrown message lands in the catch below.
                if (p_oCA.Temporaire && !p_oCA.Amorcer_CA_Temporaire())
                {
                    throw new Exception(_oLocal.GetText(0, "_#0029", "L'utilisation d'une clé temporaire a échoué."));
                }
                f_Ecrire_Fichier_Licence();
            }
            catch
            {
                // Takes the key back out so the list matches the file that was not written; the
                // bare throw keeps the original stack trace.
                _Dic_CA.Remove(p_oCA.CA_Clean);
                throw;
            }
            // Reached only after a successful write.
            f_Accepter_CA();
        }

        public void Supprimer_CA(ClaCleActivation p_oCA)
        {
            // A null key or one not in the list is ignored, and no file is written.
            if (p_oCA == null || !_Dic_CA.ContainsKey(p_oCA.CA_Clean))
            {
                return;
            }
            _Dic_CA.Remove(p_oCA.CA_Clean);
            try
            {
                f_Ecrire_Fichier_Licence();
            }
            catch
            {
                // Put back so the list matches the file that was left unchanged.
                _Dic_CA.Add(p_oCA.CA_Clean, p_oCA);
                throw;
            }
            // DDUT is cleaned only when no temporary key remains. The check runs after the
            // removal, so the removed key is not counted.
            if (p_oCA.Temporaire && !Existe_CA_Temporaire())
            {
                p_oCA.Nettoyer_DDUT();
            }
            f_Accepter_CA();
        }

        /// <summary>
        /// Takes the temporary keys out of the list; the caller writes the file.
        /// </summary>
        public void Supprimer_CAs_Temporaires()
        {
            // Collected first because removing from a dictionary while enumerating its Values
            // throws InvalidOperationException.
            List<ClaCleActivation> liste = new List<ClaCleActivation>();
            foreach (ClaCleActivation oCA in _Dic_CA.Values)
            {
                if (oCA.Temporaire)
                {
                    liste.Add(oCA);
                }
            }
            foreach (ClaCleActivation oCA in liste)
            {
                _Dic_CA.Remove(oCA.CA_Clean);
            }
            if (liste.Count > 0)
            {
                // One call suffices once every temporary key is gone, so it is made on the first
                // removed key.
                liste[0].Nettoyer_DDUT();
            }
            f_Accepter_CA();
        }

        public bool Existe_CA_Temporaire()
        {
            foreach (ClaCleActivation oCA in _Dic_CA.Values)
            {
                if (oCA.Temporaire)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// The key of this part and kind, the accepted one first; null when there is none.
        /// </summary>
        public ClaCleActivation Chercher_CA(byte p_Partie, bool p_Temporaire)
        {
            ClaCleActivation oTrouvee = null;
            foreach (ClaCleActivation oCA in _Dic_CA.Values)
            {
                // Keeps the first matching key unless a later one is accepted while the kept one
                // is not. For example, with A (not accepted), B (accepted) and C (accepted), B is
                // returned.
                if (oCA.Partie == p_Partie && oCA.Temporaire == p_Temporaire && (oTrouvee == null || (oCA.Acceptee && !oTrouvee.Acceptee)))
                {
                    oTrouvee = oCA;
                }
            }
            return oTrouvee;
        }

        public void Set_Message_Erreur_Licence(string p_Code_Erreur, string p_Detail)
        {
            string sMsg;

            // Only E#0501 has a text of its own here. E#0505 to E#0507 are replaced in
            // f_Message_Erreur_Licence, and every other code gets the invalid workstation key
            // text.
            switch (p_Code_Erreur)
            {
                case "E#0501":
                    sMsg = _oLocal.GetText(0, "_#0368", "L'utilisation de cette Clé Poste n'est plus autorisée.");
                    break;
                default:
                    sMsg = _oLocal.GetText(0, "_#0229", "Clé Poste non valide.  Un élément technique a peut-être été changé sur ce poste.");
                    break;
            }

            // The refusal makes later calls of f_Accepter_CA keep this error.
            _Licence_Refusee = true;
            _Valide = false;
            _Code_Erreur = p_Code_Erreur;
            _Message_Erreur = f_Message_Erreur_Licence(_oLocal, p_Code_Erreur, p_Detail, sMsg);
            _Texte_Statut = _oLocal.GetText(0, "_#0066", "Non Valide");
        }
        #endregion

        #region "Privées"
        /// <summary>
        /// The message of a licence error, with the texts of the licence control file's codes,
        /// which ClaLicenceNommee shares; p_Msg is the licence's own text for the other codes.
        /// </summary>
        internal static string f_Message_Erreur_Licence(ClaLocalisation p_oLocal, string p_Code_Erreur, string p_Detail, string p_Msg)
        {
            switch (p_Code_Erreur)
            {
                case "E#0505":
                    p_Msg = p_oLocal.GetText(0, "_#0369", "Le fichier de contrôle des licences n'a pas pu être lu.");
                    break;
                case "E#0506":
                    p_Msg = p_oLocal.GetText(0, "_#0370", "Le fichier de contrôle des licences ne correspond pas à ce produit.");
                    break;
                case "E#0507":
                    p_Msg = p_oLocal.GetText(0, "_#0371", "Le fichier de contrôle des licences est antérieur à cette version du logiciel.");
                    break;
            }
            // An empty or null detail adds nothing.
            if (!string.IsNullOrEmpty(p_Detail))
            {
                p_Msg = p_Msg + " (" + p_Detail + ")";
            }
            // Drops the first two characters, so "E#0505" gives "[0505] " and the text. The code
            // therefore needs at least two characters.
            return "[" + p_Code_Erreur.Substring(2) + "] " + p_Msg;
        }

        private void f_RAZ_Etat()
        {
            _oChaineOptions = new claChaineOptions((int)_LIC_NbParties);
            _NU = 0;
            _Open = false;
            _Temporaire = false;
            _DL_Date = DateTime.MinValue;
            _Description = "";
            _Valide = false;
            _Code_Erreur = "";
            _Message_Erreur = "";
            // Status shown until a key set is accepted.
            _Texte_Statut = _oLocal.GetText(0, "_#0095", "Licence non valide ou non enregistrée.");
        }

        internal static string f_Valeur(Dictionary<string, string> p_Ligne, string p_Cle)
        {
            string valeur;
            // A missing column or a null value gives "", so callers never compare against null.
            return p_Ligne.TryGetValue(p_Cle, out valeur) && valeur != null ? valeur : "";
        }

        private bool f_Ligne_Produit(Dictionary<string, string> p_Ligne)
        {
            // A byte's ToString gives a plain decimal with no leading zeros.
            return f_Valeur(p_Ligne, KEY_CA_PRODUCT_CODE) == _LIC_IL.ToString() && f_Valeur(p_Ligne, KEY_CA_PRODUCT_VERSION) == _LIC_VL.ToString();
        }

        /// <summary>
        /// The same checks as a key typed in (claLicenceManager.Declarer_CA), and for a temporary
        /// key the date of its last use.
        /// </summary>
        private ClaCleActivation f_Charger_CA(Dictionary<string, string> p_Ligne)
        {
            claClePosteRoot oClePoste = ClePoste;
            // Each row gets a new key object built with the manager's key type and this licence's
            // product settings.
            ClaCleActivation oCA = new ClaCleActivation(ref oClePoste, _oLicenceManager.Type_Cle, _LIC_IL, _LIC_VL, _LIC_CLV, _LIC_DL2023);

            f_Valider_CA_Ligne(oCA, p_Ligne, _LIC_AvecCRCE);
            // The last-use date of a temporary key is checked only once the key has passed its
            // earlier checks.
            if (oCA.Valide && oCA.Temporaire)
            {
                oCA.Valider_Temporaire();
            }
            if (oCA.Valide)
            {
                // The blacklist is consulted last, and only for keys still valid.
                _oLicenceManager.Blacklist.Verifier_CA_Monoposte(oCA);
            }
            return oCA;
        }

        /// <summary>The checks of a key read from a row of a licence file (ClaLicenceNommee too): its form, then its part.</summary>
        internal static void f_Valider_CA_Ligne(ClaCleActivation p_oCA, Dictionary<string, string> p_Ligne, bool p_AvecCRCE)
        {
            // Dashes are removed and the text regrouped. Valider_CA runs only when the key can be
            // decomposed.
            if (p_oCA.Decomposer_CA(ClaCleActivation.Grouper_CA(f_Valeur(p_Ligne, KEY_CA_ACTIVATION_KEY).Replace("-", ""))))
            {
                p_oCA.Valider_CA();
            }
            // The description is set whatever the result, so refused keys still show theirs.
            p_oCA.Description = f_Valeur(p_Ligne, KEY_CA_DESCRIPTION);
            if (p_oCA.Valide)
            {
                // The part check comes last and uses this licence's AvecCRCE.
                p_oCA.Valider_Partie(p_oCA.Partie, p_AvecCRCE);
            }
        }

        /// <summary>
        /// Accepts for part 1 a valid permanent key, else the valid temporary key that lasts
        /// longest, then for each other part a valid key of the same kind. The licence takes its
        /// state from the part 1 key and one option part from each accepted key.
        /// </summary>
        private void f_Accepter_CA()
        {
            if (_Licence_Refusee)
            {
                f_Set_Messages_CA();
                return;
            }
            // Resets the state first, so keys removed since the last acceptance leave nothing
            // behind.
            f_RAZ_Etat();

            ClaCleActivation oCA1 = null;
            foreach (ClaCleActivation oCA in _Dic_CA.Values)
            {
                // A permanent key replaces a temporary one; among temporary keys the later DL_Date
                // wins; the first permanent key stays. For example, in the order T1, P, T2: T1 is
                // taken, P replaces it, and T2 is ignored.
                if (oCA.Valide && oCA.Partie == 1 && (oCA1 == null || (oCA1.Temporaire && (!oCA.Temporaire || oCA.DL_Date > oCA1.DL_Date))))
                {
                    oCA1 = oCA;
                }
            }

            List<ClaCleActivation> acceptees = new List<ClaCleActivation>();
            if (oCA1 != null)
            {
                acceptees.Add(oCA1);
                // For each other part, the first valid key of the same kind as part 1 is taken. A
                // part without one leaves the list short.
                for (byte partie = 2; partie <= _LIC_NbParties; partie++)
                {
                    foreach (ClaCleActivation oCA in _Dic_CA.Values)
                    {
                        if (oCA.Valide && oCA.Partie == partie && oCA.Temporaire == oCA1.Temporaire)
                        {
                            acceptees.Add(oCA);
                            break;
                        }
                    }
                }
            }

            // For example, with NbParties 3 and no key for part 3 the count is 2, so the licence
            // is invalid. Count > 0 stops an empty list from passing when NbParties is 0.
            if (acceptees.Count > 0 && acceptees.Count >= _LIC_NbParties)
            {
                // Empty option string, filled with one part per accepted key: part 1 first, then
                // in part order.
                _oChaineOptions = new claChaineOptions();
                foreach (ClaCleActivation oCA in acceptees)
                {
                    oCA.Accepter_CA_Licence();
                    _oChaineOptions.AjouterPartie(oCA.OPT);
                }
                _NU = oCA1.NU;
                _Open = oCA1.Open;
                _Temporaire = oCA1.Temporaire;
                _DL_Date = oCA1.DL_Date;
                _Description = oCA1.Description;
                _Valide = true;
                _Texte_Statut = _Temporaire ? _oLocal.GetText(0, "_#0223", "Temporaire") : _oLocal.GetText(0, "_#0060", "Permanente");
            }
            else
            {
                // Without an accepted key the error of the first refused key is the licence's.
                foreach (ClaCleActivation oCA in _Dic_CA.Values)
                {
                    // A code longer than two characters counts as an error. The first such key in
                    // dictionary order is used.
                    if (!oCA.Valide && oCA.Code_Erreur.Length > 2)
                    {
                        _Code_Erreur = oCA.Code_Erreur;
                        ClaCleActivation oCARef = oCA;
                        // The key's message is built first so the licence can copy it.
                        _oLicenceManager.Set_Message_Erreur_CA(ref oCARef);
                        _Message_Erreur = oCA.Message_Erreur;
                        break;
                    }
                }
            }

            // Every key gets its message refreshed, accepted or not.
            f_Set_Messages_CA();
        }

        private void f_Set_Messages_CA()
        {
            foreach (ClaCleActivation oCA in _Dic_CA.Values)
            {
                ClaCleActivation oCARef = oCA;
                _oLicenceManager.Set_Message_Erreur_CA(ref oCARef);
            }
        }

        private void f_Ecrire_Fichier_Licence()
        {
            // A failed write becomes an exception, so Ajouter_CA and Supprimer_CA roll back their
            // change.
            if (!_oLicenceManager.Ecrire_Fichier_Licence())
            {
                throw new Exception(_oLocal.GetText(0, "_#0372", "Le fichier des licences n'a pas été lu."));
            }
            // Set only after a successful write.
            _oLicenceManager.LicenceModifiee = true;
        }
        #endregion
    }
}
