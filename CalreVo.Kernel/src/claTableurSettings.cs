/*
 * Holds the spreadsheet settings: which spreadsheet program is chosen, a relay flag, a port
 * number, and date-part and date-pattern strings for Excel and for OpenOffice. Load reads them
 * through the claXmlIniManager given to the constructor. When a section lacks its default-date
 * key, Load falls back to the language-dependent Reset_Excel or Reset_OpenOffice. Update pushes
 * the in-memory values back with SetValue, while the Reset methods also call Save. The generic
 * Format_* properties pick the set matching the chosen program. OpenOffice_Enabled gates loading,
 * writing, resetting and selecting OpenOffice, so set it before Load for it to take effect.
 */
using CalreVo.Kernel;

namespace CalreVo.Kernel
{

    public class claTableurSettings
    {

        #region Variables et constantes privées
        /// <summary>
        /// Supplied by the caller and never replaced. Every read and write goes through it, and the
        /// constructor does not check it, so a null manager only fails at the first Load, Update or
        /// Reset call.
        /// </summary>
        private claXmlIniManager _oXmlManager;

        /// <summary>
        /// Each key is prefixed with the name of the section it is stored under, so tableur.* keys
        /// live in "tableur", excel.* in "excel" and openoffice.* in "openoffice".
        /// </summary>
        private const string SECTION_TABLEUR = "tableur";
        private const string SECTION_EXCEL = "excel";
        private const string SECTION_OPENOFFICE = "openoffice";

        // Clé dans le fichier INI
        private const string KEY_TABLEUR_LOGICIEL = "tableur.logiciel";
        private const string KEY_TABLEUR_RELAIS = "tableur.relais";
        private const string KEY_TABLEUR_NUMERO_PORT = "tableur.numeroport";
        

        // Valeur attribuée par défaut à la clé
        private const string DEFAUT_TABLEUR_NUMERO_PORT = "15000";

        // Clé dans le fichier INI
        private const string KEY_EXCEL_FORMAT_JOUR = "excel.format.jour";
        private const string KEY_EXCEL_FORMAT_MOIS = "excel.format.mois";
        private const string KEY_EXCEL_FORMAT_ANNEE = "excel.format.annee";
        private const string KEY_EXCEL_FORMAT_DATEDEFAUT = "excel.format.datedefaut";
        private const string KEY_EXCEL_FORMAT_COULEURNEGATIF = "excel.format.couleurnegatif";

        // Valeur attribuée par défaut à la clé
        private const string DEFAUT_EXCEL_FORMAT_JOUR = "j";
        /// <summary>
        /// French Excel date parts, used by Reset_Excel when the language is "fr". Load also uses
        /// them as per-key fallbacks whenever the excel section exists, whatever the language.
        /// </summary>
        private const string DEFAUT_EXCEL_FORMAT_MOIS = "m";
        private const string DEFAUT_EXCEL_FORMAT_ANNEE = "a";
        private const string DEFAUT_EXCEL_FORMAT_DATEDEFAUT = "jj/mm/aaaa";
        private const string DEFAUT_EXCEL_FORMAT_COULEURNEGATIF = "Rouge";

        /// <summary>
        /// English Excel defaults, chosen by Reset_Excel for any language other than "fr". Of the
        /// two date patterns, the month-first one is used only when the current culture name is
        /// exactly "en-US".
        /// </summary>
        private const string DEFAUT_EXCEL_FORMAT_JOUR_EN = "d";
        private const string DEFAUT_EXCEL_FORMAT_MOIS_EN = "m";
        private const string DEFAUT_EXCEL_FORMAT_ANNEE_EN = "y";
        private const string DEFAUT_EXCEL_FORMAT_DATEDEFAUT_EN = "dd/mm/yyyy";
        private const string DEFAUT_EXCEL_FORMAT_DATEDEFAUT_EN_US = "mm/dd/yyyy";
        private const string DEFAUT_EXCEL_FORMAT_COULEURNEGATIF_EN = "Red";

        // Clé dans le fichier INI
        private const string KEY_OPENOFFICE_FORMAT_JOUR = "openoffice.format.jour";
        private const string KEY_OPENOFFICE_FORMAT_MOIS = "openoffice.format.mois";
        private const string KEY_OPENOFFICE_FORMAT_ANNEE = "openoffice.format.annee";
        private const string KEY_OPENOFFICE_FORMAT_DATEDEFAUT = "openoffice.format.datedefaut";

