/*
 * Builds a plain-text diagnostic report in InfosText, either for an exception or for the licence
 * state of the application. Each public Construire_ method calls private fm_Afficher_ helpers in a
 * fixed order. Each helper appends one section, with labels taken from the _oLocal localizer, so
 * the order of calls is the order of the sections. The error and licence builders clear the text
 * first, but both Construire_Infos_Demande_Licence overloads append to whatever is already there.
 * The licence managers and the SansLicence flag are kept on the instance and read by later builds.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Windows.Forms;
namespace CalreVo.Kernel
{
    public class claEnvInfos
    {
        public string InfosText
        {
            get
            {
                return _InfosText;
            }
            set
            {
                _InfosText = value;
            }
        }

        /// <summary>
        /// When true, the licence and named-licence-server sections return without adding text. The
        /// key list of fm_Afficher_Cles does not check this flag.
        /// </summary>
        public bool SansLicence
        {
            get
            {
                return _SansLicence;
            }
            set
            {
                _SansLicence = value;
            }
        }

        /// <summary>
        /// Same report without a version, so the Version line is shown only if a licence manager
        /// was set by an earlier licence build on this instance.
        /// </summary>
        public void Construire_Infos_Erreur(string p_AppName, Exception p_Exception, string p_Source_Exception = "")
        {
            Construire_Infos_Erreur(p_AppName, "", p_Exception, p_Source_Exception);
        }

        /// <summary>
        /// p_Exception must not be null, because the header dereferences its Message, StackTrace
        /// and Data.
        /// </summary>
        public void Construire_Infos_Erreur(string p_AppName, string p_Version, Exception p_Exception, string p_Source_Exception = "")
        {
            _AppName = p_AppName;
            _Version = p_Version;
            _Exception = p_Exception;
            _Source_Exception = p_Source_Exception;
            _InfosText = "";
            // Sections appear in the order of these calls. The header goes first so the message
            // and stack trace open the report, and the separator closes it.
            fm_Afficher_Entete_rapport_erreur();
            fm_Afficher_Poste_travail();
            fm_Afficher_Poste_travail_Avance();
            fm_Afficher_SQLServer();
            fm_Afficher_Application();
            fm_Afficher_Application_Avance();
            fm_Afficher_Fichiers();
            fm_Afficher_trait();
        }

        /// <summary>
        /// p_LicenceManager must be set and carry its key dictionaries, because the licence and key
        /// sections read its members without a null check. It stays stored, so later error reports
        /// on this instance show its version name.
        /// </summary>
        public void Construire_Infos_Licence(ref claLicenceManager p_LicenceManager)
        {
            _oLicenceManager = p_LicenceManager;
            _InfosText = "";
            fm_Afficher_Poste_travail();
            fm_Afficher_Poste_travail_Avance();
            fm_Afficher_SQLServer();
            fm_Afficher_Oracle();
            fm_Afficher_Application();
            fm_Afficher_Application_Avance();
            fm_Afficher_Licence();
            fm_Afficher_Cles();
            fm_Afficher_Fichiers();
            fm_Afficher_trait();
        }

        /// <summary>
        /// _InfosText is not cleared here, so calling this after another build adds the request
        /// sections below the earlier text.
        /// </summary>
        public void Construire_Infos_Demande_Licence(ref claLicenceManager p_LicenceManager)
        {
            _oLicenceManager = p_LicenceManager;
            fm_Afficher_Application();
            fm_Afficher_Poste_travail();
            fm_Afficher_Licence();
            fm_Afficher_Cles();
            fm_Afficher_trait();
        }

        /// <summary>
        /// Only the workstation block, the named-licence server block and the closing separator are
        /// appended, again without clearing earlier text.
        /// </summary>
        public void Construire_Infos_Demande_Licence(ref claLicenceManagerServeurLN p_LicenceManager)
        {
            _oLicenceManagerLN = p_LicenceManager;
            fm_Afficher_Poste_travail();
            fm_Afficher_Serveur_Licence_Nommee();
            fm_Afficher_trait();
        }

        private string _InfosText = "";
        /// <summary>
        /// Localizer from which every section label is fetched by key, with French fallback text
        /// and argument values passed alongside.
        /// </summary>
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        private claLicenceManager _oLicenceManager;
        private claLicenceManagerServeurLN _oLicenceManagerLN;
        private string _AppName = "";
        private Exception _Exception;
        private bool _SansLicence;

        private string _Source_Exception = "";
        /// <summary>
        /// Start at 1.0 and are overwritten by reference in fm_Afficher_Poste_travail_Avance before
        /// being printed.
        /// </summary>
        private float _XScaleFactor = 1.0f;
        private float _YScaleFactor = 1.0f;
        private string _Version = "";

        private void fm_Afficher_Entete_rapport_erreur()
        {
            // Report title, date, message and optional exception source, then the call stack. Only
            // one level of InnerException is printed; deeper inner exceptions are not followed.
            _InfosText = _InfosText + "--------------------- " + _oLocal.GetText(0, "_#0033", "Rapport d'erreur %1", new[] { _AppName }) + " ---------------------" + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0273", "Date") + "    : " + System.DateTime.Now.ToLongDateString() + " " + System.DateTime.Now.ToShortTimeString() + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0165", "Message") + " : " + _Exception.Message + "\r\n";
            if (!string.IsNullOrWhiteSpace(_Source_Exception))
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0367", "Source exception") + " : " + _Source_Exception + "\r\n";
            }

            _InfosText = _InfosText + _oLocal.GetText(0, "_#0034", "Pile d'appels : ") + "\r\n";
            _InfosText = _InfosText + _Exception.StackTrace + "\r\n";
            if (_Exception.InnerException is object)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0165", "Exception interne") + " : " + _Exception.InnerException.Message + "\r\n";
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0034", "Pile d'appels : ") + "\r\n";
                _InfosText = _InfosText + _Exception.InnerException.StackTrace + "\r\n";
            }

            // A failure while formatting Exception.Data is swallowed. Entries already appended
            // stay in the text and the rest are dropped.
            try
            {
                if (_Exception.Data is object)
                {
                    if (_Exception.Data.Count > 0)
                    {
                        _InfosText += "Data : " + "\r\n";
                        foreach (DictionaryEntry entry in _Exception.Data)
                        {
                            // A null value is written as <null> so that every key still gets a
                            // line, for example "    id=<null>".
                            if (entry.Value is null)
                            {
                                _InfosText = _InfosText + "    " + Conversions.ToString(entry.Key) + "=<null>" + "\r\n";
                            }
                            else
                            {
                                _InfosText = _InfosText + "    " + Conversions.ToString(entry.Key) + "=" + Conversions.ToString(entry.Value) + "\r\n";
                            }
                        }
                    }
                }
            }
            catch
            {
            }

            _InfosText += "\r\n";
        }

        private void fm_Afficher_Poste_travail()
        {
            // The false argument is passed to the claMachineInfo2 constructor as it stands; its
            // machine and domain names fill the first two lines.
            var monPoste = new claMachineInfo2(false);
            _InfosText = _InfosText + "------------------------ " + _oLocal.GetText(0, "_#0036", "Poste de travail") + " ------------------------" + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0037", "Nom machine        : %1", new[] { monPoste.MachineName }) + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0038", "Nom domaine        : %1", new[] { monPoste.DomainName }) + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0039", "Nom utilisateur    : %1", new[] { Environment.UserName }) + "\r\n";
            // SessionName may be missing from the environment, so null becomes an empty value
            // instead of failing in the argument array.
            string S = Environment.GetEnvironmentVariable("SessionName");
            if (S is null)
                S = "";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0080", "Nom session        : %1", new[] { S }) + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0256", "Système            : %1", new[] { RuntimeInformation.OSDescription + " (" + Environment.OSVersion.Version.ToString() + ")" }) + "\r\n";
            // This checks the operating system, not the process. The process bitness is reported
            // separately in the Application section.
            if (Environment.Is64BitOperatingSystem)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0257", "Architecture       : %1", new[] { "x64" }) + "\r\n";
            }
            else
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0257", "Architecture       : %1", new[] { "x86" }) + "\r\n";
            }

            _InfosText = _InfosText + _oLocal.GetText(0, "_#0258", "Framework          : %1", new[] { SystemTools.FrameworkVersion_List() }) + "\r\n";
        }

        private void fm_Afficher_Poste_travail_Avance()
        {
            int i = 0;
            // Screens are numbered from 1 in the order of Screen.AllScreens. With two screens, the
            // first at 1920 x 1080 and primary, the first line reads "Ecran 1 ... : 1920 x 1080
            // Primary". The marker is added before the line break.
            foreach (Screen EcranX in Screen.AllScreens)
            {
                i += 1;
                _InfosText += _oLocal.GetText(0, "_#0274", "Ecran %1            : %2", new[] { Conversions.ToString(i), Conversions.ToString(EcranX.Bounds.Width) + " x " + Conversions.ToString(EcranX.Bounds.Height) });
                if (EcranX.Primary)
                {
                    _InfosText += " Primary";
                }

                _InfosText += "\r\n";
            }

            // SetScaleFactor writes both fields through ref, and they print with two decimals, for
            // example "1.25 x 1.25".
            SystemTools.SetScaleFactor(ref _XScaleFactor, ref _YScaleFactor);
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0259", "Echelle Ecran      : %1", new[] { _XScaleFactor.ToString("0.00") + " x " + _YScaleFactor.ToString("0.00") }) + "\r\n";

            // Reading the temp path is guarded, so a failure only leaves out that line.
            try
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0103", "Rép.Temp           : %1", new[] { System.IO.Path.GetTempPath() }) + "\r\n";
            }
            catch
            {
            }
        }

        private void fm_Afficher_SQLServer()
        {
            ClaRegistryBase reg = new ClaRegistryBase();
            string R = "";
            _InfosText += "--------------------------- SQL Server ---------------------------" + "\r\n";
            // An empty result stands for the not-installed case: one localized line is written and
            // the method returns early. Any other text is copied as returned.
            R = SQLServerInfo.Controler_Installation();
            if (R.Length == 0)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0260", "Instance Northwind non installée") + "\r\n";
                return;
            }

            _InfosText = _InfosText + R + "\r\n";
        }

        /// <summary>
        /// Splits the Path environment variable on ';' and lists every entry containing "oracle" in
        /// any case. The header is written once, before the first match, and the section is absent
        /// when nothing matches. For "C:\oracle\bin;C:\Windows" it prints the header and one Path
        /// line.
        /// </summary>
        private void fm_Afficher_Oracle()
        {
            var blnFlag = false;
            foreach (string item in My.MyProject.Application.GetEnvironmentVariable("Path").Split(new[] { ';' }))
            {
                if (item.ToLower().Contains("oracle"))
                {
                    if (!blnFlag)
                    {
                        _InfosText += "--------------------------- Oracle -------------------------------" + "\r\n";
                        blnFlag = true;
                    }

                    _InfosText = _InfosText + "Path               : " + item + "\r\n";
                }
            }
        }

        private void fm_Afficher_Application()
        {
            _InfosText = _InfosText + "-------------------------- " + _oLocal.GetText(0, "_#0043", "Application") + " ---------------------------" + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0009", "Application        : %1", new[] { Application.ProductName }) + "\r\n";
            // The licence manager's version name takes priority. The passed _Version is used only
            // when no manager has been set, and nothing is printed when both are missing.
            if (_oLicenceManager is object)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0049", "Version            : %1", new[] { _oLicenceManager.Nom_Version }) + "\r\n";
            }
            else if (!string.IsNullOrWhiteSpace(_Version))
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0049", "Version            : %1", new[] { _Version }) + "\r\n";
            }

            // Reports the bitness of the running process, which can be x86 on a 64-bit system.
            if (Environment.Is64BitProcess)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0261", "Processus          : %1", new[] { "x64" }) + "\r\n";
            }
            else
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0261", "Processus          : %1", new[] { "x86" }) + "\r\n";
            }
        }

        private void fm_Afficher_Application_Avance()
        {
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0045", "Ligne de commande  : %1", new[] { Environment.CommandLine }) + "\r\n";
            // Reads the Emplacement value with LocalMachine set. racine and entreprise are empty
            // strings passed by reference, and whatever Read returns is printed as it is.
            ClaRegistryManager moEmp = new ClaRegistryManager();
            moEmp.LocalMachine = true;
            string valeurLue;
            var racine = "";
            string gamme = "Emplacement";
            var entreprise = "";
            valeurLue = moEmp.Read(ref racine, ref gamme, ref entreprise);
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0030", "Emplacement (reg.) : %1", new[] { valeurLue }) + "\r\n";
            claXmlIniManager oConfig = new claXmlIniManager();
            // "?" remains when loading the global user configuration throws. An empty value means
            // the file loaded but had no Language entry under Preferences.
            string l_Langage = "?";
            try
            {
                oConfig.Load_UserFolderGlobal();
                l_Langage = oConfig.GetValue("Preferences", "Language", "");
            }
            catch
            {
            }

            _InfosText = _InfosText + _oLocal.GetText(0, "_#0032", "Langage") + "            : " + l_Langage + "\r\n";
            oConfig = null;
        }

        private void fm_Afficher_Licence()
        {
            if (_SansLicence)
            {
                return;
            }

            _InfosText = _InfosText + "---------------------------- " + _oLocal.GetText(0, "_#0047", "Licence") + " -----------------------------" + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0048", "Produit            : %1", new[] { _oLicenceManager.LIC_IL.ToString() + "-" + _oLicenceManager.LIC_VL.ToString() }) + "\r\n";
            // The environment line is skipped only for the exact value "0000". A null code becomes
            // empty, so it is printed as an empty environment.
            if ((_oLicenceManager.LIC_CRCE ?? "") != "0000")
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0211", "Environnement      : %1", new[] { _oLicenceManager.LIC_CRCE }) + "\r\n";
            }

            _InfosText = _InfosText + _oLocal.GetText(0, "_#0011", "Statut             : %1", new[] { _oLicenceManager.Texte_Statut }) + "\r\n";
            // The VLS server line is printed only when a server name is set; the port follows
            // after a colon.
            if (_oLicenceManager.VLS_NomServeur.Length > 0)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0212", "Serveur VLS        : %1:%2", new[] { _oLicenceManager.VLS_NomServeur, _oLicenceManager.VLS_NumPortServeur }) + "\r\n";
            }

            if (_oLicenceManager.Code_Erreur.Length > 0)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0214", "Message            : %1", new[] { _oLicenceManager.Message_Erreur }) + "\r\n";
            }

            // MinValue is treated as no product-file date, so the line is left out.
            if (_oLicenceManager.Date_Fichier_Produits != System.DateTime.MinValue)
            {
                _InfosText += _oLocal.GetText(0, "_#0215", "Fichier Produits       : %1", new[] { _oLicenceManager.Date_Fichier_Produits.ToShortDateString() });
            }
        }

        private void fm_Afficher_Cles()
        {
            // Lists the workstation key, then each licence with its status and error. Under each
            // licence come its activation keys: part 1 shows the key with its status and error,
            // and other parts show only their number and value.
            _InfosText = _InfosText + "----------------------------- " + _oLocal.GetText(0, "_#0216", "Clés") + " -------------------------------" + "\r\n";
            _InfosText = _InfosText + _oLocal.GetText(0, "_#0238", "Clé Poste          : %1", new[] { _oLicenceManager.ClePoste.CP }) + "\r\n";
            foreach (ClaLicence oLicence in _oLicenceManager.DicLicences.Values)
            {
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0217", "Licence : [%1-%2-%3] %4", new string[] { oLicence.LIC_IL.ToString(), oLicence.LIC_VL.ToString(), oLicence.LIC_CRCE, oLicence.Description }) + " " + oLicence.Texte_Statut + "\r\n";
                if (oLicence.Code_Erreur.Length > 0)
                {
                    _InfosText = _InfosText + "==>" + oLicence.Message_Erreur + "\r\n";
                }

                foreach (ClaCleActivation oCA in oLicence.Dic_CA.Values)
                {
                    if (oCA.Partie == 1)
                    {
                        _InfosText = _InfosText + "  " + _oLocal.GetText(0, "_#0218", "Clé d'Activation   : %1", new[] { oCA.CA }) + " " + oCA.Texte_Statut + "\r\n";
                        if (oCA.Code_Erreur.Length > 0)
                        {
                            _InfosText = _InfosText + "==>" + oCA.Message_Erreur + "\r\n";
                        }
                    }
                    else
                    {
                        // The template puts %2 before %1. The array holds the key then the part
                        // number, so part 2 of key K prints as "Partie 2 ... : K".
                        _InfosText = _InfosText + "  " + _oLocal.GetText(0, "_#0219", "Partie %2           : %1", new[] { oCA.CA, Conversions.ToString(oCA.Partie) }) + "\r\n";
                    }
                }
            }
        }

        private void fm_Afficher_Serveur_Licence_Nommee()
        {
            if (_SansLicence)
            {
                return;
            }

            _InfosText = _InfosText + _oLocal.GetText(0, "_#0362", "Version VLA        : %1", new[] { _oLicenceManagerLN.Version_Application }) + "\r\n";
            if (_oLicenceManagerLN.Code_Erreur.Length > 0)
            {
                _InfosText = _InfosText + "==>" + _oLicenceManagerLN.Message_Erreur + "\r\n";
            }

            // Named licences are listed only if loading from Path_Repertoire_Serveur returns true;
            // otherwise only the version and error lines remain.
            if (_oLicenceManagerLN.Charger_Licences_Serveur(_oLicenceManagerLN.Path_Repertoire_Serveur))
            {
                var oDV = new DataView();
                oDV.Table = (DataTable)_oLicenceManagerLN.dsLicences.lic_licence;
                oDV.RowFilter = "";
                // The empty filter keeps every row. Sorting by the IL, VL, CRCE and NC columns
                // lists configurations grouped by product, then version, environment and
                // configuration number.
                oDV.Sort = _oLicenceManagerLN.dsLicences.lic_licence.ILColumn.ColumnName + "," + _oLicenceManagerLN.dsLicences.lic_licence.VLColumn.ColumnName + "," + _oLicenceManagerLN.dsLicences.lic_licence.CRCEColumn.ColumnName + "," + _oLicenceManagerLN.dsLicences.lic_licence.NCColumn.ColumnName;
                foreach (DataRowView oDRV in oDV)
                    fm_Afficher_Licence_Nommee(((dsLicencesNommees.lic_licenceRow)oDRV.Row).Path);
            }
        }

        private void fm_Afficher_Licence_Nommee(string p_path)
        {
            // A licence file whose Fichier_charge is false adds nothing, not even a header.
            ClaLicenceNommee oLicence = _oLicenceManagerLN.Charger_Fichier_Licence(p_path);
            if (oLicence.Fichier_charge)
            {
                _InfosText = _InfosText + "------------------ " + _oLocal.GetText(0, "_#0363", "Configuration") + " " + oLicence.Nom_Produit + " " + oLicence.Nom_Version + " -------------------" + "\r\n";
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0364", "N° configuration   : %1", new[] { oLicence.LIC_NC.ToString() }) + "\r\n";
                _InfosText = _InfosText + _oLocal.GetText(0, "_#0365", "Description        : %1", new[] { oLicence.Description }) + "\r\n";
                if ((oLicence.LIC_CRCE ?? "") != "0000")
                {
                    _InfosText = _InfosText + _oLocal.GetText(0, "_#0211", "Environnement      : %1", new[] { oLicence.LIC_CRCE }) + "\r\n";
                }

                _InfosText = _InfosText + _oLocal.GetText(0, "_#0011", "Statut             : %1", new[] { oLicence.Texte_Statut }) + "\r\n";
                if (oLicence.Code_Erreur.Length > 0)
                {
                    _InfosText = _InfosText + "==>" + oLicence.Message_Erreur + "\r\n";
                }

                foreach (ClaCleActivation oCA in oLicence.Dic_CA.Values)
                {
                    if (oCA.Partie == 1)
                    {
                        _InfosText = _InfosText + "  " + _oLocal.GetText(0, "_#0218", "Clé d'Activation   : %1", new[] { oCA.CA }) + " " + oCA.Texte_Statut + "\r\n";
                        if (oCA.Code_Erreur.Length > 0)
                        {
                            _InfosText = _InfosText + "==>" + oCA.Message_Erreur + "\r\n";
                        }
                    }
                    else
                    {
                        _InfosText = _InfosText + "  " + _oLocal.GetText(0, "_#0219", "Partie %2           : %1", new[] { oCA.CA, Conversions.ToString(oCA.Partie) }) + "\r\n";
                    }
                }
            }
        }

        private void fm_Afficher_Fichiers()
        {
            // Lists exe and dll files in the startup folder, then the dll files of its x86 and x64
            // subfolders, which are given as relative names.
            string rep = Application.StartupPath;
            _InfosText = _InfosText + "---------------------------- " + _oLocal.GetText(0, "_#0153", "Fichiers") + " ----------------------------" + "\r\n";
            // Exe
            fm_Afficher_Fichiers_Sous_Dossier(rep, "exe");
            // Dll
            fm_Afficher_Fichiers_Sous_Dossier(rep, "dll");
            // Dll x86
            fm_Afficher_Fichiers_Sous_Dossier("x86", "dll", true);
            // Dll x64
            fm_Afficher_Fichiers_Sous_Dossier("x64", "dll", true);
        }

        private void fm_Afficher_Fichiers_Sous_Dossier(string p_Rep, string p_Ext, bool p_SousDossier = false)
        {
            string rep;
            string d;
            string j;
            FileVersionInfo fi;

            // Si sous-dossier, le répertoire passé en param est relatif au répertoire de l'application
            if (p_SousDossier)
            {
                // Subfolder names are combined with the startup path here, so the relative name
                // can still prefix each line printed.
                rep = Application.StartupPath + @"\" + p_Rep;
            }
            else
            {
                rep = p_Rep;
            }

            // Visual Basic Dir starts a listing with a pattern and then returns the next match on
            // each call with no argument. It returns an empty string when none remain, which ends
            // the loop. Its position is global, so no other Dir call may run inside this loop.
            d = Microsoft.VisualBasic.FileSystem.Dir(rep + @"\*." + p_Ext);
            while (!string.IsNullOrEmpty(d))
            {
                j = rep + @"\" + d;
                fi = FileVersionInfo.GetVersionInfo(j);
                var oFileInfo = new System.IO.FileInfo(j);
                oFileInfo.Refresh();
                if (p_SousDossier)
                {
                    _InfosText = _InfosText + p_Rep + @"\";
                }

                string l = fi.FileMajorPart + "." + fi.FileMinorPart + "." + fi.FileBuildPart + "." + fi.FilePrivatePart;
                l = "v " + l;

                _InfosText = _InfosText + d.PadRight(40, ' ') + l.PadRight(25, ' ');
                _InfosText += oFileInfo.LastWriteTime.ToString("dd/MM/yyyy HH:mm");
                _InfosText += "\r\n";
                d = Microsoft.VisualBasic.FileSystem.Dir();
            }
        }

        /// <summary>
        /// Closes a report with a dashed line and a blank line; every builder calls it last.
        /// </summary>
        private void fm_Afficher_trait()
        {
            _InfosText += "------------------------------------------------------------------" + "\r\n";
            _InfosText += "" + "\r\n";
        }
    }
}
