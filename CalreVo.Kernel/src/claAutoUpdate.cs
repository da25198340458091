/*
 * Checks a remote manifest for a newer build of the running program, downloads the matching
 * installer into a local cache and launches it. On the next start, it judges whether that install
 * raised the build number. The state that must survive the restart is kept in a per-user XML file
 * through _oXmlManager: waiting installer path, expected size, version and build at download time,
 * and a launched flag. f_RAZ_Fichier_XML_Update_Auto clears that state once a launch fails or its
 * outcome has been judged. Run chains Control_Update_Launched, then CheckUpdate and
 * DownloadUpdateFile when asked and nothing is waiting, then LaunchUpdate; popups and a log file
 * report each step.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.IO;
using System.Windows.Forms;

namespace CalreVo.Kernel
{

    public class claAutoUpdate
    {
        #region "attributs"
        private claWebClient _oClientWeb;
        private string _Distant_UpdateDir;
        private string _Local_UpdateDir;
        private bool _DownloadFileExists;
        private string _DownloadFileName;
        private long _DownloadFileSize;
        /// <summary>
        /// Major.Minor of the running program; both the manifest sections and the saved state are
        /// keyed by it.
        /// </summary>
        private string _ActualVersion;
        /// <summary>
        /// Third part of the product version, compared with the update numbers and build ranges in
        /// the manifest.
        /// </summary>
        private int _ActualUpdateNumber;
        private int _LastUpdateNumber;
        /// <summary>
        /// Path of a downloaded installer not yet launched; empty means nothing is waiting. It is
        /// loaded from the state file, so a download from an earlier session is launched on the
        /// next Run.
        /// </summary>
        private string _WaitingUpdate_FilePath;
        private string _Message;
        private string _Nom_Produit_Etendu;
        private string _Log_FilePath;
        private string _Auto_FilePath;

        private Timer _PopupTimer;
        private frmPopUp _frmPopup;

        private claXmlIniManager _oXmlManager;

        private const string CFG_AUTOUPDATE_SECTION = "AutoUpdate";
        private const string KEY_UPDATE_WAITING = "update_waiting";
        private const string KEY_UPDATE_LAUNCHED = "update_launched";
        private const string KEY_UPDATE_FILESIZE = "update_filesize";
        private const string KEY_LAST_VERSION = "last_version";
        private const string KEY_LAST_UPDATE_NUMBER = "last_update";
        private const string KEY_UPDATE_FILES = "update_files";
        private const string ATTRIBUTE_FILESIZE = "size";
        private const string DIR_INSTALLER = "Installer cache";
        private const string UPDATE_FILENAME = "_update.xml";
        private const string LOG_FILENAME = "_update_log.txt";
        private const string AUTO_FILENAME = "_update_auto.xml";
        #endregion

        #region "Initialisation"
        public claAutoUpdate()
        {

            _DownloadFileName = "";
            _DownloadFileSize = 0L;
            _DownloadFileExists = false;

            _WaitingUpdate_FilePath = "";

            // "Major.Minor" and build of the running program, without the SDK's "+<revision>".
            string[] wVersion = Application.ProductVersion.Split('+')[0].Split('.');
            // Example: a product version of 2.5.17+abc gives _ActualVersion "2.5" and build 17.
            // The version needs at least three parts, and Conversion.Val turns a non-numeric build
            // into 0.
            _ActualVersion = wVersion[0] + "." + wVersion[1];
            _ActualUpdateNumber = (int)Math.Round(Conversion.Val(wVersion[2]));
            _LastUpdateNumber = 0;

            _Message = "";
            _Nom_Produit_Etendu = "";

            _oClientWeb = new claWebClient();

            // The state file sits in the per-user application data folder, named after the
            // lower-cased product name. It is loaded before the waiting path is read from it.
            _Auto_FilePath = Path.Combine(claXmlIniManager.Get_UserAppData_Path(), Application.ProductName.ToLower() + AUTO_FILENAME);
            _oXmlManager = new claXmlIniManager();
            _oXmlManager.Load_ThisPath(_Auto_FilePath);
            _WaitingUpdate_FilePath = _oXmlManager.GetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_WAITING, "");

            _Log_FilePath = Path.Combine(claXmlIniManager.Get_UserAppData_Path(), Application.ProductName.ToLower() + LOG_FILENAME);

            // Relative remote folder passed to claWebClient, used both for the manifest and for
            // the installer files.
            _Distant_UpdateDir = "download/" + Application.ProductName.ToLower() + "/";
            _Local_UpdateDir = Path.Combine(claXmlIniManager.Get_UserAppData_Path(), DIR_INSTALLER);

            // The cache folder is the base that f_GetLocalUpdatePath confines downloads to, so it
            // must exist before any download.
            if (!Directory.Exists(_Local_UpdateDir))
            {
                Directory.CreateDirectory(_Local_UpdateDir);
            }
        }

        ~claAutoUpdate()
        {
            _oLocal = null;
            _oXmlManager = null;
            _oClientWeb = null;
        }
        #endregion

        #region "Propriétés"
        public int ActualUpdateNumber
        {
            get { return _ActualUpdateNumber; }
        }

        public int LastUpdateNumber
        {
            get { return _LastUpdateNumber; }
        } // LASTUPDATENUMBER

        public bool DownloadFileExists
        {
            get { return _DownloadFileExists; }
        }

        public string Message
        {
            get { return _Message; }
        }

        public string Nom_Produit_Etendu
        {
            get { return _Nom_Produit_Etendu; }
            set { _Nom_Produit_Etendu = value; }
        } // Nom_Produit_Etendu
        #endregion

        #region "Méthodes MAJ"
        /// <summary>
        /// Runs one update cycle and returns true only when an installer was started. A failed
        /// earlier update stops the cycle at once, and an installer already waiting skips the check
        /// and the download. With p_CheckUpdate false and nothing waiting, LaunchUpdate finds no
        /// path and the result is false.
        /// </summary>
        public bool Run(bool p_CheckUpdate)
        {
            if (!Control_Update_Launched())
            {
                return false;
            }

            if (p_CheckUpdate && _WaitingUpdate_FilePath.Length == 0)
            {
                if (!CheckUpdate())
                {
                    return false;
                }

                if (!DownloadUpdateFile())
                {
                    return false;
                }
            }

            if (!LaunchUpdate(true))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Downloads the manifest to a temporary file and reads, from the section named by
        /// _ActualVersion, the highest published update number and the installer list. It sets
        /// _DownloadFileName, _DownloadFileSize and _DownloadFileExists, which DownloadUpdateFile
        /// needs, and puts a localised status in _Message. Returns true only when an installer
        /// covers the current build.
        /// </summary>
        public bool CheckUpdate()
        {
            string wStrUrlFile;
            wStrUrlFile = _Distant_UpdateDir + Application.ProductName.ToLower() + UPDATE_FILENAME;
            string wTmpFileName;
            wTmpFileName = Path.GetTempFileName();
            _DownloadFileExists = false;
            _DownloadFileName = "";
            _DownloadFileSize = 0L;
            _Message = "";
            if (!_oClientWeb.DownloadFile(wStrUrlFile, wTmpFileName))
            {
                // After a failed download, this second check tells a missing connection apart from
                // an unreachable or missing manifest.
                if (!_oClientWeb.CheckInternet())
                {
                    _Message = _oLocal.GetText(0, "_#0132", "Connexion Internet impossible.");
                }
                else
                {
                    _Message = _oLocal.GetText(0, "_#0133", "Impossible de télécharger la liste des mises à jour disponibles.");
                }
                return false;
            }
            claXmlIniManager oXmlManagerUpdate;
            oXmlManagerUpdate = new claXmlIniManager(wTmpFileName, eXmlIniLocation.ThisPath);
            File.Delete(wTmpFileName);
            _LastUpdateNumber = (int)Math.Round(Conversion.Val(oXmlManagerUpdate.GetValue(_ActualVersion, KEY_LAST_UPDATE_NUMBER, "0")));
            // No newer build is published for this version, for example last_update 17 while
            // running build 17.
            if (_LastUpdateNumber <= _ActualUpdateNumber)
            {
                _Message = _oLocal.GetText(0, "_#0134", "Aucune mise à jour n'est disponible pour ce programme.");
                return false;
            }
            int min;
            int max;
            // Each entry is keyed by a build range "min-max" and holds an installer file name; the
            // first range containing the current build wins. Example: with entries 10-14 and 15-19
            // and build 17, the second is chosen along with its size attribute. Keys with the dash
            // missing, first or last are skipped, and non-numeric bounds make
            // Conversions.ToInteger throw.
            foreach (var oDataRange in oXmlManagerUpdate.GetData(_ActualVersion, KEY_UPDATE_FILES))
            {
                int tiretPos;
                tiretPos = oDataRange.Key.IndexOf("-");
                if (tiretPos > 0 & tiretPos < oDataRange.Key.Length - 1)
                {
                    min = Conversions.ToInteger(oDataRange.Key.Substring(0, tiretPos));
                    max = Conversions.ToInteger(oDataRange.Key.Substring(tiretPos + 1));
                    if (min <= _ActualUpdateNumber && _ActualUpdateNumber <= max)
                    {
                        _DownloadFileName = oDataRange.Value;
                        _DownloadFileExists = true;
                        _DownloadFileSize = (long)Math.Round(Conversion.Val(oXmlManagerUpdate.GetDataAttribute(_ActualVersion, KEY_UPDATE_FILES, oDataRange.Key, ATTRIBUTE_FILESIZE)));
                        break;
                    }
                }
            }
            if (_DownloadFileExists)
            {
                _Message = _oLocal.GetText(0, "_#0135", "Une mise à jour est disponible pour ce programme.");
            }
            else
            {
                _Message = _oLocal.GetText(0, "_#0134", "Aucune mise à jour n'est disponible pour ce programme.");
            }

            return _DownloadFileExists;
        }

        /// <summary>
        /// Downloads the installer chosen by CheckUpdate into the local cache, with a popup and log
        /// lines at start and end. On success it saves the waiting path, version, build, expected
        /// size and a cleared launched flag. LaunchUpdate and a later session rely on those saved
        /// values.
        /// </summary>
        public bool DownloadUpdateFile()
        {
            string wStrUrlFile;
            wStrUrlFile = _Distant_UpdateDir + _DownloadFileName;
            _Message = "";
            if (!_DownloadFileExists)
            {
                _Message = _oLocal.GetText(0, "_#0134", "Aucune mise à jour n'est disponible pour ce programme.");
                return false;
            }
            // A manifest file name that resolves outside the cache folder, such as one with ..\
            // parts, gives null and stops here before any download.
            string wLocalFilePath = f_GetLocalUpdatePath(_DownloadFileName);
            if (wLocalFilePath == null)
            {
                _Message = _oLocal.GetText(0, "_#0139", "Impossible de télécharger le fichier de mise à jour.");
                return false;
            }
            f_ShowDownloadPopup();
            _WaitingUpdate_FilePath = wLocalFilePath;
            string wMessageDownload;
            var oJournal = new claJournal(_Log_FilePath, true);
            oJournal.AjouterInfo(" Début téléchargement de " + _DownloadFileName);
            if (!_oClientWeb.DownloadFile(wStrUrlFile, _WaitingUpdate_FilePath))
            {
                wMessageDownload = _oClientWeb.Message;
                if (!_oClientWeb.CheckInternet())
                {
                    _Message = _oLocal.GetText(0, "_#0136", "Connexion Internet indisponible.");
                }
                else
                {
                    _Message = _oLocal.GetText(0, "_#0139", "Impossible de télécharger le fichier de mise à jour.") + "\r\n" + wMessageDownload;
                }
                f_HideDownloadPopup();
                oJournal.Dispose();
                return false;
            }
            oJournal.AjouterInfo(" fin   téléchargement de " + _DownloadFileName);
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_WAITING, _WaitingUpdate_FilePath);
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_LAST_VERSION, _ActualVersion);
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_LAST_UPDATE_NUMBER, _ActualUpdateNumber.ToString());
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_LAUNCHED, bool.FalseString);
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_FILESIZE, _DownloadFileSize.ToString());
            _oXmlManager.Save();
            _Message = _oLocal.GetText(0, "_#0141", "Une mise à jour pour ce programme a été téléchargée.");
            f_HideDownloadPopup();

            oJournal.Dispose();
            return true;
        }

        /// <summary>
        /// Starts the waiting installer after checking that it exists and is at least the size
        /// saved at download. A missing or short file clears the saved state so the same file is
        /// not tried again, and shows a failure popup. A saved size of 0 lets any file pass, and a
        /// larger file also passes.
        /// </summary>
        public bool LaunchUpdate(bool p_Silent)
        {
            _Message = "";
            if (_WaitingUpdate_FilePath.Length == 0)
            {
                return false;
            }
            claJournal oJournal;
            FileInfo oFileInfo;
            long fileSize;
            string updateFilename;
            updateFilename = Path.GetFileName(_WaitingUpdate_FilePath);
            oJournal = new claJournal(_Log_FilePath, true);
            if (!File.Exists(_WaitingUpdate_FilePath))
            {
                _Message = _oLocal.GetText(0, "_#0180", "Echec lancement de %1 : fichier introuvable.", updateFilename);
                oJournal.AjouterInfo(_Message);
                oJournal.AjouterInfo(" Chemin : " + _WaitingUpdate_FilePath);
                f_RAZ_Fichier_XML_Update_Auto();
                f_ShowFailedLaunchPopup();
                return false;
            }
            oFileInfo = new FileInfo(_WaitingUpdate_FilePath);
            fileSize = (long)Math.Round(Conversion.Val(_oXmlManager.GetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_FILESIZE, "0")));
            if (oFileInfo.Length < fileSize)
            {
                _Message = _oLocal.GetText(0, "_#0182", "Echec lancement de %1 : taille de fichier incorrecte.", updateFilename);
                oJournal.AjouterInfo(_Message);
                oJournal.AjouterInfo(" Taille attendue : " + fileSize + " - Taille téléchargée : " + oFileInfo.Length);
                f_RAZ_Fichier_XML_Update_Auto();
                f_ShowFailedLaunchPopup();
                return false;
            }
            oJournal.AjouterInfo(" Lancement de " + updateFilename);
            // The launched flag is saved before the installer starts, so the next start of the
            // program judges the outcome in Control_Update_Launched even if this process ends
            // right after.
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_LAUNCHED, bool.TrueString);
            _oXmlManager.Save();
            if (p_Silent)
            {
                Process.Start(_WaitingUpdate_FilePath, "/SP /VERYSILENT /SUPPRESSMSGBOXES");
            }
            else
            {
                Process.Start(_WaitingUpdate_FilePath);
            }
            return true;
        }

        /// <summary>
        /// Judges an update launched in an earlier session and returns false only when it failed;
        /// with the launched flag false there is nothing to judge. A changed Major.Minor is logged
        /// and counted as success without a popup. Same version with a build not above the saved
        /// one (saved 17, still 17) is a failure, while a higher build (19) is a success; in all
        /// three cases the saved state is cleared afterwards.
        /// </summary>
        public bool Control_Update_Launched()
        {
            string lastVersion;
            int lastUpdateNumber;
            claJournal oJournal;
            var res = true;
            if (!Conversions.ToBoolean(_oXmlManager.GetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_LAUNCHED, bool.FalseString)))
            {
                return true;
            }
            oJournal = new claJournal(_Log_FilePath, true);
            lastVersion = _oXmlManager.GetValue(CFG_AUTOUPDATE_SECTION, KEY_LAST_VERSION, "0.0");
            lastUpdateNumber = (int)Math.Round(Conversion.Val(_oXmlManager.GetValue(CFG_AUTOUPDATE_SECTION, KEY_LAST_UPDATE_NUMBER, "0")));
            if ((_ActualVersion ?? "") != (lastVersion ?? ""))
            {
                oJournal.AjouterInfo(" Version changée (maintenant " + _ActualVersion + ") depuis lancement mise à jour : " + Path.GetFileName(_WaitingUpdate_FilePath));
            }
            else if (_ActualUpdateNumber <= lastUpdateNumber)
            {
                oJournal.AjouterInfo(" ECHEC de la mise à jour de " + Path.GetFileName(_WaitingUpdate_FilePath));
                f_ShowFailedUpdatePopup();
                res = false;
            }
            else
            {
                oJournal.AjouterInfo(" Mise à jour réussie de " + Path.GetFileName(_WaitingUpdate_FilePath));
                ShowUpdatePopup();
            }
            f_RAZ_Fichier_XML_Update_Auto();
            oJournal.Dispose();
            return res;
        }

        /// <summary>
        /// Shows the installed-update popup; the timer calls f_PopupTimer_Tick every 30 ms to move
        /// it until it is hidden. An empty Nom_Produit_Etendu is replaced by the product name and
        /// kept for later popups.
        /// </summary>
        public void ShowUpdatePopup()
        {
            _frmPopup = new frmPopUp();
            if (_Nom_Produit_Etendu.Length == 0)
            {
                _Nom_Produit_Etendu = Application.ProductName;
            }
            _frmPopup.Titre = _Nom_Produit_Etendu;
            _frmPopup.Texte = _oLocal.GetText(0, "_#0183", "Une mise à jour de %1 a été installée.", Nom_Produit_Etendu);
            _frmPopup.Show();
            _PopupTimer = new Timer();
            _PopupTimer.Tick += f_PopupTimer_Tick;
            _PopupTimer.Interval = 30;
            _PopupTimer.Start();
        }

        public void ShowLog()
        {
            var oJournal = new claJournal(_Log_FilePath, true);
            oJournal.AfficherJournal();
        }
        #endregion

        #region "Méthodes popup"
        /// <summary>
        /// Same popup and timer as ShowUpdatePopup, in orange with a warning icon, for an update
        /// whose build did not rise.
        /// </summary>
        public void f_ShowFailedUpdatePopup()
        {
            _frmPopup = new frmPopUp();
            if (_Nom_Produit_Etendu.Length == 0)
            {
                _Nom_Produit_Etendu = Application.ProductName;
            }
            _frmPopup.Titre = _Nom_Produit_Etendu;
            _frmPopup.Texte = _oLocal.GetText(0, "_#0184", "Une mise à jour de %1 a échoué.", _Nom_Produit_Etendu);
            _frmPopup.BackColor = Color.Orange;
            _frmPopup.SetIconWarning();
            _frmPopup.Show();
            _PopupTimer = new Timer();
            _PopupTimer.Tick += f_PopupTimer_Tick;
            _PopupTimer.Interval = 30;
            _PopupTimer.Start();
        }

        /// <summary>
        /// Warning popup for an installer that could not be started because it was missing or
        /// smaller than expected.
        /// </summary>
        public void f_ShowFailedLaunchPopup()
        {
            _frmPopup = new frmPopUp();
            if (_Nom_Produit_Etendu.Length == 0)
            {
                _Nom_Produit_Etendu = Application.ProductName;
            }
            _frmPopup.Titre = _Nom_Produit_Etendu;
            _frmPopup.Texte = _oLocal.GetText(0, "_#0185", "Le lancement d'une mise à jour de %1 a échoué.", _Nom_Produit_Etendu);
            _frmPopup.BackColor = Color.Orange;
            _frmPopup.SetIconWarning();
            _frmPopup.Show();
            _PopupTimer = new Timer();
            _PopupTimer.Tick += f_PopupTimer_Tick;
            _PopupTimer.Interval = 30;
            _PopupTimer.Start();
        }

        /// <summary>
        /// Download popup without a timer: it stays up from MoveUp until f_HideDownloadPopup moves
        /// it down and disposes it.
        /// </summary>
        private void f_ShowDownloadPopup()
        {
            _frmPopup = new frmPopUp();
            if (_Nom_Produit_Etendu.Length == 0)
            {
                _Nom_Produit_Etendu = Application.ProductName;
            }
            _frmPopup.Titre = _Nom_Produit_Etendu;
            _frmPopup.Texte = _oLocal.GetText(0, "_#0186", "Téléchargement en cours...", _Nom_Produit_Etendu);
            _frmPopup.SetIconInternet();
            _frmPopup.SetHeight(60);
            _frmPopup.Show();
            _frmPopup.MoveUp();
        }

        /// <summary>
        /// Called on both outcomes of DownloadUpdateFile, after f_ShowDownloadPopup has set
        /// _frmPopup.
        /// </summary>
        private void f_HideDownloadPopup()
        {
            if (_frmPopup is not null)
            {
                _frmPopup.MoveDown();
            }
            _frmPopup.Dispose();
        }
        #endregion

        #region "Méthode génériques"
        /// <summary>
        /// Moves the popup one step per tick; once the form is gone or hidden, the timer stops and
        /// disposes itself. The handler reads the _frmPopup field, so it always acts on the most
        /// recently shown popup.
        /// </summary>
        public void f_PopupTimer_Tick(object sender, EventArgs e)
        {
            if (_frmPopup == null || !_frmPopup.Visible)
            {
                _PopupTimer.Stop();
                _PopupTimer.Dispose();
                return;
            }
            _frmPopup.MovePopup();
        }

        /// <summary>
        /// Returns the full path of p_FileName inside the cache folder. It returns null when the
        /// name is invalid in a path or resolves elsewhere.
        /// </summary>
        private string f_GetLocalUpdatePath(string p_FileName)
        {
            // The base is normalised to end with exactly one separator. Without it, a sibling
            // folder sharing the prefix, such as "Installer cache2", would pass the StartsWith
            // test.
            string wBaseDir = Path.GetFullPath(_Local_UpdateDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string wFullPath;
            try
            {
                wFullPath = Path.GetFullPath(Path.Combine(wBaseDir, p_FileName));
            }
            catch (Exception)
            {
                return null;
            }
            // The comparison ignores case, as Windows file paths do.
            if (!wFullPath.StartsWith(wBaseDir, StringComparison.OrdinalIgnoreCase))
            {
                return null;
            }
            return wFullPath;
        }

        /// <summary>
        /// Resets the saved state to nothing waiting, not launched, size 0 and no version or build.
        /// It also clears the in-memory waiting path so Run does not launch it again.
        /// </summary>
        private void f_RAZ_Fichier_XML_Update_Auto()
        {
            _WaitingUpdate_FilePath = "";
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_WAITING, "");
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_LAUNCHED, bool.FalseString);
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_UPDATE_FILESIZE, "0");
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_LAST_VERSION, "");
            _oXmlManager.SetValue(CFG_AUTOUPDATE_SECTION, KEY_LAST_UPDATE_NUMBER, "0");
            _oXmlManager.Save();
        }
        #endregion


        #region "Localisation"
        /// <summary>
        /// Initialised with its declaration, so it exists before the constructor body runs. Every
        /// user message comes from it, each call giving an id and a French default text.
        /// </summary>
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        #endregion
    }
}