        // Valeur attribuée par défaut à la clé
        private const string DEFAUT_OPENOFFICE_FORMAT_JOUR = "J";
        /// <summary>
        /// OpenOffice uses upper-case date parts and has no negative-colour setting, so its
        /// defaults stop at the date pattern.
        /// </summary>
        private const string DEFAUT_OPENOFFICE_FORMAT_MOIS = "M";
        private const string DEFAUT_OPENOFFICE_FORMAT_ANNEE = "A";
        private const string DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT = "JJ/MM/AAAA";

        /// <summary>
        /// English OpenOffice defaults. As with Excel, the month-first pattern applies only under
        /// the "en-US" culture.
        /// </summary>
        private const string DEFAUT_OPENOFFICE_FORMAT_JOUR_EN = "D";
        private const string DEFAUT_OPENOFFICE_FORMAT_MOIS_EN = "M";
        private const string DEFAUT_OPENOFFICE_FORMAT_ANNEE_EN = "Y";
        private const string DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT_EN = "DD/MM/YYYY";
        private const string DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT_EN_US = "MM/DD/YYYY";
        #endregion

        #region Constructeur/Destructeur
        /// <summary>
        /// Only stores the manager. Nothing is read until Load is called, so the string settings
        /// stay empty and Relais and Numero_Port stay false and 0 until then.
        /// </summary>
        public claTableurSettings(claXmlIniManager p_XmlManager)
        {
            _oXmlManager = p_XmlManager;
        }
        #endregion

        #region Propriétés
        private eVSLogicielTableur _Logiciel;
        /// <summary>
        /// The setter silently keeps the previous value for OpenOfficeCalc while OpenOffice is
        /// disabled, and for any enum value other than the three listed. Load assigns the field
        /// directly, so it can still hold OpenOfficeCalc or an arbitrary number read from the file.
        /// </summary>
        public eVSLogicielTableur Logiciel
        {
            get { return _Logiciel; }
            set
            {
                if (value == eVSLogicielTableur.Aucun || value == eVSLogicielTableur.Excel ||
                    (value == eVSLogicielTableur.OpenOfficeCalc && _OpenOffice_Enabled))
                {
                    _Logiciel = value;
                }
            }
        }

        /// <summary>
        /// Display name of the chosen program. Aucun or any unlisted value gives the generic
        /// "Tableur".
        /// </summary>
        public string NomLogiciel
        {
            get
            {
                switch (_Logiciel)
                {
                    case eVSLogicielTableur.Excel:
                        return "Excel";
                    case eVSLogicielTableur.OpenOfficeCalc:
                        return "OpenOffice";
                    default:
                        return "Tableur";
                }
            }
        }

        private bool _Relais;
        /// <summary>
        /// The setter accepts any value. Only Load forces the flag to false outside a multi-session
        /// environment.
        /// </summary>
        public bool Relais
        {
            get { return _Relais; }
            set { _Relais = value; }
        }

        private int _Numero_Port;
        /// <summary>
        /// No range check is applied here or when the value is loaded.
        /// </summary>
        public int Numero_Port
        {
            get { return _Numero_Port; }
            set { _Numero_Port = value; }
        }
        /// <summary>
        /// Parses the constant on every call and returns 15000.
        /// </summary>
        public int Numero_Port_DEFAUT
        {
            get
            {
                return System.Convert.ToInt32(DEFAUT_TABLEUR_NUMERO_PORT);
            }
        }

        /// <summary>
        /// Returns the day token of the chosen program and "" for anything else. For example, after
        /// a French Reset_Excel with Logiciel set to Excel, this gives "j".
        /// </summary>
        public string Format_Jour
        {
            get
            {
                switch (_Logiciel)
                {
                    case eVSLogicielTableur.Excel:
                        return _Excel_Format_Jour;
                    case eVSLogicielTableur.OpenOfficeCalc:
                        return _OpenOffice_Format_Jour;
                    default:
                        return "";
                }
            }
        }

