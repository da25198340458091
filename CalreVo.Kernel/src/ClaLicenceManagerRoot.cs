/*
 * Holds the shared state and helpers of a licence manager: the loaded licences (a dsLicences
 * dataset and a dictionary keyed by string), the product identifiers, and the status and error
 * texts. Subclasses supply the real work through the virtual Ecrire_Fichier_Licence, Declarer_CA
 * and Ajouter_CA, which here only return false or null. Set_Message_Erreur_CA turns an activation
 * key's error code and flags into its message and its short status text, using the localisation
 * object and, for one code, the manager's key type. The static Construire_ and Decomposer_ methods
 * pack and unpack product and licence keys as strings built from one-character base-32 digits.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Only subclasses can be created; the constructor leaves _oClePoste and _oXmlLicence unset, so
    /// ClePoste returns null until a subclass assigns it.
    /// </summary>
    public abstract class ClaLicenceManagerRoot
    {
        #region "DO NOT RENAME! ASM Upgrade use this names for protocol with Licenser."
        public const string VLS_APP = "Volume_Licence_Server";
        protected const string SECTION_GENERAL = "general";
        protected const string SECTION_VLS = "server";
        protected const string SECTION_CA = "licenses";
        protected const string SECTION_SLN = "server-LN";
        protected const string KEY_DATE_FICHIER = "date-fichier";
        protected const string KEY_VLS_CLIENT = "vls-client";
        protected const string KEY_VLS_HOST = "vls-host";
        protected const string KEY_VLS_PORT = "vls-port";
        protected const string KEY_SLN_CLIENT = "sln-client";
        protected const string KEY_SLN_PATH = "sln-path";
        protected const string KEY_CA_PRODUCT_CODE = "product-code";
        protected const string KEY_CA_PRODUCT_VERSION = "product-version";
        protected const string KEY_CA_ENV_CODE = "env-code";
        protected const string KEY_CA_DESCRIPTION = "description";
        protected const string KEY_CA_ACTIVATION_KEY = "activation-key";
        protected const string NUMPORT_DEFAUT = "17000";
        #endregion

        /// <summary>
        /// fr_RAZ_Listes_Licences replaces this field and _DicLicences together, but the public
        /// setters can swap either one alone, so nothing here keeps the two in step.
        /// </summary>
        protected dsLicences _dsLicences;
        protected Dictionary<string, ClaLicence> _DicLicences;
        protected claClePosteRoot _oClePoste;
        protected claXmlIniManager _oXmlLicence;

        /// <summary>
        /// Stays false until Verifier_Droits_Ecriture_Fichier_CA runs, and afterwards reflects only
        /// the path held at the moment of that check.
        /// </summary>
        protected bool _Ecriture_Fichier_CA_Possible;
        /// <summary>
        /// DateTime.MinValue stands for no date set; only a subclass changes it.
        /// </summary>
        protected DateTime _Date_Fichier_Produits;
        protected ArrayList _Table_Xml_CA;
        protected ClaCryptographie _oCryptoLicence;

        protected ClaCleActivation.eTypeCleActivation _Type_Cle;
        protected claBlacklistMono _oBlacklist;

        protected string _Nom_Produit;
        protected string _Nom_Version;
        protected byte _LIC_IL;
        protected byte _LIC_VL;
        protected string _LIC_CLV;
        protected byte _LIC_NbParties;
        protected bool _LIC_AvecCRCE;
        protected bool _LIC_DL2023;

        /// <summary>
        /// Created at field initialisation, so it exists before the constructor body runs; every
        /// GetText call in this class goes through it.
        /// </summary>
        protected ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        protected string _XmlPathLicences = "";
        protected string _Texte_Application = "";
        protected string _Version_Application;
        protected Icon _Icon;
        /// <summary>
        /// _Texte_Statut_Licence is the base that Add_Texte_Statut restarts from, and _Texte_Statut
        /// is that base plus the last added text.
        /// </summary>
        protected string _Code_Erreur = "";
        protected string _Message_Erreur = "";
        protected string _Texte_Statut_Licence = "";
        protected string _Texte_Statut = "";

        /// <summary>
        /// Both flags start false and change only through their public setters in this class.
        /// </summary>
        protected bool _LicenceModifiee;
        protected bool _DescriptionModifiee;

        public ClaLicenceManagerRoot()
        {
            // The licence cipher is built once per manager with a fixed key and IV.
            _oCryptoLicence = new ClaCryptographie("<LICENCE_CRYPTO_KEY>", "<LICENCE_CRYPTO_IV>");
            _oBlacklist = new claBlacklistMono();
            // Gives the dictionary and dataset their first empty instances, so those properties do
            // not start as null.
            fr_RAZ_Listes_Licences();
            _XmlPathLicences = "";
            _Date_Fichier_Produits = DateTime.MinValue;
            _Nom_Produit = "";
            _Nom_Version = "";
            _Texte_Application = "";
            _Version_Application = "";
            _Type_Cle = ClaCleActivation.eTypeCleActivation.Monoposte;
            _LIC_IL = 0;
            _LIC_VL = 0;
            _LIC_CLV = "";
            // One part is the starting value; subclasses may raise it.
            _LIC_NbParties = 1;
            _LIC_AvecCRCE = false;
            _LIC_DL2023 = false;
            _LicenceModifiee = false;
            _DescriptionModifiee = false;
            _Ecriture_Fichier_CA_Possible = false;
        }

        public claClePosteRoot ClePoste
        {
            get { return _oClePoste; }
        }

        internal claBlacklistMono Blacklist
        {
            get { return _oBlacklist; }
            set { _oBlacklist = value; }
        }

        public ClaLocalisation Local
        {
            get { return _oLocal; }
        }

        public ClaCleActivation.eTypeCleActivation Type_Cle
        {
            get { return _Type_Cle; }
        }

        public byte LIC_IL
        {
            get { return _LIC_IL; }
            set { _LIC_IL = value; }
        }

        public byte LIC_VL
        {
            get { return _LIC_VL; }
            set { _LIC_VL = value; }
        }

        public string LIC_CLV
        {
            get { return _LIC_CLV; }
            set { _LIC_CLV = value; }
        }

        public byte LIC_NbParties
        {
            get { return _LIC_NbParties; }
            set { _LIC_NbParties = value; }
        }
        public bool LIC_DL2023
        {
            get { return _LIC_DL2023; }
            set { _LIC_DL2023 = value; }
        }

        public bool LIC_AvecCRCE
        {
            get { return _LIC_AvecCRCE; }
            set { _LIC_AvecCRCE = value; }
        }

        public string Nom_Produit
        {
            get { return _Nom_Produit; }
            set { _Nom_Produit = value; }
        }

        public string Nom_Version
        {
            get { return _Nom_Version; }
            set { _Nom_Version = value; }
        }

        public dsLicences dsLicences
        {
            get { return _dsLicences; }
            set { _dsLicences = value; }
        }

        public Dictionary<string, ClaLicence> DicLicences
        {
            get { return _DicLicences; }
            set { _DicLicences = value; }
        }

        public string Texte_Application
        {
            get { return _Texte_Application; }
            set { _Texte_Application = value; }
        }

        public string Version_Application
        {
            get { return _Version_Application; }
            set { _Version_Application = value; }
        }

        public Icon Icon
        {
            get { return _Icon; }
            set { _Icon = value; }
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

        public bool DescriptionModifiee
        {
            get { return _DescriptionModifiee; }
            set { _DescriptionModifiee = value; }
        }

        public bool LicenceModifiee
        {
            get { return _LicenceModifiee; }
            set { _LicenceModifiee = value; }
        }

        public string Num_Port_Defaut
        {
            get { return NUMPORT_DEFAUT; }
        }

        public DateTime Date_Fichier_Produits
        {
            get { return _Date_Fichier_Produits; }
        }

        public bool Ecriture_Fichier_CA_possible
        {
            get { return _Ecriture_Fichier_CA_Possible; }
        }

        /// <summary>
        /// Call again whenever _XmlPathLicences changes, since Ecriture_Fichier_CA_possible only
        /// returns the result stored by the last check.
        /// </summary>
        public void Verifier_Droits_Ecriture_Fichier_CA()
        {
            _Ecriture_Fichier_CA_Possible = FileTools.CanWrite(_XmlPathLicences);
        }

        /// <summary>
        /// Each call starts again from _Texte_Statut_Licence, so two calls keep only the second
        /// text instead of chaining both; the joining with the ". " separator is left to
        /// StringTools.Concat.
        /// </summary>
        public void Add_Texte_Statut(string p_Texte)
        {
            _Texte_Statut = _Texte_Statut_Licence;
            StringTools.Concat(ref _Texte_Statut, ". ", p_Texte);
        }

        /// <summary>
        /// Default for managers that cannot write a licence file: always reports failure unless a
        /// subclass overrides it.
        /// </summary>
        public virtual bool Ecrire_Fichier_Licence()
        {
            return false;
        }

        /// <summary>
        /// Returns null here, meaning no key was declared; subclasses override it to build a key
        /// from the string and part number.
        /// </summary>
        public virtual ClaCleActivation Declarer_CA(string p_chaine_CA, byte p_partie)
        {
            return null;
        }

        public virtual ClaLicence Ajouter_CA(ClaCleActivation p_oCA)
        {
            return null;
        }

        /// <summary>
        /// Drops the loaded licences by creating new empty containers; references that callers took
        /// earlier still point at the old ones.
        /// </summary>
        protected void fr_RAZ_Listes_Licences()
        {
            _DicLicences = new Dictionary<string, ClaLicence>();
            _dsLicences = new dsLicences();
        }

        /// <summary>
        /// Passes this manager's localisation and key type to the static overload, which does all
        /// the work.
        /// </summary>
        public void Set_Message_Erreur_CA(ref ClaCleActivation p_CA)
        {
            Set_Message_Erreur_CA(_oLocal, _Type_Cle, ref p_CA);
        }

        /// <summary>
        /// The texts of the activation key errors, which ClaLicenceNommee hands on for the codes it
        /// does not raise alone.
        /// </summary>
        internal static void Set_Message_Erreur_CA(ClaLocalisation _oLocal, ClaCleActivation.eTypeCleActivation _Type_Cle, ref ClaCleActivation p_CA)
        {
            string sMsg;

            // A null code is handled like an empty one, meaning no error: the text then depends
            // only on whether the key was accepted.
            switch (p_CA.Code_Erreur ?? "")
            {
                case "":
                    if (p_CA.Acceptee)
                    {
                        sMsg = _oLocal.GetText(0, "_#0027", "Clé acceptée.");
                    }
                    else
                    {
                        sMsg = _oLocal.GetText(0, "_#0028", "Clé ignorée.");
                    }
                    break;
                case "E#0251":
                    sMsg = _oLocal.GetText(0, "_#0029", "L'utilisation d'une clé temporaire a échoué.");
                    break;
                // Several codes share one text; any code not listed falls through to the generic
                // "not valid" message.
                case "E#0252":
                case "E#0253":
                    sMsg = _oLocal.GetText(0, "_#0041", "La protection logicielle a mis fin à cette licence temporaire.");
                    break;
                case "E#0301":
                case "E#0302":
                    sMsg = _oLocal.GetText(0, "_#0084", "Un élément technique a peut-être été changé sur ce poste. Veuillez contacter Brightline Systems pour obtenir une nouvelle clé d'activation.");
                    break;
                case "E#0303":
                    sMsg = _oLocal.GetText(0, "_#0092", "La clé temporaire est périmée.");
                    break;
                case "E#0306":
                case "E#0307":
                case "E#0308":
                case "E#0309":
                    sMsg = _oLocal.GetText(0, "_#0230", "Erreur de saisie de la clé d'activation.");
                    break;
                case "E#0310":
                    // The key's part number is handed to GetText as the %1 argument.
                    sMsg = _oLocal.GetText(0, "_#0046", "La partie de clé d'activation (%1) est incorrecte.", p_CA.Partie.ToString());
                    break;
                case "E#0311":
                    sMsg = _oLocal.GetText(0, "_#0231", "La clé d'activation existe déjà.");
                    break;
                case "E#0314":
                    sMsg = _oLocal.GetText(0, "_#0232", "La clé d'activation est incompatible avec ce logiciel.");
                    break;
                case "E#0315":
                    // This is the one code whose text depends on the manager's key type: Monoposte
                    // managers get the new-installation text, and every other type gets the
                    // version-mismatch text.
                    if (_Type_Cle == ClaCleActivation.eTypeCleActivation.Monoposte)
                    {
                        sMsg = _oLocal.GetText(0, "_#0128", "Une nouvelle version du logiciel a été installée sur ce poste. Veuillez saisir la clé d'activation fournie par Brightline Systems.");
                    }
                    else
                    {
                        sMsg = _oLocal.GetText(0, "_#0050", "La clé d'activation est incompatible avec la version de ce logiciel.");
                    }
                    break;
                case "E#0316":
                    sMsg = _oLocal.GetText(0, "_#0053", "La clé d'activation n'est afférente à aucun environnement.");
                    break;
                case "E#0317":
                    sMsg = _oLocal.GetText(0, "_#0054", "La clé d'activation est afférente à un environnement.");
                    break;
                case "E#0452":
                    sMsg = _oLocal.GetText(0, "_#0057", "Volume Licence Server ne gère pas ce produit ou cette version de produit.");
                    break;
                case "E#0503":
                    sMsg = _oLocal.GetText(0, "_#0345", "L'utilisation de cette clé d'activation n'est plus autorisée.");
                    break;
                default:
                    sMsg = _oLocal.GetText(0, "_#0058", "La clé d'activation n'est pas valide.");
                    break;
            }

            // The message carries the code without its first two characters, so E#0310 becomes
            // "[0310] " followed by the text; a null or empty code gets the bare text.
            if (string.IsNullOrEmpty(p_CA.Code_Erreur))
            {
                p_CA.Message_Erreur = sMsg;
            }
            else
            {
                p_CA.Message_Erreur = "[" + p_CA.Code_Erreur.Substring(2) + "] " + sMsg;
            }

            // The status text is chosen from the key's flags alone, whatever message was picked
            // above.
            f_Set_Texte_Statut_CA(_oLocal, ref p_CA);
        }

        /// <summary>
        /// Tests run in order: Acceptee beats Valide, which beats Perimee, so a key that is neither
        /// accepted, valid nor expired ends as "Non Valide". An accepted temporary key shows its
        /// DL_Date in short date format.
        /// </summary>
        private static void f_Set_Texte_Statut_CA(ClaLocalisation _oLocal, ref ClaCleActivation p_CA)
        {
            if (p_CA.Acceptee)
            {
                if (p_CA.Temporaire)
                {
                    p_CA.Texte_Statut = _oLocal.GetText(0, "_#0059", "Temp.->%1", p_CA.DL_Date.ToShortDateString());
                }
                else
                {
                    p_CA.Texte_Statut = _oLocal.GetText(0, "_#0060", "Permanente");
                }
            }
            else
            {
                if (p_CA.Valide)
                {
                    if (p_CA.Temporaire)
                    {
                        p_CA.Texte_Statut = _oLocal.GetText(0, "_#0061", "Temp. (Ignorée)");
                    }
                    else
                    {
                        p_CA.Texte_Statut = _oLocal.GetText(0, "_#0233", "Perm. (Ignorée)");
                    }
                }
                else
                {
                    if (p_CA.Perimee)
                    {
                        p_CA.Texte_Statut = _oLocal.GetText(0, "_#0064", "Périmée");
                    }
                    else
                    {
                        p_CA.Texte_Statut = _oLocal.GetText(0, "_#0066", "Non Valide");
                    }
                }
            }
        }

        /// <summary>
        /// Two characters, IL then VL, each written as one base-32 digit, which holds the values 0
        /// to 31.
        /// </summary>
        public static string Construire_Cle_Produit(byte p_IL, byte p_VL)
        {
            return NumerationTools.Convert_Integer_To_Base32(p_IL, 1) + NumerationTools.Convert_Integer_To_Base32(p_VL, 1);
        }

        /// <summary>
        /// Same as the four-argument form with NC set to 0.
        /// </summary>
        public static string Construire_Cle_Licence(byte p_IL, byte p_VL, string p_CRCE)
        {
            return Construire_Cle_Licence(p_IL, p_VL, p_CRCE, 0);
        }

        /// <summary>
        /// Layout: IL digit, VL digit, p_CRCE as given, then NC digit; with a four-character CRCE
        /// the result is seven characters long.
        /// </summary>
        public static string Construire_Cle_Licence(byte p_IL, byte p_VL, string p_CRCE, byte p_NC)
        {
            return NumerationTools.Convert_Integer_To_Base32(p_IL, 1) + NumerationTools.Convert_Integer_To_Base32(p_VL, 1) + p_CRCE + NumerationTools.Convert_Integer_To_Base32(p_NC, 1);
        }

        /// <summary>
        /// Reverses Construire_Cle_Produit by reading only the first two characters; a shorter
        /// string yields 0 for both values, and any characters after the second are ignored.
        /// </summary>
        public static void Decomposer_Cle_Produit(string p_Cle_Produit, ref byte p_IL, ref byte p_VL)
        {
            if (p_Cle_Produit.Length >= 2)
            {
                p_IL = (byte)NumerationTools.Convert_Base32_To_Integer(p_Cle_Produit.Substring(0, 1));
                p_VL = (byte)NumerationTools.Convert_Base32_To_Integer(p_Cle_Produit.Substring(1, 1));
            }
            else
            {
                p_IL = 0;
                p_VL = 0;
            }
        }

        /// <summary>
        /// Reads IL, VL and the four CRCE characters at positions 2 to 5; the NC digit that
        /// Construire_Cle_Licence appends is never returned. A string under six characters gives 0,
        /// 0 and "0000".
        /// </summary>
        public static void Decomposer_Cle_Licence(string p_Cle_Licence, ref byte p_IL, ref byte p_VL, ref string p_CRCE)
        {
            if (p_Cle_Licence.Length >= 6)
            {
                p_IL = (byte)NumerationTools.Convert_Base32_To_Integer(p_Cle_Licence.Substring(0, 1));
                p_VL = (byte)NumerationTools.Convert_Base32_To_Integer(p_Cle_Licence.Substring(1, 1));
                p_CRCE = p_Cle_Licence.Substring(2, 4);
            }
            else
            {
                p_IL = 0;
                p_VL = 0;
                p_CRCE = "0000";
            }
        }

    }
}
