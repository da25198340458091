/*
 * Reads, checks and writes one named-licence file kept in a server folder. f_Lire_Fichier loads
 * and decrypts the document, takes the product fields from section "general", and validates the
 * server key against the file's path. The loaded document stays in _oXml, so Charger_Liste_CA,
 * Charger_Liste_Users, Charger_Liste_Servers and Lire_Fichier_Journal_Connexions can read their
 * sections afterwards; with no document they get empty lists. Charger_Liste_CA checks every key
 * with the routines shared with ClaLicence plus blacklist checks, and adds up the users of
 * accepted part 1 keys. Ecrire_Fichier_Licence builds the document from the in-memory state and
 * encrypts the keys section before saving.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Microsoft.VisualBasic;

namespace CalreVo.Kernel
{
    /// <summary>
    /// One named-licence file (*.vla) of a shared server folder, one per configuration (IL/NC).
    /// The file is a claXmlIniManager document: section "general" with the product, the server
    /// key and the blacklist state, then rows of activation keys ("licenses", encrypted like the
    /// workstation licence file), of users with their accreditation end date, of servers and of
    /// connections. A key counts only once it has passed every check of ClaCleActivation.
    /// </summary>
    public class ClaLicenceNommee
    {
        private const string SECTION_GENERAL = "general";
        private const string SECTION_CA = "licenses";
        private const string SECTION_USERS = "users";
        private const string SECTION_SERVERS = "servers";
        private const string SECTION_JOURNAL = "journal";
        private const string KEY_IL = "il";
        private const string KEY_VL = "vl";
        private const string KEY_NC = "nc";
        private const string KEY_CRCE = "crce";
        private const string KEY_DESCRIPTION = "description";
        private const string KEY_CLE_SERVEUR = "server-key";
        private const string KEY_BL_CP = "bl-cp";
        private const string KEY_BL_FILEVERSION = "bl-file-version";
        private const string KEY_TRACE_CA_BL = "trace-ca-bl";
        private const string KEY_CA_ACTIVATION_KEY = "activation-key";
        /// <summary>
        /// Column names of user and journal rows, visible within the assembly.
        /// </summary>
        internal const string KEY_MACHINE = "machine";
        internal const string KEY_LOGIN = "login";
        internal const string KEY_TEMPORAIRE = "temporary";
        internal const string KEY_DATE_FIN = "end-date";
        private const string KEY_DATE = "date";

        /// <summary>
        /// Manager that supplies the blacklist checks used in Charger_Liste_CA.
        /// </summary>
        private claLicenceManagerServeurLN _oLicenceManager;
        /// <summary>
        /// Server key. The first constructor supplies it; otherwise f_Lire_Fichier creates it and
        /// checks it against the file.
        /// </summary>
        private claCleServeurLN _oClePoste;
        // Same placeholder as the workstation licence file (ClaLicenceManagerRoot).
        private ClaCryptographie _oCrypto = new ClaCryptographie("<LICENCE_CRYPTO_KEY>", "<LICENCE_CRYPTO_IV>");
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        /// <summary>
        /// Loaded document, kept between f_Lire_Fichier and the section loads. It is null before a
        /// read, after a failed read and after Fermer_Fichier_Licence.
        /// </summary>
        private claXmlIniManager _oXml;

        private Dictionary<string, ClaCleActivation> _Dic_CA = new Dictionary<string, ClaCleActivation>();
        /// <summary>
        /// User rows with machine, login, temporary and end-date columns.
        /// </summary>
        private List<Dictionary<string, string>> _Users = new List<Dictionary<string, string>>();
        private List<Dictionary<string, string>> _Servers = new List<Dictionary<string, string>>();
        /// <summary>
        /// Connection log: Attribuer_User adds one row per call.
        /// </summary>
        private List<Dictionary<string, string>> _Journal = new List<Dictionary<string, string>>();
        /// <summary>
        /// Option number, as text, mapped to option name. Set_Produit fills it and
        /// Charger_Options_Licence reads it.
        /// </summary>
        private Dictionary<string, string> _Dic_Opt = new Dictionary<string, string>();
        private List<claOptionLN> _Options = new List<claOptionLN>();
        /// <summary>
        /// Holds only the options of the first accepted part 1 key.
        /// </summary>
        private claChaineOptions _oChaineOptions = new claChaineOptions();

        /// <summary>
        /// Path of the last read; Ecrire_Fichier_Licence writes back to it.
        /// </summary>
        private string _Path = "";
        private bool _Nouvelle;
        private bool _Remplacement;
        private bool _Fichier_charge;
        private bool _Fichier_deplace;

        private byte _LIC_IL;
        private byte _LIC_VL;
        private byte _LIC_NC;
        private byte _LIC_NbParties;
        private string _LIC_CLV = "";
        /// <summary>
        /// "0000" means no environment: Lire_Fichier_Licence then accepts any environment.
        /// </summary>
        private string _LIC_CRCE = "0000";
        private bool _LIC_AvecCRCE;
        private bool _LIC_DL2023;
        private string _Nom_Produit = "";
        private string _Nom_Version = "";
        private string _Description = "";

        private int _NU_Perm;
        private int _NU_Temp;
        /// <summary>
        /// DL_Date of the last accepted temporary part 1 key, in file order.
        /// </summary>
        private DateTime _DL_Date = DateTime.MinValue;
        private bool _BL_CP;
        private string _BL_FileVersion = "";
        /// <summary>
        /// Cleaned keys that failed the blacklist, each followed by ";". It is saved in the file,
        /// so it persists across loads.
        /// </summary>
        private string _Trace_CA_BL = "";

        private bool _Valide;
        private string _Code_Erreur = "";
        private string _Message_Erreur = "";
        private string _Texte_Statut = "";

        /// <summary>A licence made by the administration (p_Nouvelle) for the server key given.</summary>
        public ClaLicenceNommee(ref claLicenceManagerServeurLN p_oLicenceManager, claCleServeurLN p_oClePoste, bool p_Nouvelle)
        {
            _oLicenceManager = p_oLicenceManager;
            _oClePoste = p_oClePoste;
            _Nouvelle = p_Nouvelle;
        }

        /// <summary>
        /// An existing licence file, read by the application or by the administration; its server
        /// key is read from the file.
        /// </summary>
        public ClaLicenceNommee(ref claLicenceManagerServeurLN p_oLicenceManager, bool p_Administration)
        {
            // The server key is left null here; f_Lire_Fichier creates it.
            _oLicenceManager = p_oLicenceManager;
        }

        #region "Propriétés"
        public claCleServeurLN ClePoste { get { return _oClePoste; } }
        public Dictionary<string, ClaCleActivation> Dic_CA { get { return _Dic_CA; } }
        public bool Nouvelle { get { return _Nouvelle; } }
        public bool Remplacement { get { return _Remplacement; } }
        public bool Fichier_charge { get { return _Fichier_charge; } }
        public bool Fichier_deplace { get { return _Fichier_deplace; } }
        public byte LIC_IL { get { return _LIC_IL; } set { _LIC_IL = value; } }
        public byte LIC_VL { get { return _LIC_VL; } set { _LIC_VL = value; } }
        public byte LIC_NC { get { return _LIC_NC; } set { _LIC_NC = value; } }
        public byte LIC_NbParties { get { return _LIC_NbParties; } set { _LIC_NbParties = value; } }
        public string LIC_CLV { get { return _LIC_CLV; } set { _LIC_CLV = value; } }
        public string LIC_CRCE { get { return _LIC_CRCE; } set { _LIC_CRCE = value; } }
        public bool LIC_AvecCRCE { get { return _LIC_AvecCRCE; } set { _LIC_AvecCRCE = value; } }
        public bool LIC_DL2023 { get { return _LIC_DL2023; } set { _LIC_DL2023 = value; } }
        public string Nom_Produit { get { return _Nom_Produit; } set { _Nom_Produit = value; } }
        public string Nom_Version { get { return _Nom_Version; } }
        /// <summary>
        /// A null description becomes "".
        /// </summary>
        public string Description { get { return _Description; } set { _Description = value ?? ""; } }
        public int NU_Perm { get { return _NU_Perm; } }
        public int NU_Temp { get { return _NU_Temp; } }
        public DateTime DL_Date { get { return _DL_Date; } }
        public bool BL_CP { get { return _BL_CP; } set { _BL_CP = value; } }
        public string BL_FileVersion { get { return _BL_FileVersion; } }
        public string Trace_CA_BL { get { return _Trace_CA_BL; } }
        public bool Valide { get { return _Valide; } }
        public string Code_Erreur { get { return _Code_Erreur; } }
        public string Message_Erreur { get { return _Message_Erreur; } }
        public string Texte_Statut { get { return _Texte_Statut; } }
        #endregion

        #region "Fichier"
        public bool Verifier_Disponibilite_Fichier_Licence(string p_Path, bool p_Verifier_Reseau)
        {
            // The network is checked first, so a missing network gives E#0402 rather than E#0401.
            if (p_Verifier_Reseau && !SystemTools.IsNetworkAvailable())
            {
                Set_Message_Erreur_Licence("E#0402", "");
                return false;
            }
            // A null, blank or absent path gives E#0401, with the path as detail.
            if (string.IsNullOrWhiteSpace(p_Path) || !File.Exists(p_Path))
            {
                Set_Message_Erreur_Licence("E#0401", p_Path);
                return false;
            }
            return true;
        }

        /// <summary>Application side: the file must belong to this product, version and environment.</summary>
        public bool Lire_Fichier_Licence(string p_Path, byte p_IL, byte p_VL, string p_CRCE)
        {
            if (!f_Lire_Fichier(p_Path))
            {
                return false;
            }
            // IL and VL must be equal. A file with CRCE "0000" accepts any p_CRCE; a file with
            // "0001" accepts only "0001".
            if (_LIC_IL != p_IL || _LIC_VL != p_VL || (_LIC_CRCE != "0000" && _LIC_CRCE != p_CRCE))
            {
                Set_Message_Erreur_Licence("E#0404", "");
                return false;
            }
            return true;
        }

        /// <summary>Administration side, with or without a prior check that the file can be reached.</summary>
        public bool Lire_Fichier_Licence(string p_Path, bool p_Verifier_Disponibilite, bool p_Verifier_Reseau)
        {
            if (p_Verifier_Disponibilite && !Verifier_Disponibilite_Fichier_Licence(p_Path, p_Verifier_Reseau))
            {
                return false;
            }
            return f_Lire_Fichier(p_Path);
        }

        /// <summary>
        /// Expired accreditations are dropped unless p_Accepter_Accreditations_Perimees. Returns
        /// false, with the licence's error set, when the file cannot be written.
        /// </summary>
        public bool Ecrire_Fichier_Licence(bool p_Accepter_Accreditations_Perimees)
        {
            if (!p_Accepter_Accreditations_Perimees)
            {
                // Expired users are removed from the in-memory list too, not just from the file.
                _Users.RemoveAll(u => !f_User_En_Cours(u));
            }
            try
            {
                // Key rows are rebuilt from the dictionary with the full key text and the
                // description only.
                List<Dictionary<string, string>> lignesCA = new List<Dictionary<string, string>>();
                foreach (ClaCleActivation oCA in _Dic_CA.Values)
                {
                    lignesCA.Add(new Dictionary<string, string> { { KEY_CA_ACTIVATION_KEY, oCA.CA }, { KEY_DESCRIPTION, oCA.Description } });
                }

                // The file is written from a new claXmlIniManager filled from memory, not from the
                // loaded _oXml.
                claXmlIniManager oXml = new claXmlIniManager();
                oXml.Init_ThisPath(_Path);
                oXml.SetValue(SECTION_GENERAL, KEY_IL, _LIC_IL.ToString());
                oXml.SetValue(SECTION_GENERAL, KEY_VL, _LIC_VL.ToString());
                oXml.SetValue(SECTION_GENERAL, KEY_NC, _LIC_NC.ToString());
                oXml.SetValue(SECTION_GENERAL, KEY_CRCE, _LIC_CRCE);
                oXml.SetValue(SECTION_GENERAL, KEY_DESCRIPTION, _Description);
                // A null server key throws here and is reported as E#0408 by the catch.
                oXml.SetValue(SECTION_GENERAL, KEY_CLE_SERVEUR, _oClePoste.CP);
                // A bool's ToString gives "True" or "False", which f_Lire_Fichier compares against
                // true.ToString().
                oXml.SetValue(SECTION_GENERAL, KEY_BL_CP, _BL_CP.ToString());
                oXml.SetValue(SECTION_GENERAL, KEY_BL_FILEVERSION, _BL_FileVersion);
                oXml.SetValue(SECTION_GENERAL, KEY_TRACE_CA_BL, _Trace_CA_BL);
                oXml.SetDataInSection(SECTION_CA, lignesCA);
                oXml.SetDataInSection(SECTION_USERS, _Users);
                oXml.SetDataInSection(SECTION_SERVERS, _Servers);
                oXml.SetDataInSection(SECTION_JOURNAL, _Journal);
                // Only the keys section is encrypted, after all sections are set; DecrypteDoc on
                // reading reverses it.
                oXml.EncrypteSection(SECTION_CA, _oCrypto.TDES_SP);
                oXml.Save();
            }
            catch (Exception ex)
            {
                // Any failure, in building or saving, becomes E#0408 with the exception text as
                // detail.
                Set_Message_Erreur_Licence("E#0408", ex.Message);
                return false;
            }
            return true;
        }

        public void Fermer_Fichier_Licence()
        {
            // After this, every section load returns an empty list until the next read.
            _oXml = null;
        }

        public void Lire_Fichier_Journal_Connexions()
        {
            _Journal = f_Lire_Section(SECTION_JOURNAL);
        }
        #endregion

        #region "Contenu"
        public void Set_Produit(dsLicencesNommees.Lic_ProduitRow p_RowProduit, Dictionary<string, string> p_Dic_Opt)
        {
            _LIC_IL = p_RowProduit.IL;
            _LIC_VL = p_RowProduit.VL;
            _LIC_CLV = p_RowProduit.CLV;
            // Nb_Parties is cast to a byte.
            _LIC_NbParties = (byte)p_RowProduit.Nb_Parties;
            _LIC_AvecCRCE = p_RowProduit.AvecCRCE;
            _LIC_DL2023 = p_RowProduit.DL2023;
            _Nom_Produit = p_RowProduit.Nom_Produit;
            _Nom_Version = p_RowProduit.Nom_Version;
            // A null options map becomes empty, so no options are listed.
            _Dic_Opt = p_Dic_Opt ?? new Dictionary<string, string>();
        }

        /// <summary>
        /// Checks every key of the file for this product and configuration. The licence counts
        /// the users of its valid part 1 keys, permanent and temporary apart.
        /// </summary>
        public void Charger_Liste_CA()
        {
            // Counters, date and options are reset so a reload does not add onto the previous
            // results.
            _Dic_CA.Clear();
            _NU_Perm = 0;
            _NU_Temp = 0;
            _DL_Date = DateTime.MinValue;
            _oChaineOptions = new claChaineOptions();

            foreach (Dictionary<string, string> ligne in f_Lire_Section(SECTION_CA))
            {
                claClePosteRoot oClePoste = _oClePoste;
                // Each row becomes a new ServeurLN key built with this licence's product settings.
                // LIC_NC lets the key be checked against the configuration number.
                ClaCleActivation oCA = new ClaCleActivation(ref oClePoste, ClaCleActivation.eTypeCleActivation.ServeurLN, _LIC_IL, _LIC_VL, _LIC_CLV, _LIC_DL2023);
                oCA.LIC_NC = _LIC_NC;
                ClaLicence.f_Valider_CA_Ligne(oCA, ligne, _LIC_AvecCRCE);
                if (oCA.Valide)
                {
                    // The duplicate check runs before the add at the end of the loop, so it sees
                    // only the rows before this one.
                    Controler_CA_Doublon(oCA);
                }
                // A key that fails the blacklist is added to the trace once; Contains searches the
                // whole trace string.
                if (oCA.Valide && !_oLicenceManager.Blacklist.Verifier_CA_SLN(oCA) && !_Trace_CA_BL.Contains(oCA.CA_Clean))
                {
                    _Trace_CA_BL += oCA.CA_Clean + ";";
                }
                if (oCA.Valide)
                {
                    // The trace check also covers keys recorded by earlier loads of the file.
                    _oLicenceManager.Blacklist.Verifier_CA_Trace(oCA, _Trace_CA_BL);
                }
                if (oCA.Valide)
                {
                    // Every valid key is accepted here, unlike ClaLicence, which keeps one key per
                    // part.
                    oCA.Accepter_CA_Licence();
                    // Only part 1 keys add users. For example, permanent keys with NU 5 and 3 plus
                    // a temporary key with NU 2 give NU_Perm 8 and NU_Temp 2.
                    if (oCA.Partie == 1 && oCA.Temporaire)
                    {
                        _NU_Temp += oCA.NU;
                        _DL_Date = oCA.DL_Date;
                    }
                    else if (oCA.Partie == 1)
                    {
                        _NU_Perm += oCA.NU;
                    }
                    // Options come from the first accepted part 1 key only.
                    if (oCA.Partie == 1 && _oChaineOptions.NbParties == 0)
                    {
                        _oChaineOptions.AjouterPartie(oCA.OPT);
                    }
                }
                // Every key gets a message, valid or not.
                Set_Message_Erreur_CA(ref oCA);
                // A second row with the same cleaned key is not added, so the first row read stays
                // in the list.
                if (!_Dic_CA.ContainsKey(oCA.CA_Clean))
                {
                    _Dic_CA.Add(oCA.CA_Clean, oCA);
                }
            }

            // An earlier licence error, such as from reading, keeps its status. _Code_Erreur is
            // not cleared in this class, so the licence stays invalid.
            if (_Code_Erreur.Length > 0)
            {
                return;
            }
            // The licence is valid when at least one user is counted.
            _Valide = _NU_Perm + _NU_Temp > 0;
            _Texte_Statut = _Valide
                ? _oLocal.GetText(0, "_#0373", "%1 utilisateur(s) permanent(s), %2 temporaire(s)", _NU_Perm.ToString(), _NU_Temp.ToString())
                : _oLocal.GetText(0, "_#0095", "Licence non valide ou non enregistrée.");
        }

        public void Charger_Liste_Users()
        {
            _Users = f_Lire_Section(SECTION_USERS);
        }

        public void Charger_Liste_Servers()
        {
            _Servers = f_Lire_Section(SECTION_SERVERS);
        }

        /// <summary>The options named in the products file, valid when their counter in the keys is not zero.</summary>
        public void Charger_Options_Licence()
        {
            _Options = new List<claOptionLN>();
            foreach (KeyValuePair<string, string> opt in _Dic_Opt)
            {
                // Conversion.Val reads the leading number of the key, so "12" gives 12 and text
                // with no number gives 0.
                byte num = (byte)Math.Round(Conversion.Val(opt.Key));
                // An option is valid when its token counter in the option string is above zero.
                _Options.Add(new claOptionLN(num, opt.Value, _oChaineOptions.GetOptionJeton(num) > 0));
            }
        }

        public void Controler_CA_Doublon(ClaCleActivation p_oCA)
        {
            ClaLicence.Controler_CA_Doublon(_Dic_CA, p_oCA);
        }

        public void Supprimer_Toutes_CA()
        {
            // Only memory is cleared; nothing is written until Ecrire_Fichier_Licence.
            _Dic_CA.Clear();
            _NU_Perm = 0;
            _NU_Temp = 0;
            _Valide = false;
        }
        #endregion

        #region "Utilisateurs"
        /// <summary>Users holding an accreditation of this kind; expired ones too when p_Avec_Perimees.</summary>
        public int Get_Nb_Users_Pris(bool p_Avec_Perimees, bool p_Temporaire)
        {
            int nb = 0;
            foreach (Dictionary<string, string> user in _Users)
            {
                // The temporary column is compared with "True" or "False", as Attribuer_User
                // writes it.
                if (ClaLicence.f_Valeur(user, KEY_TEMPORAIRE) == p_Temporaire.ToString() && (p_Avec_Perimees || f_User_En_Cours(user)))
                {
                    nb++;
                }
            }
            return nb;
        }

        internal Dictionary<string, string> Chercher_User(string p_Machine, string p_Login)
        {
            // Machine and login are matched ignoring case; Find returns the first match, or null.
            return _Users.Find(u => string.Equals(ClaLicence.f_Valeur(u, KEY_MACHINE), p_Machine, StringComparison.OrdinalIgnoreCase)
                                 && string.Equals(ClaLicence.f_Valeur(u, KEY_LOGIN), p_Login, StringComparison.OrdinalIgnoreCase));
        }

        internal static bool f_User_En_Cours(Dictionary<string, string> p_User)
        {
            // The comparison includes today, so an accreditation ending today is still current.
            return DateTimeTools.ISOToDateTime(ClaLicence.f_Valeur(p_User, KEY_DATE_FIN)) >= DateTime.Today;
        }

        /// <summary>Gives the pair an accreditation up to p_Date_Fin, and logs the connection.</summary>
        internal void Attribuer_User(string p_Machine, string p_Login, bool p_Temporaire, DateTime p_Date_Fin)
        {
            // An existing pair is updated in place, so a user never gets two rows.
            Dictionary<string, string> user = Chercher_User(p_Machine, p_Login);
            if (user == null)
            {
                user = new Dictionary<string, string> { { KEY_MACHINE, p_Machine }, { KEY_LOGIN, p_Login } };
                _Users.Add(user);
            }
            user[KEY_TEMPORAIRE] = p_Temporaire.ToString();
            user[KEY_DATE_FIN] = DateTimeTools.DateTimeToISO(p_Date_Fin);
            // The connection is logged with the current time; it stays in memory until the file is
            // written.
            _Journal.Add(new Dictionary<string, string> { { KEY_DATE, DateTimeTools.DateTimeToISO(DateTime.Now) }, { KEY_MACHINE, p_Machine }, { KEY_LOGIN, p_Login } });
        }
        #endregion

        #region "Erreurs"
        public void Set_Message_Erreur_Licence(string p_Code_Erreur, string p_Detail)
        {
            string sMsg;
            switch (p_Code_Erreur)
            {
                case "E#0401":
                    sMsg = _oLocal.GetText(0, "_#0332", "Ce fichier n'existe pas ou n'est pas accessible.");
                    break;
                case "E#0402":
                    sMsg = _oLocal.GetText(0, "_#0374", "Le réseau n'est pas disponible.");
                    break;
                case "E#0403":
                    sMsg = _oLocal.GetText(0, "_#0375", "Le fichier de licences nommées n'a pas pu être lu.");
                    break;
                case "E#0404":
                case "E#0405":
                    sMsg = _oLocal.GetText(0, "_#0376", "Le fichier de licences nommées ne concerne pas ce produit.");
                    break;
                case "E#0408":
                    sMsg = _oLocal.GetText(0, "_#0377", "Le fichier de licences nommées n'a pas pu être enregistré.");
                    break;
                case "E#0115":
                    sMsg = _oLocal.GetText(0, "_#0378", "Le fichier de licences nommées a été déplacé.");
                    break;
                case "E#0502":
                    sMsg = _oLocal.GetText(0, "_#0379", "L'utilisation de cette Clé SLN n'est plus autorisée.");
                    break;
                default:
                    sMsg = _oLocal.GetText(0, "_#0346", "Clé SLN non valide.");
                    break;
            }
            _Valide = false;
            _Code_Erreur = p_Code_Erreur;
            // Shared formatting: E#0505 to E#0507 take the licence control file texts, and the
            // code is prefixed in brackets.
            _Message_Erreur = ClaLicence.f_Message_Erreur_Licence(_oLocal, p_Code_Erreur, p_Detail, sMsg);
            _Texte_Statut = _oLocal.GetText(0, "_#0066", "Non Valide");
        }

        /// <summary>
        /// The texts of the workstation licence (ClaLicenceManagerRoot), but those of the codes
        /// that a named licence raises alone.
        /// </summary>
        public void Set_Message_Erreur_CA(ref ClaCleActivation p_CA)
        {
            // The workstation texts are set first. Codes not listed below keep that message,
            // because the default case returns.
            ClaLicenceManagerRoot.Set_Message_Erreur_CA(_oLocal, ClaCleActivation.eTypeCleActivation.ServeurLN, ref p_CA);
            string sMsg;
            switch (p_CA.Code_Erreur ?? "")
            {
                case "E#0318":
                    sMsg = _oLocal.GetText(0, "_#0380", "Une licence existe déjà pour cette configuration.");
                    break;
                case "E#0319":
                case "E#0854":
                    sMsg = _oLocal.GetText(0, "_#0381", "La clé d'activation concerne un autre numéro de configuration.");
                    break;
                case "E#0852":
                    sMsg = _oLocal.GetText(0, "_#0382", "Ce produit ou cette version de produit n'est pas géré.");
                    break;
                case "E#0855":
                    sMsg = _oLocal.GetText(0, "_#0383", "La clé d'activation concerne un autre environnement.");
                    break;
                case "E#0856":
                    sMsg = _oLocal.GetText(0, "_#0232", "La clé d'activation est incompatible avec ce logiciel.");
                    break;
                default:
                    return;
            }
            // Same "[code] text" form as f_Message_Erreur_Licence.
            p_CA.Message_Erreur = "[" + p_CA.Code_Erreur.Substring(2) + "] " + sMsg;
        }
        #endregion

        #region "Privées"
        /// <summary>
        /// Reads the file and checks that its server key is the one of its folder; a key of
        /// another folder means the file was moved (Fichier_deplace).
        /// </summary>
        private bool f_Lire_Fichier(string p_Path)
        {
            // The path is stored before loading, so later writes target this file even when
            // reading fails.
            _Path = p_Path;
            _Fichier_charge = false;
            _Fichier_deplace = false;
            try
            {
                _oXml = new claXmlIniManager();
                if (!_oXml.Load_ThisPath(p_Path))
                {
                    // A failed load becomes an exception, reported as E#0403 with the path as
                    // detail.
                    throw new Exception(p_Path);
                }
                // Decrypts the document, reversing the keys section's encryption from
                // Ecrire_Fichier_Licence.
                _oXml.DecrypteDoc(_oCrypto.TDES_SP);
            }
            catch (Exception ex)
            {
                _oXml = null;
                Set_Message_Erreur_Licence("E#0403", ex.Message);
                return false;
            }

            // A missing value gives "0"; Conversion.Val reads the leading number and the result is
            // rounded to a byte.
            _LIC_IL = (byte)Math.Round(Conversion.Val(_oXml.GetValue(SECTION_GENERAL, KEY_IL, "0")));
            _LIC_VL = (byte)Math.Round(Conversion.Val(_oXml.GetValue(SECTION_GENERAL, KEY_VL, "0")));
            _LIC_NC = (byte)Math.Round(Conversion.Val(_oXml.GetValue(SECTION_GENERAL, KEY_NC, "0")));
            _LIC_CRCE = _oXml.GetValue(SECTION_GENERAL, KEY_CRCE, "0000");
            _Description = _oXml.GetValue(SECTION_GENERAL, KEY_DESCRIPTION, "");
            // Only the exact text "True" sets the flag.
            _BL_CP = _oXml.GetValue(SECTION_GENERAL, KEY_BL_CP, "False") == true.ToString();
            _BL_FileVersion = _oXml.GetValue(SECTION_GENERAL, KEY_BL_FILEVERSION, "");
            _Trace_CA_BL = _oXml.GetValue(SECTION_GENERAL, KEY_TRACE_CA_BL, "");

            // Reached after the second constructor, which leaves the server key null.
            if (_oClePoste == null)
            {
                _oClePoste = new claCleServeurLN();
            }
            // The stored server key must match the file's path. The code E#0115 marks a file moved
            // from its folder.
            if (!_oClePoste.Decomposer_et_Valider_CP(p_Path, _oXml.GetValue(SECTION_GENERAL, KEY_CLE_SERVEUR, "")))
            {
                _Fichier_deplace = _oClePoste.Code_Erreur == "E#0115";
                Set_Message_Erreur_Licence(_oClePoste.Code_Erreur, "");
                return false;
            }
            // Fichier_charge becomes true only after every check has passed.
            _Fichier_charge = true;
            return true;
        }

        private List<Dictionary<string, string>> f_Lire_Section(string p_Section)
        {
            List<Dictionary<string, string>> liste = new List<Dictionary<string, string>>();
            // With no loaded document the list is empty.
            if (_oXml != null)
            {
                foreach (Dictionary<string, string> ligne in _oXml.GetDataInSection(p_Section))
                {
                    // The new list holds the same row dictionaries the document returns.
                    liste.Add(ligne);
                }
            }
            return liste;
        }
        #endregion
    }
}