        /// <summary>
        /// Same selection as Format_Jour, but for the month token.
        /// </summary>
        public string Format_Mois
        {
            get
            {
                switch (_Logiciel)
                {
                    case eVSLogicielTableur.Excel:
                        return _Excel_Format_Mois;
                    case eVSLogicielTableur.OpenOfficeCalc:
                        return _OpenOffice_Format_Mois;
                    default:
                        return "";
                }
            }
        }
        public string Format_Annee
        {
            get
            {
                switch (_Logiciel)
                {
                    case eVSLogicielTableur.Excel:
                        return _Excel_Format_Annee;
                    case eVSLogicielTableur.OpenOfficeCalc:
                        return _OpenOffice_Format_Annee;
                    default:
                        return "";
                }
            }
        }
        /// <summary>
        /// Same selection for the whole date pattern. For example, after an English reset under the
        /// en-US culture it gives "mm/dd/yyyy" for Excel or "MM/DD/YYYY" for OpenOffice.
        /// </summary>
        public string Format_DateDefaut
        {
            get
            {
                switch (_Logiciel)
                {
                    case eVSLogicielTableur.Excel:
                        return _Excel_Format_DateDefaut;
                    case eVSLogicielTableur.OpenOfficeCalc:
                        return _OpenOffice_Format_DateDefaut;
                    default:
                        return "";
                }
            }
        }

#region Excel propriétés
        private string _Excel_Format_Jour = "";
        public string Excel_Format_Jour
        {
            get { return _Excel_Format_Jour; }
            set { _Excel_Format_Jour = value; }
        }

        private string _Excel_Format_Mois = "";
        public string Excel_Format_Mois
        {
            get { return _Excel_Format_Mois; }
            set { _Excel_Format_Mois = value; }
        }

        private string _Excel_Format_Annee = "";
        public string Excel_Format_Annee
        {
            get { return _Excel_Format_Annee; }
            set { _Excel_Format_Annee = value; }
        }

        private string _Excel_Format_DateDefaut = "";
        public string Excel_Format_DateDefaut
        {
            get { return _Excel_Format_DateDefaut; }
            set { _Excel_Format_DateDefaut = value; }
        }

        /// <summary>
        /// Excel-only setting. No generic Format_* property exposes it, so callers read it
        /// directly.
        /// </summary>
        private string _Excel_Format_CouleurNegatif = "";
        public string Excel_Format_CouleurNegatif
        {
            get { return _Excel_Format_CouleurNegatif; }
            set { _Excel_Format_CouleurNegatif = value; }
        }
#endregion
#region OpenOffice propriétés
        private string _OpenOffice_Format_Jour = "";
        public string OpenOffice_Format_Jour
        {
            get { return _OpenOffice_Format_Jour; }
            set { _OpenOffice_Format_Jour = value; }
        }

        private string _OpenOffice_Format_Mois = "";
        public string OpenOffice_Format_Mois
        {
            get { return _OpenOffice_Format_Mois; }
            set { _OpenOffice_Format_Mois = value; }
        }

        private string _OpenOffice_Format_Annee = "";
        public string OpenOffice_Format_Annee
        {
            get { return _OpenOffice_Format_Annee; }
            set { _OpenOffice_Format_Annee = value; }
        }

        private string _OpenOffice_Format_DateDefaut = "";
        public string OpenOffice_Format_DateDefaut
        {
            get { return _OpenOffice_Format_DateDefaut; }
            set { _OpenOffice_Format_DateDefaut = value; }
        }

        /// <summary>
        /// Starts true. When it is false, Load and Update skip the openoffice section,
        /// Reset_OpenOffice does nothing, and the Logiciel setter refuses OpenOfficeCalc.
        /// </summary>
        private bool _OpenOffice_Enabled = true;
        public bool OpenOffice_Enabled
        {
            get { return _OpenOffice_Enabled; }
            set { _OpenOffice_Enabled = value; }
        }
#endregion
        #endregion

