/*
 * Runs a modal dialog that points the application at a named-licence server file, checks that
 * file, can test a machine and login pair against it, and saves the chosen path. The constructor
 * copies the licence fields from the caller's manager onto a separate server-licence manager,
 * which opens the file. Formulaire_Configurer fills the fields and runs the first check.
 * Action_Verifier_Fichier resets and then sets _Flag_Fichier_valide, _oLicence and the button
 * states, and the user-test and save handlers read these. Both of those buttons re-run the check
 * before they act, and save writes only when the path has changed.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Button, KeyDown and Load handlers are attached with += inside InitializeComponent, so
    /// renaming a handler also means editing its wiring line there.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class frmConfigLicenceNommee : System.Windows.Forms.Form
    {

        private System.ComponentModel.IContainer components;

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The finally block runs base.Dispose even if disposing the component container
            // throws.
            try
            {
                if (disposing && components is not null)
                    components.Dispose();
            }

            finally
            {
                base.Dispose(disposing);
            }
        }

        internal System.Windows.Forms.TextBox txt_Fichier;
        internal System.Windows.Forms.Label lbl_Fichier;
        internal System.Windows.Forms.Button btn_choisir;
        internal System.Windows.Forms.Button btn_zoom;
        internal System.Windows.Forms.Button btn_Verifier_Fichier;
        internal System.Windows.Forms.Label lbl_Statut_Licence;
        internal System.Windows.Forms.GroupBox grp_Test;
        internal System.Windows.Forms.Button btn_Verifier_User;
        internal System.Windows.Forms.Label lbl_Statut_User;
        /// <summary>
        /// Formulaire_Configurer pre-fills this box and txt_MachineName with the current session,
        /// and the user test reads both.
        /// </summary>
        internal System.Windows.Forms.TextBox txt_WindowsName;
        internal System.Windows.Forms.Label lbl_WindowsName;
        internal System.Windows.Forms.TextBox txt_MachineName;
        internal System.Windows.Forms.Label lbl_MachineName;
        internal System.Windows.Forms.Button btn_Annuler;
        internal System.Windows.Forms.Button btn_OK;
        /// <summary>
        /// btn_choisir_Click reuses this single dialog and resets its folder, filter and file name
        /// on each use.
        /// </summary>
        internal System.Windows.Forms.OpenFileDialog OpenFileDialog1;
        /// <summary>
        /// Declared as a Label. The constructor writes the blue rights message here.
        /// </summary>
        internal System.Windows.Forms.Label txt_msg;
        /// <summary>
        /// Captions set here are replaced by Formulaire_Localiser on Load. The two status labels
        /// are cleared by Formulaire_Configurer.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new(typeof(frmConfigLicenceNommee));
            txt_Fichier = new System.Windows.Forms.TextBox();
            lbl_Fichier = new System.Windows.Forms.Label();
            btn_choisir = new System.Windows.Forms.Button();
            btn_choisir.Click += new EventHandler(btn_choisir_Click);
            btn_zoom = new System.Windows.Forms.Button();
            btn_zoom.Click += new EventHandler(btn_zoom_click);
            btn_Verifier_Fichier = new System.Windows.Forms.Button();
            btn_Verifier_Fichier.Click += new EventHandler(btn_Verifier_Fichier_Click);
            lbl_Statut_Licence = new System.Windows.Forms.Label();
            grp_Test = new System.Windows.Forms.GroupBox();
            btn_Verifier_User = new System.Windows.Forms.Button();
            btn_Verifier_User.Click += new EventHandler(btn_Verifier_User_Click);
            lbl_Statut_User = new System.Windows.Forms.Label();
            txt_WindowsName = new System.Windows.Forms.TextBox();
            lbl_WindowsName = new System.Windows.Forms.Label();
            txt_MachineName = new System.Windows.Forms.TextBox();
            lbl_MachineName = new System.Windows.Forms.Label();
            btn_Annuler = new System.Windows.Forms.Button();
            btn_Annuler.Click += new EventHandler(btn_Annuler_Click);
            btn_OK = new System.Windows.Forms.Button();
            btn_OK.Click += new EventHandler(btn_OK_Click);
            OpenFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            txt_msg = new System.Windows.Forms.Label();
            grp_Test.SuspendLayout();
            SuspendLayout();
            // 
            // txt_Fichier
            // 
            txt_Fichier.BackColor = System.Drawing.SystemColors.Window;
            txt_Fichier.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            txt_Fichier.Location = new System.Drawing.Point(245, 19);
            txt_Fichier.Name = "txt_Fichier";
            txt_Fichier.Size = new System.Drawing.Size(510, 20);
            txt_Fichier.TabIndex = 2;
            // 
            // lbl_Fichier
            // 
            lbl_Fichier.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Fichier.Location = new System.Drawing.Point(12, 17);
            lbl_Fichier.Name = "lbl_Fichier";
            lbl_Fichier.Size = new System.Drawing.Size(224, 18);
            lbl_Fichier.TabIndex = 0;
            lbl_Fichier.Text = "xxx ";
            lbl_Fichier.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // btn_choisir
            // 
            btn_choisir.FlatAppearance.BorderSize = 0;
            btn_choisir.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            btn_choisir.Image = (System.Drawing.Image)resources.GetObject("btn_choisir.Image");
            btn_choisir.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_choisir.Location = new System.Drawing.Point(758, 16);
            btn_choisir.Name = "btn_choisir";
            btn_choisir.Size = new System.Drawing.Size(26, 26);
            btn_choisir.TabIndex = 3;
            // 
            // btn_zoom
            // 
            btn_zoom.FlatAppearance.BorderSize = 0;
            btn_zoom.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            btn_zoom.Image = (System.Drawing.Image)resources.GetObject("btn_zoom.Image");
            btn_zoom.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_zoom.Location = new System.Drawing.Point(219, 16);
            btn_zoom.Name = "btn_zoom";
            btn_zoom.Size = new System.Drawing.Size(26, 26);
            btn_zoom.TabIndex = 1;
            // 
            // btn_Verifier_Fichier
            // 
            btn_Verifier_Fichier.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Verifier_Fichier.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Verifier_Fichier.Location = new System.Drawing.Point(242, 57);
            btn_Verifier_Fichier.Name = "btn_Verifier_Fichier";
            btn_Verifier_Fichier.Size = new System.Drawing.Size(249, 24);
            btn_Verifier_Fichier.TabIndex = 4;
            btn_Verifier_Fichier.Text = "xxxx";
            // 
            // lbl_Statut_Licence
            // 
            lbl_Statut_Licence.Location = new System.Drawing.Point(244, 97);
            lbl_Statut_Licence.Name = "lbl_Statut_Licence";
            lbl_Statut_Licence.Size = new System.Drawing.Size(560, 51);
            lbl_Statut_Licence.TabIndex = 5;
            lbl_Statut_Licence.Text = "xxx";
            // 
            // grp_Test
            // 
            grp_Test.Controls.Add(btn_Verifier_User);
            grp_Test.Controls.Add(lbl_Statut_User);
            grp_Test.Controls.Add(txt_WindowsName);
            grp_Test.Controls.Add(lbl_WindowsName);
            grp_Test.Controls.Add(txt_MachineName);
            grp_Test.Controls.Add(lbl_MachineName);
            grp_Test.Location = new System.Drawing.Point(68, 151);
            grp_Test.Name = "grp_Test";
            grp_Test.Size = new System.Drawing.Size(652, 148);
            grp_Test.TabIndex = 6;
            grp_Test.TabStop = false;
            grp_Test.Text = "Test";
            // 
            // btn_Verifier_User
            // 
            btn_Verifier_User.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Verifier_User.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Verifier_User.Location = new System.Drawing.Point(382, 56);
            btn_Verifier_User.Name = "btn_Verifier_User";
            btn_Verifier_User.Size = new System.Drawing.Size(249, 24);
            btn_Verifier_User.TabIndex = 4;
            btn_Verifier_User.Text = "xxx";
            // 
            // lbl_Statut_User
            // 
            lbl_Statut_User.Location = new System.Drawing.Point(193, 94);
            lbl_Statut_User.Name = "lbl_Statut_User";
            lbl_Statut_User.Size = new System.Drawing.Size(453, 47);
            lbl_Statut_User.TabIndex = 5;
            lbl_Statut_User.Text = "xxx";
            // 
            // txt_WindowsName
            // 
            txt_WindowsName.BackColor = System.Drawing.SystemColors.Window;
            txt_WindowsName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            txt_WindowsName.Location = new System.Drawing.Point(191, 59);
            txt_WindowsName.Name = "txt_WindowsName";
            txt_WindowsName.Size = new System.Drawing.Size(154, 20);
            txt_WindowsName.TabIndex = 3;
            // 
            // lbl_WindowsName
            // 
            lbl_WindowsName.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_WindowsName.Location = new System.Drawing.Point(20, 58);
            lbl_WindowsName.Name = "lbl_WindowsName";
            lbl_WindowsName.Size = new System.Drawing.Size(165, 18);
            lbl_WindowsName.TabIndex = 2;
            lbl_WindowsName.Text = "xxx ";
            lbl_WindowsName.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // txt_MachineName
            // 
            txt_MachineName.BackColor = System.Drawing.SystemColors.Window;
            txt_MachineName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            txt_MachineName.Location = new System.Drawing.Point(191, 26);
            txt_MachineName.Name = "txt_MachineName";
            txt_MachineName.Size = new System.Drawing.Size(154, 20);
            txt_MachineName.TabIndex = 1;
            // 
            // lbl_MachineName
            // 
            lbl_MachineName.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_MachineName.Location = new System.Drawing.Point(20, 25);
            lbl_MachineName.Name = "lbl_MachineName";
            lbl_MachineName.Size = new System.Drawing.Size(165, 18);
            lbl_MachineName.TabIndex = 0;
            lbl_MachineName.Text = "xxx ";
            lbl_MachineName.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // btn_Annuler
            // 
            btn_Annuler.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            btn_Annuler.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btn_Annuler.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Annuler.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Annuler.Location = new System.Drawing.Point(692, 322);
            btn_Annuler.Name = "btn_Annuler";
            btn_Annuler.Size = new System.Drawing.Size(112, 24);
            btn_Annuler.TabIndex = 8;
            btn_Annuler.Text = "Annuler";
            // 
            // btn_OK
            // 
            btn_OK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            btn_OK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_OK.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_OK.Location = new System.Drawing.Point(490, 322);
            btn_OK.Name = "btn_OK";
            btn_OK.Size = new System.Drawing.Size(174, 24);
            btn_OK.TabIndex = 7;
            btn_OK.Text = "Enregistrer";
            // 
            // OpenFileDialog1
            // 
            OpenFileDialog1.FileName = "OpenFileDialog1";
            // 
            // txt_msg
            // 
            txt_msg.ForeColor = System.Drawing.Color.Blue;
            txt_msg.Location = new System.Drawing.Point(12, 322);
            txt_msg.Name = "txt_msg";
            txt_msg.Size = new System.Drawing.Size(462, 24);
            txt_msg.TabIndex = 9;
            // 
            // frmConfigLicenceNommee
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(816, 358);
            Controls.Add(txt_msg);
            Controls.Add(btn_zoom);
            Controls.Add(btn_choisir);
            Controls.Add(txt_Fichier);
            Controls.Add(btn_Annuler);
            Controls.Add(btn_OK);
            Controls.Add(grp_Test);
            Controls.Add(lbl_Statut_Licence);
            Controls.Add(btn_Verifier_Fichier);
            Controls.Add(lbl_Fichier);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmConfigLicenceNommee";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "frmConfigLicenceNommee";
            grp_Test.ResumeLayout(false);
            grp_Test.PerformLayout();
            KeyDown += new System.Windows.Forms.KeyEventHandler(frmMain_KeyDown);
            Load += new EventHandler(frmLicenceClient_Load);
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// Every user-facing string goes through this object, with a key and a French text per
        /// call.
        /// </summary>
        private ClaLocalisation _oLocal = new("calrevo.kernel.renbetec");
        /// <summary>
        /// This is the caller's manager, passed by ref. It holds SLN_Path and the write rights, and
        /// it is the object written on save.
        /// </summary>
        private claLicenceManager _oLicenceManager;
        /// <summary>
        /// Used only to open and check the chosen server file, so the caller's manager is not
        /// changed by a check.
        /// </summary>
        private claLicenceManagerServeurLN _oLicenceManagerLN;
        /// <summary>
        /// Reassigned by each file check that gets past the UNC step. Action_Verifier_User reads
        /// it, and it is only called after a check that has just passed.
        /// </summary>
        private ClaLicenceNommee _oLicence;
        /// <summary>
        /// Provides the UNC conversion and the ErrorMsg read after a failed conversion.
        /// </summary>
        private ClaFileSystemManager _FSManager;

        /// <summary>
        /// Set once in the constructor from the product name. Both the extension test and the file
        /// dialog filter use it.
        /// </summary>
        private string _Extension;
        /// <summary>
        /// True only after the last check reached a valid licence. The user-test and save handlers
        /// read it right after re-running the check.
        /// </summary>
        private bool _Flag_Fichier_valide;

        private string _Texte_Application = "";

        /// <summary>
        /// Copies the licence fields onto a separate server-licence manager that opens the shared
        /// file, leaving p_LicenceManager to hold and save the path.
        /// </summary>
        public frmConfigLicenceNommee(ref claLicenceManager p_LicenceManager, string p_Texte_Application)
        {
            // Must come first, because the constructor writes to txt_msg, which only exists after
            // the controls are built.
            InitializeComponent();
            _oLicenceManager = p_LicenceManager;
            _oLicenceManagerLN = new claLicenceManagerServeurLN();
            _oLicenceManagerLN.LIC_IL = p_LicenceManager.LIC_IL;
            _oLicenceManagerLN.LIC_VL = p_LicenceManager.LIC_VL;
            _oLicenceManagerLN.LIC_CLV = p_LicenceManager.LIC_CLV;
            _oLicenceManagerLN.LIC_NbParties = p_LicenceManager.LIC_NbParties;
            _oLicenceManagerLN.LIC_DL2023 = p_LicenceManager.LIC_DL2023;
            _oLicenceManagerLN.LIC_AvecCRCE = p_LicenceManager.LIC_AvecCRCE;
            _oLicenceManagerLN.LIC_CRCE = p_LicenceManager.LIC_CRCE;
            _oLicenceManagerLN.Nom_Produit = p_LicenceManager.Nom_Produit;

            _oLicenceManagerLN.Verifier_Droits_Ecriture_Repertoire();
            // Product name "Abc" gives ".abc.vla", which is the suffix required in the file check
            // and used in the file filter.
            _Extension = "." + _oLicenceManager.Nom_Produit.ToLower() + ".vla";
            // Needed by Action_Verifier_Fichier for the UNC step, so it must be set before the
            // first check.
            _FSManager = new ClaFileSystemManager();

            _Texte_Application = p_Texte_Application;

            // Only a message is shown here. Save stays governed by the check in
            // Action_Verifier_Fichier.
            if (_oLicenceManager.Ecriture_Fichier_CA_possible == false)
            {
                // A missing right is reported on the form rather than in a message box.
                txt_msg.Text = _oLocal.GetText(0, "_#0255", "Vos droits d'accès ne sont pas suffisants pour saisir une nouvelle licence.");
            }
        }

        /// <summary>
        /// KeyPreview is set, so Escape reaches the form before the focused control. Setting
        /// DialogResult closes the modal dialog.
        /// </summary>
        private void frmMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                DialogResult = DialogResult.Cancel;
            }
        }

        /// <summary>
        /// Load only localises the captions. Field values and the first check come from
        /// Formulaire_Configurer.
        /// </summary>
        private void frmLicenceClient_Load(object sender, EventArgs e)
        {
            Formulaire_Localiser();
        }


        /// <summary>
        /// Replaces the designer captions. Label captions get " :" appended, so "Login Windows"
        /// shows as "Login Windows :".
        /// </summary>
        private void Formulaire_Localiser()
        {
            lbl_Fichier.Text = _oLocal.GetText(0, "_#0323", "Fichier Serveur de licences nommées") + " :";
            btn_Verifier_Fichier.Text = _oLocal.GetText(0, "_#0324", "Vérifier la validité de ce fichier");
            grp_Test.Text = _oLocal.GetText(0, "_#0325", "Test de fonctionnement");
            lbl_MachineName.Text = _oLocal.GetText(0, "_#0326", "Nom de la machine") + " :";
            lbl_WindowsName.Text = _oLocal.GetText(0, "_#0327", "Login Windows") + " :";
            btn_Verifier_User.Text = _oLocal.GetText(0, "_#0328", "Vérifier la licence pour ce couple");
            btn_OK.Text = _oLocal.GetText(0, "_#0329", "Sauvegarder et quitter");
            btn_Annuler.Text = _oLocal.GetText(0, "_#0161", "Annuler");

        }

        /// <summary>
        /// Not called from Load. Until the caller runs it, the status labels keep their designer
        /// text and no file check has run.
        /// </summary>
        public void Formulaire_Configurer()
        {

            // Positionne l'icone
            if (_oLicenceManager.Icon != null)
                this.Icon = _oLicenceManager.Icon;

            // The product name comes from the server manager, which holds the value copied from
            // the caller in the constructor.
            this.Text = _oLocal.GetText(0, "_#0330", "Associer %1 à un Serveur de licences nommées", _oLicenceManagerLN.Nom_Produit);

            lbl_Statut_Licence.Text = "";
            lbl_Statut_User.Text = "";

            txt_MachineName.Text = Environment.MachineName;
            txt_WindowsName.Text = Environment.UserName;

            // Starts from the saved path, and the check below then enables or disables the buttons
            // for that path.
            txt_Fichier.Text = _oLicenceManager.SLN_Path;

            Action_Verifier_Fichier();

            // Focus moves the caret to the box, and Select puts it on the control for keyboard
            // entry.
            txt_Fichier.Focus();
            txt_Fichier.Select();
        }

        private void Action_Verifier_Fichier()
        {
            // Filled by TryConvertToUNC through ref, and used only when the conversion succeeds.
            string strNetworkPath = "";

            lbl_Statut_Licence.Text = "";
            lbl_Statut_User.Text = "";

            this.btn_Verifier_User.Enabled = false;
            this.btn_OK.Enabled = false;
            // The flag and both buttons are reset first, so every early return below leaves the
            // file marked invalid and nothing can be tested or saved.
            _Flag_Fichier_valide = false;
            // The text is lowercased before the extension test because _Extension is built in
            // lower case and EndsWith is case-sensitive, so ".VLA" typed by the user still
            // matches.
            this.txt_Fichier.Text = this.txt_Fichier.Text.ToLower();

            // A blank or whitespace-only path stops here, for example "   ", before any file
            // system call.
            if (string.IsNullOrWhiteSpace(txt_Fichier.Text))
            {
                lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0331", "Veuillez saisir le chemin du fichier.");
                lbl_Statut_Licence.ForeColor = Color.Red;
                return;
            }

            // Le fichier existe-t-il ?
            if (File.Exists(txt_Fichier.Text) == false)
            {
                // The existence test runs before the extension test, so a missing file with the
                // wrong extension is reported as missing.
                lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0332", "Ce fichier n'existe pas ou n'est pas accessible.");
                lbl_Statut_Licence.ForeColor = Color.Red;
                return;
            }

            // Le fichier a-t-il la bonne extension
            if (txt_Fichier.Text.EndsWith(_Extension) == false)
            {
                // With product "Abc", an existing "c:\lic\x.txt" shows this message with
                // ".abc.vla" in place of %1.
                lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0333", "Ce fichier n'a pas l'extension %1.", _Extension);
                lbl_Statut_Licence.ForeColor = Color.Red;
                return;
            }

            // Le fichier est-il en format UNC
            if (_FSManager.TryConvertToUNC(txt_Fichier.Text, ref strNetworkPath) == false)
            {
                // The shared-directory error comes first. An existing local directory means the
                // folder exists but is not shared. Anything else is reported as a path that is not
                // valid UNC.
                if (string.IsNullOrEmpty(_FSManager.ErrorMsg) == false)
                {
                    // The converter's own error text is appended after the localised prefix.
                    lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0349", "La validation du format UNC du fichier a échoué") + " : " + _FSManager.ErrorMsg;

                }
                else if (Directory.Exists(Path.GetDirectoryName(txt_Fichier.Text)))
                {
                    lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0334", "Ce répertoire n'est pas partagé.");

                }
                else
                {
                    lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0335", "Ce fichier n'est pas un chemin UNC valide.");

                }
                // Each of the three UNC failures shows in red and returns with the flag still
                // false.
                lbl_Statut_Licence.ForeColor = Color.Red;
                return;
            }
            // The UNC form replaces the typed path, so the path saved is the network one and a
            // later check starts from it.
            txt_Fichier.Text = strNetworkPath;

            // Il est temps de tester le fichier
            _oLicence = _oLicenceManagerLN.Ouvrir_Fichier_Licence_Application(txt_Fichier.Text, false);

            // Validity is decided by the licence object that the server manager returned for the
            // UNC path.
            if (_oLicence.Valide)
            {
                // Le fichier a été correctement vérifié
                lbl_Statut_Licence.Text = _oLocal.GetText(0, "_#0336", "Fichier valide.");
                lbl_Statut_Licence.ForeColor = Color.Green;
                btn_Verifier_User.Enabled = true;
                // Write rights are checked again on each valid file, so btn_OK follows the current
                // rights and not the ones seen at construction.
                _oLicenceManager.Verifier_Droits_Ecriture_Fichier_CA();
                // Save is enabled only when the file is valid and the CA file can be written.
                btn_OK.Enabled = _oLicenceManager.Ecriture_Fichier_CA_possible;
                _Flag_Fichier_valide = true;

            }
            else
            {
                // For an invalid file, the licence object's own error text is shown.
                lbl_Statut_Licence.Text = _oLicence.Message_Erreur;
                lbl_Statut_Licence.ForeColor = Color.Red;
            }
            // The licence file is closed after every check, valid or not. The _oLicence object
            // stays for the user test.
            _oLicence.Fermer_Fichier_Licence();

        }

        private void Action_Verifier_User()
        {
            // Only the user status is cleared here. The file status from the check just run stays
            // visible.
            lbl_Statut_User.Text = "";

            // The machine and login come from the text boxes, so a pair other than the current
            // session can be tested.
            claUserLN oClaUserLN = new claUserLN(txt_MachineName.Text, txt_WindowsName.Text);
            // Checks the pair against the licence object from the file check that
            // btn_Verifier_User_Click has just run.
            oClaUserLN.Verifier_Licence(_oLicence);

            // The result comes from the user object's Valide and Message_Erreur, not from the
            // licence.
            if (oClaUserLN.Valide)
            {
                lbl_Statut_User.Text = _oLocal.GetText(0, "_#0337", "Une licence a été attribuée à cet utiliseur.");
                lbl_Statut_User.ForeColor = Color.Green;
            }
            else
            {
                lbl_Statut_User.Text = oClaUserLN.Message_Erreur;
                lbl_Statut_User.ForeColor = Color.Red;
            }
        }

        // Afficher le contenu du répertoire contenant le fichier.
        private void btn_zoom_click(object sender, EventArgs e)
        {

            // An empty path does nothing, with no message.
            if (string.IsNullOrWhiteSpace(this.txt_Fichier.Text))
                return;


            // For example, "c:\lic\abc.vla" gives "c:\lic".
            string strRepertoire = Path.GetDirectoryName(this.txt_Fichier.Text);

            if (Directory.Exists(strRepertoire))
            {
                try
                {
                    // Wait is false, so the call returns as soon as the process is launched.
                    // Any launch failure is ignored.
                    Interaction.Shell("Explorer.exe  \"" + strRepertoire + "\"", Microsoft.VisualBasic.AppWinStyle.NormalFocus, false, -1);
                }
                catch
                {
                    // On ne signale pas l'erreur, l'utilisateur ne voudra pas l'entendre.
                }
            }
            else
            {
                // The warning box has an empty title and only an OK button.
                MessageBox.Show(_oLocal.GetText(0, "_#0338", "Ce répertoire n'existe pas ou n'est pas accessible."), "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void btn_choisir_Click(object sender, EventArgs e)
        {
            // Dossier initial de la boîte de dialogue.
            string strRepertoire = "";
            // GetDirectoryName can throw on a malformed path, and the dialog then opens with no
            // initial folder.
            try
            {
                // A blank path gives an empty initial folder without calling GetDirectoryName.
                if (string.IsNullOrWhiteSpace(txt_Fichier.Text))
                {
                    strRepertoire = string.Empty;
                }
                else
                {
                    strRepertoire = Path.GetDirectoryName(this.txt_Fichier.Text);
                }
            }
            catch
            {
                strRepertoire = string.Empty;
            }

            OpenFileDialog1.InitialDirectory = strRepertoire;

            // With extension ".abc.vla", the filter reads "<localised text>
            // (*.abc.vla)|*.abc.vla", so only files with that suffix are listed.
            OpenFileDialog1.Filter = _oLocal.GetText(0, "_#0339", "Serveur licences nommées") + " (*" + _Extension + ")|*" + _Extension;
            // RestoreDirectory puts the process's current directory back after the dialog closes.
            OpenFileDialog1.RestoreDirectory = true;
            // Preselects the current path so the dialog opens on the configured file.
            OpenFileDialog1.FileName = this.txt_Fichier.Text;

            // A chosen file is checked at once. Cancel leaves the text unchanged and runs no
            // check.
            if (OpenFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                txt_Fichier.Text = OpenFileDialog1.FileName;
                Action_Verifier_Fichier();
            }
        }



        /// <summary>
        /// Runs the same check as save, so it also updates the Test and Save buttons.
        /// </summary>
        private void btn_Verifier_Fichier_Click(object sender, EventArgs e)
        {
            Action_Verifier_Fichier();
        }

        private void btn_Verifier_User_Click(object sender, EventArgs e)
        {
            // The file is checked again because the path may have been edited since the last
            // check. The user test runs only on a licence that just passed.
            Action_Verifier_Fichier();
            // After a failed check, the file status label already explains why and the user status
            // stays empty.
            if (this._Flag_Fichier_valide)
            {
                Action_Verifier_User();
            }
        }

        private void btn_OK_Click(object sender, EventArgs e)
        {
            // Saving re-runs the full check on the current text and shows its status message as
            // the error when it fails.
            Action_Verifier_Fichier();
            // The status text the check just set becomes the error message, so the user sees the
            // same reason as on the form.
            if (this._Flag_Fichier_valide == false)
            {
                Interaction.MsgBox(lbl_Statut_Licence.Text, MsgBoxStyle.Critical, this.Text);
                return;
            }


            // Binary, case-sensitive comparison. The licence file is written only when the path
            // differs, and an unchanged path just closes with OK.
            if (StringType.StrCmp(this.txt_Fichier.Text, _oLicenceManager.SLN_Path, false) != 0)
            {
                // Kept so the manager can be put back if the write fails.
                string strPathInitial = _oLicenceManager.SLN_Path;

                _oLicenceManager.SLN_Path = this.txt_Fichier.Text;
                try
                {
                    // The write runs after SLN_Path has been set to the new UNC path.
                    _oLicenceManager.Ecrire_Fichier_Licence();
                    _oLicenceManager.LicenceModifiee = true;
                }
                catch (Exception ex)
                {
                    // The previous path is restored on failure, so the manager never keeps a path
                    // that was not written. LicenceModifiee is set only after a successful write.
                    _oLicenceManager.SLN_Path = strPathInitial;
                    Interaction.MsgBox(_oLocal.GetText(0, "_#0269", "L'enregistrement du fichier contenant votre licence a échoué : ") + "\r\n" + ex.Message + "\r\n" + _oLocal.GetText(0, "_#0155", "il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur."), MsgBoxStyle.Critical, this.Text);
                    return;
                }
            }

            // Both an unchanged path and a successful write end here and close the dialog with OK.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// The designer also sets DialogResult.Cancel on this button, so the handler sets the same
        /// value.
        /// </summary>
        private void btn_Annuler_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }
    }
}