        #region Fonctions publiques
        /// <summary>
        /// p_Language only matters when a section has to be reset. The relay flag and port come
        /// straight from the tableur section with their own defaults.
        /// </summary>
        public void Load(string p_Language)
        {
            // The stored text is parsed with Val, which reads the leading number and gives 0 for
            // non-numeric text. Math.Round then rounds it to even, so "2.5" becomes 2 and "1.5"
            // becomes 2. The result is cast without checking that it names a defined program.
            _Logiciel = (eVSLogicielTableur)System.Math.Round(Microsoft.VisualBasic.Conversion.Val(_oXmlManager.GetValue(SECTION_TABLEUR, KEY_TABLEUR_LOGICIEL, ((int)eVSLogicielTableur.Aucun).ToString())));

            // The stored relay flag is honoured only in a multi-session environment. Otherwise it
            // is forced off, even if the file says True.
            if (SystemTools.MultiSession())
            {
                // The default is "False". Stored text other than True or False, in any letter
                // case, makes Convert.ToBoolean throw, and the exception leaves Load before the
                // port and formats are read.
                _Relais = System.Convert.ToBoolean(_oXmlManager.GetValue(SECTION_TABLEUR, KEY_TABLEUR_RELAIS, System.Convert.ToString(false)));
            }
            else
            {
                _Relais = false;
            }

            // The default is "15000". Stored text that is not an integer makes Convert.ToInt32
            // throw out of Load.
            _Numero_Port = System.Convert.ToInt32(_oXmlManager.GetValue(SECTION_TABLEUR, KEY_TABLEUR_NUMERO_PORT, DEFAUT_TABLEUR_NUMERO_PORT));

            // Propriétés pour Excel
            if (_oXmlManager.KeyExists(SECTION_EXCEL, KEY_EXCEL_FORMAT_DATEDEFAUT))
            {
                // Only the presence of the default-date key decides this branch. Any other Excel
                // key missing from the file falls back to its French default, even when p_Language
                // is not "fr".
                _Excel_Format_Jour = _oXmlManager.GetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_JOUR, DEFAUT_EXCEL_FORMAT_JOUR);
                _Excel_Format_Mois = _oXmlManager.GetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_MOIS, DEFAUT_EXCEL_FORMAT_MOIS);
                _Excel_Format_Annee = _oXmlManager.GetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_ANNEE, DEFAUT_EXCEL_FORMAT_ANNEE);
                _Excel_Format_DateDefaut = _oXmlManager.GetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_DATEDEFAUT, DEFAUT_EXCEL_FORMAT_DATEDEFAUT);
                _Excel_Format_CouleurNegatif = _oXmlManager.GetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_COULEURNEGATIF, DEFAUT_EXCEL_FORMAT_COULEURNEGATIF);
            }
            else
            {
                // Reset_Excel also writes the defaults and saves the manager, so loading can
                // change the settings file.
                Reset_Excel(p_Language);
            }

            // Propriétés pour OpenOffice
            if (_OpenOffice_Enabled)
            {
                // When OpenOffice is disabled, this block is skipped and the OpenOffice fields
                // keep whatever they held before, which is empty on a fresh instance.
                if (_oXmlManager.KeyExists(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_DATEDEFAUT))
                {
                    _OpenOffice_Format_Jour = _oXmlManager.GetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_JOUR, DEFAUT_OPENOFFICE_FORMAT_JOUR);
                    _OpenOffice_Format_Mois = _oXmlManager.GetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_MOIS, DEFAUT_OPENOFFICE_FORMAT_MOIS);
                    _OpenOffice_Format_Annee = _oXmlManager.GetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_ANNEE, DEFAUT_OPENOFFICE_FORMAT_ANNEE);
                    _OpenOffice_Format_DateDefaut = _oXmlManager.GetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_DATEDEFAUT, DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT);
                }
                else
                {
                    // Like the Excel case, this writes and saves the defaults through the manager.
                    Reset_OpenOffice(p_Language);
                }
            }
        }
        /// <summary>
        /// Writes the in-memory values without calling Save and always returns true. Logiciel is
        /// written as its integer and Relais as "True" or "False", which are the forms Load parses
        /// back.
        /// </summary>
        public bool Update()
        {
            // Propriétés communes
            _oXmlManager.SetValue(SECTION_TABLEUR, KEY_TABLEUR_LOGICIEL, ((int)_Logiciel).ToString());
            _oXmlManager.SetValue(SECTION_TABLEUR, KEY_TABLEUR_RELAIS, System.Convert.ToString(_Relais));
            _oXmlManager.SetValue(SECTION_TABLEUR, KEY_TABLEUR_NUMERO_PORT, _Numero_Port.ToString());

            // Propriétés pour Excel
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_JOUR, _Excel_Format_Jour);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_MOIS, _Excel_Format_Mois);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_ANNEE, _Excel_Format_Annee);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_DATEDEFAUT, _Excel_Format_DateDefaut);
            // The negative colour is written only for Excel, matching the keys Load reads.
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_COULEURNEGATIF, _Excel_Format_CouleurNegatif);

            // Propriétés pour OpenOffice
            if (_OpenOffice_Enabled)
            {
                // Runs only while OpenOffice is enabled. Otherwise any OpenOffice values already
                // held by the manager are left as they are.
                _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_JOUR, _OpenOffice_Format_Jour);
                _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_MOIS, _OpenOffice_Format_Mois);
                _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_ANNEE, _OpenOffice_Format_Annee);
                _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_DATEDEFAUT, _OpenOffice_Format_DateDefaut);
            }
            return true;
        }
        /// <summary>
        /// Compares p_Language to "fr" exactly and case-sensitively, so "FR" or "fr-FR" get the
        /// English defaults. For those, the date order follows the current culture, not the
        /// language: "en" under en-US gives "mm/dd/yyyy", while under en-GB it gives "dd/mm/yyyy".
        /// </summary>
        public void Reset_Excel(string p_Language)
        {
            if (p_Language == "fr")
            {
                _Excel_Format_Jour = DEFAUT_EXCEL_FORMAT_JOUR;
                _Excel_Format_Mois = DEFAUT_EXCEL_FORMAT_MOIS;
                _Excel_Format_Annee = DEFAUT_EXCEL_FORMAT_ANNEE;
                _Excel_Format_DateDefaut = DEFAUT_EXCEL_FORMAT_DATEDEFAUT;
                _Excel_Format_CouleurNegatif = DEFAUT_EXCEL_FORMAT_COULEURNEGATIF;
            }
            else
            {
                string v_CurrentCulture = System.Globalization.CultureInfo.CurrentCulture.Name;
                _Excel_Format_Jour = DEFAUT_EXCEL_FORMAT_JOUR_EN;
                _Excel_Format_Mois = DEFAUT_EXCEL_FORMAT_MOIS_EN;
                _Excel_Format_Annee = DEFAUT_EXCEL_FORMAT_ANNEE_EN;
                _Excel_Format_CouleurNegatif = DEFAUT_EXCEL_FORMAT_COULEURNEGATIF_EN;
                if (v_CurrentCulture == "en-US")
                {
                    _Excel_Format_DateDefaut = DEFAUT_EXCEL_FORMAT_DATEDEFAUT_EN_US;
                }
                else
                {
                    _Excel_Format_DateDefaut = DEFAUT_EXCEL_FORMAT_DATEDEFAUT_EN;
                }
            }
            // The chosen defaults are written back and saved right away, so a reset persists
            // without a later Update.
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_JOUR, _Excel_Format_Jour);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_MOIS, _Excel_Format_Mois);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_ANNEE, _Excel_Format_Annee);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_DATEDEFAUT, _Excel_Format_DateDefaut);
            _oXmlManager.SetValue(SECTION_EXCEL, KEY_EXCEL_FORMAT_COULEURNEGATIF, _Excel_Format_CouleurNegatif);
            _oXmlManager.Save();
        }
        public void Reset_OpenOffice(string p_Language)
        {
            // Returns without touching the fields or the manager while OpenOffice is disabled.
            if (! _OpenOffice_Enabled) { return; }

            // Same language and culture rules as Reset_Excel. For example, "de" under the en-US
            // culture still gives "MM/DD/YYYY".
            if (p_Language == "fr")
            {
                _OpenOffice_Format_Jour = DEFAUT_OPENOFFICE_FORMAT_JOUR;
                _OpenOffice_Format_Mois = DEFAUT_OPENOFFICE_FORMAT_MOIS;
                _OpenOffice_Format_Annee = DEFAUT_OPENOFFICE_FORMAT_ANNEE;
                _OpenOffice_Format_DateDefaut = DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT;
            }
            else
            {
                string v_CurrentCulture = System.Globalization.CultureInfo.CurrentCulture.Name;
                _OpenOffice_Format_Jour = DEFAUT_OPENOFFICE_FORMAT_JOUR_EN;
                _OpenOffice_Format_Mois = DEFAUT_OPENOFFICE_FORMAT_MOIS_EN;
                _OpenOffice_Format_Annee = DEFAUT_OPENOFFICE_FORMAT_ANNEE_EN;
                if (v_CurrentCulture == "en-US")
                {
                    _OpenOffice_Format_DateDefaut = DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT_EN_US;
                }
                else
                {
                    _OpenOffice_Format_DateDefaut = DEFAUT_OPENOFFICE_FORMAT_DATEDEFAUT_EN;
                }
            }
            // Persists immediately, like Reset_Excel. No negative-colour key is written for
            // OpenOffice.
            _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_JOUR, _OpenOffice_Format_Jour);
            _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_MOIS, _OpenOffice_Format_Mois);
            _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_ANNEE, _OpenOffice_Format_Annee);
            _oXmlManager.SetValue(SECTION_OPENOFFICE, KEY_OPENOFFICE_FORMAT_DATEDEFAUT, _OpenOffice_Format_DateDefaut);
            _oXmlManager.Save();
        }
        #endregion
    }

}
