/*
 * Shows the details of one product licence in a dialog: product, version, the environment code,
 * the workstation key split into five boxes, and the permanent and temporary activation keys with
 * their status. The constructor only stores the licence manager, the licence and the options it is
 * given. Load first localises the fixed captions, then fills every field from those objects. The
 * buttons open frmCleActivation to view or edit an existing key, or to enter a new licence. Once
 * that child dialog closes, this form reads the manager's modification flags to decide whether to
 * reload its fields or to close itself.
 */
#region "Options"

#pragma warning disable 0162    // Pour désactiver 'Code inaccessible'

#endregion "Options"

namespace CalreVo.Kernel
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using Microsoft.VisualBasic;
    using System.Diagnostics;
    using System.Timers;
    using System.ComponentModel;

    #region "frmLicence"

    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class frmLicence : Form
    {

        #region "Code généré par le Concepteur Windows Form"

        private IContainer components;
        internal Button btn_Fermer;
        internal Button btn_CopierCP;
        internal Label lbl_App;
        internal Label lbl_cp4;
        internal Label lbl_cp2;
        internal Label lbl_cp0;
        internal Label lbl_cp3;
        internal Label lbl_cp1;
        internal Label lbl_CP;
        internal Label lbl_Retour;
        internal Label lbl_Message;
        internal Label lbl_Lib_Desc_P;
        internal Label lbl_lib_Produit;
        internal Label lbl_Produit;
        internal Label lbl_Version;
        internal Label lbl_Lib_Version;
        internal Label lbl_CRCE;
        internal Label lbl_Lib_CRCE;
        internal Label lbl_Desc_P;
        internal Label lbl_Validite_P;
        internal Label lbl_Lib_Validite;
        internal Label lbl_Validite_T;
        internal Label lbl_Desc_T;
        internal Label lbl_Lib_Desc_T;
        internal Button btn_CA_Perm;
        internal Button btn_CA_Temp;
        internal Button btn_Nouvelle_CA;
        internal Label lbl_lib_CA;
        internal GroupBox GroupBox1;

        /// <summary>
        /// Disposes the designer container only on an explicit dispose where it exists. The base
        /// class then releases the form's own controls.
        /// </summary>
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and lays out every control and wires the click, key and load handlers. The texts
        /// set here are overwritten at load time by Formulaire_Localiser, CP_Charger and
        /// Licence_Charger. btn_Fermer carries DialogResult.Cancel, so clicking it ends ShowDialog.
        /// KeyPreview lets the form see Escape whichever control has focus.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(frmLicence));
            btn_Fermer = new Button();
            btn_Fermer.Click += new EventHandler(btn_Fermer_Click);
            btn_CopierCP = new Button();
            btn_CopierCP.Click += new EventHandler(btn_CopierCP_Click);
            lbl_App = new Label();
            lbl_cp4 = new Label();
            lbl_cp2 = new Label();
            lbl_cp0 = new Label();
            lbl_cp3 = new Label();
            lbl_cp1 = new Label();
            lbl_CP = new Label();
            lbl_Retour = new Label();
            lbl_Message = new Label();
            lbl_Lib_Desc_P = new Label();
            lbl_lib_Produit = new Label();
            lbl_Produit = new Label();
            lbl_Version = new Label();
            lbl_Lib_Version = new Label();
            lbl_CRCE = new Label();
            lbl_Lib_CRCE = new Label();
            lbl_Desc_P = new Label();
            lbl_Validite_P = new Label();
            lbl_Lib_Validite = new Label();
            lbl_Validite_T = new Label();
            lbl_Desc_T = new Label();
            lbl_Lib_Desc_T = new Label();
            btn_CA_Perm = new Button();
            btn_CA_Perm.Click += new EventHandler(btn_CA_Perm_Click);
            btn_CA_Temp = new Button();
            btn_CA_Temp.Click += new EventHandler(btn_CA_Temp_Click);
            btn_Nouvelle_CA = new Button();
            btn_Nouvelle_CA.Click += new EventHandler(btn_Licence_Click);
            lbl_lib_CA = new Label();
            GroupBox1 = new GroupBox();
            GroupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btn_Fermer
            // 
            btn_Fermer.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            btn_Fermer.DialogResult = DialogResult.Cancel;
            btn_Fermer.FlatStyle = FlatStyle.System;
            btn_Fermer.ImeMode = ImeMode.NoControl;
            btn_Fermer.Location = new Point(398, 336);
            btn_Fermer.Name = "btn_Fermer";
            btn_Fermer.Size = new Size(112, 24);
            btn_Fermer.TabIndex = 25;
            btn_Fermer.Text = "Fermer";
            // 
            // btn_CopierCP
            // 
            btn_CopierCP.Image = (Image)resources.GetObject("btn_CopierCP.Image");
            btn_CopierCP.ImeMode = ImeMode.NoControl;
            btn_CopierCP.Location = new Point(482, 85);
            btn_CopierCP.Name = "btn_CopierCP";
            btn_CopierCP.Size = new Size(26, 26);
            btn_CopierCP.TabIndex = 26;
            // 
            // lbl_App
            // 
            lbl_App.BackColor = SystemColors.ActiveCaption;
            lbl_App.FlatStyle = FlatStyle.System;
            lbl_App.Font = new Font("Verdana", 9.75f, FontStyle.Bold);
            lbl_App.ForeColor = SystemColors.ActiveCaptionText;
            lbl_App.ImeMode = ImeMode.NoControl;
            lbl_App.Location = new Point(7, 9);
            lbl_App.Name = "lbl_App";
            lbl_App.Size = new Size(505, 16);
            lbl_App.TabIndex = 73;
            lbl_App.Text = "VoluXxxxxx";
            lbl_App.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp4
            // 
            lbl_cp4.BackColor = SystemColors.Control;
            lbl_cp4.BorderStyle = BorderStyle.Fixed3D;
            lbl_cp4.Font = new Font("Courier New", 9.75f);
            lbl_cp4.ImeMode = ImeMode.NoControl;
            lbl_cp4.Location = new Point(298, 89);
            lbl_cp4.Name = "lbl_cp4";
            lbl_cp4.Size = new Size(43, 22);
            lbl_cp4.TabIndex = 79;
            lbl_cp4.Text = "4758";
            lbl_cp4.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp2
            // 
            lbl_cp2.BackColor = SystemColors.Control;
            lbl_cp2.BorderStyle = BorderStyle.Fixed3D;
            lbl_cp2.Font = new Font("Courier New", 9.75f);
            lbl_cp2.ImeMode = ImeMode.NoControl;
            lbl_cp2.Location = new Point(200, 89);
            lbl_cp2.Name = "lbl_cp2";
            lbl_cp2.Size = new Size(43, 22);
            lbl_cp2.TabIndex = 77;
            lbl_cp2.Text = "4758";
            lbl_cp2.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp0
            // 
            lbl_cp0.BackColor = SystemColors.Control;
            lbl_cp0.BorderStyle = BorderStyle.Fixed3D;
            lbl_cp0.Font = new Font("Courier New", 9.75f);
            lbl_cp0.ImeMode = ImeMode.NoControl;
            lbl_cp0.Location = new Point(102, 89);
            lbl_cp0.Name = "lbl_cp0";
            lbl_cp0.Size = new Size(43, 22);
            lbl_cp0.TabIndex = 75;
            lbl_cp0.Text = "4758";
            lbl_cp0.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp3
            // 
            lbl_cp3.BackColor = SystemColors.Control;
            lbl_cp3.BorderStyle = BorderStyle.Fixed3D;
            lbl_cp3.Font = new Font("Courier New", 9.75f);
            lbl_cp3.ImeMode = ImeMode.NoControl;
            lbl_cp3.Location = new Point(249, 89);
            lbl_cp3.Name = "lbl_cp3";
            lbl_cp3.Size = new Size(43, 22);
            lbl_cp3.TabIndex = 78;
            lbl_cp3.Text = "4758";
            lbl_cp3.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp1
            // 
            lbl_cp1.BackColor = SystemColors.Control;
            lbl_cp1.BorderStyle = BorderStyle.Fixed3D;
            lbl_cp1.Font = new Font("Courier New", 9.75f);
            lbl_cp1.ImeMode = ImeMode.NoControl;
            lbl_cp1.Location = new Point(151, 89);
            lbl_cp1.Name = "lbl_cp1";
            lbl_cp1.Size = new Size(43, 22);
            lbl_cp1.TabIndex = 76;
            lbl_cp1.Text = "4758";
            lbl_cp1.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_CP
            // 
            lbl_CP.ImeMode = ImeMode.NoControl;
            lbl_CP.Location = new Point(14, 93);
            lbl_CP.Name = "lbl_CP";
            lbl_CP.Size = new Size(118, 18);
            lbl_CP.TabIndex = 74;
            lbl_CP.Text = "Clé Poste :";
            // 
            // lbl_Retour
            // 
            lbl_Retour.BorderStyle = BorderStyle.Fixed3D;
            lbl_Retour.ImeMode = ImeMode.NoControl;
            lbl_Retour.Location = new Point(102, 243);
            lbl_Retour.Name = "lbl_Retour";
            lbl_Retour.Size = new Size(406, 83);
            lbl_Retour.TabIndex = 82;
            lbl_Retour.Text = "Licence MonoPoste ...";
            // 
            // lbl_Message
            // 
            lbl_Message.ImeMode = ImeMode.NoControl;
            lbl_Message.Location = new Point(10, 244);
            lbl_Message.Name = "lbl_Message";
            lbl_Message.Size = new Size(88, 82);
            lbl_Message.TabIndex = 81;
            lbl_Message.Text = "Message :";
            // 
            // lbl_Lib_Desc_P
            // 
            lbl_Lib_Desc_P.ImeMode = ImeMode.NoControl;
            lbl_Lib_Desc_P.Location = new Point(4, 27);
            lbl_Lib_Desc_P.Name = "lbl_Lib_Desc_P";
            lbl_Lib_Desc_P.Size = new Size(224, 18);
            lbl_Lib_Desc_P.TabIndex = 6;
            lbl_Lib_Desc_P.Text = "Permanente :";
            lbl_Lib_Desc_P.TextAlign = ContentAlignment.BottomLeft;
            // 
            // lbl_lib_Produit
            // 
            lbl_lib_Produit.ImeMode = ImeMode.NoControl;
            lbl_lib_Produit.Location = new Point(14, 38);
            lbl_lib_Produit.Name = "lbl_lib_Produit";
            lbl_lib_Produit.Size = new Size(118, 18);
            lbl_lib_Produit.TabIndex = 83;
            lbl_lib_Produit.Text = "Produit :";
            // 
            // lbl_Produit
            // 
            lbl_Produit.BackColor = SystemColors.Control;
            lbl_Produit.BorderStyle = BorderStyle.Fixed3D;
            lbl_Produit.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            lbl_Produit.ImeMode = ImeMode.NoControl;
            lbl_Produit.Location = new Point(102, 34);
            lbl_Produit.Name = "lbl_Produit";
            lbl_Produit.Size = new Size(141, 22);
            lbl_Produit.TabIndex = 84;
            lbl_Produit.Text = "4758";
            lbl_Produit.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Version
            // 
            lbl_Version.BackColor = SystemColors.Control;
            lbl_Version.BorderStyle = BorderStyle.Fixed3D;
            lbl_Version.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            lbl_Version.ImeMode = ImeMode.NoControl;
            lbl_Version.Location = new Point(347, 34);
            lbl_Version.Name = "lbl_Version";
            lbl_Version.Size = new Size(129, 22);
            lbl_Version.TabIndex = 86;
            lbl_Version.Text = "4758";
            lbl_Version.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Lib_Version
            // 
            lbl_Lib_Version.ImeMode = ImeMode.NoControl;
            lbl_Lib_Version.Location = new Point(273, 38);
            lbl_Lib_Version.Name = "lbl_Lib_Version";
            lbl_Lib_Version.Size = new Size(118, 18);
            lbl_Lib_Version.TabIndex = 85;
            lbl_Lib_Version.Text = "Version :";
            // 
            // lbl_CRCE
            // 
            lbl_CRCE.BackColor = SystemColors.Control;
            lbl_CRCE.BorderStyle = BorderStyle.Fixed3D;
            lbl_CRCE.Font = new Font("Courier New", 9.75f);
            lbl_CRCE.ImeMode = ImeMode.NoControl;
            lbl_CRCE.Location = new Point(102, 62);
            lbl_CRCE.Name = "lbl_CRCE";
            lbl_CRCE.Size = new Size(43, 22);
            lbl_CRCE.TabIndex = 88;
            lbl_CRCE.Text = "4758";
            lbl_CRCE.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Lib_CRCE
            // 
            lbl_Lib_CRCE.ImeMode = ImeMode.NoControl;
            lbl_Lib_CRCE.Location = new Point(14, 66);
            lbl_Lib_CRCE.Name = "lbl_Lib_CRCE";
            lbl_Lib_CRCE.Size = new Size(118, 18);
            lbl_Lib_CRCE.TabIndex = 87;
            lbl_Lib_CRCE.Text = "CRCE :";
            // 
            // lbl_Desc_P
            // 
            lbl_Desc_P.BackColor = SystemColors.ControlLightLight;
            lbl_Desc_P.BorderStyle = BorderStyle.Fixed3D;
            lbl_Desc_P.ImeMode = ImeMode.NoControl;
            lbl_Desc_P.Location = new Point(92, 26);
            lbl_Desc_P.Name = "lbl_Desc_P";
            lbl_Desc_P.Size = new Size(239, 22);
            lbl_Desc_P.TabIndex = 89;
            lbl_Desc_P.Text = "Licence MonoPoste ...";
            lbl_Desc_P.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Validite_P
            // 
            lbl_Validite_P.BorderStyle = BorderStyle.Fixed3D;
            lbl_Validite_P.ImeMode = ImeMode.NoControl;
            lbl_Validite_P.Location = new Point(337, 26);
            lbl_Validite_P.Name = "lbl_Validite_P";
            lbl_Validite_P.Size = new Size(129, 22);
            lbl_Validite_P.TabIndex = 90;
            lbl_Validite_P.Text = "Licence MonoPoste ...";
            lbl_Validite_P.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Lib_Validite
            // 
            lbl_Lib_Validite.ImeMode = ImeMode.NoControl;
            lbl_Lib_Validite.Location = new Point(339, 8);
            lbl_Lib_Validite.Name = "lbl_Lib_Validite";
            lbl_Lib_Validite.Size = new Size(127, 18);
            lbl_Lib_Validite.TabIndex = 91;
            lbl_Lib_Validite.Text = "Validité :";
            lbl_Lib_Validite.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_Validite_T
            // 
            lbl_Validite_T.BorderStyle = BorderStyle.Fixed3D;
            lbl_Validite_T.ImeMode = ImeMode.NoControl;
            lbl_Validite_T.Location = new Point(337, 56);
            lbl_Validite_T.Name = "lbl_Validite_T";
            lbl_Validite_T.Size = new Size(129, 22);
            lbl_Validite_T.TabIndex = 94;
            lbl_Validite_T.Text = "Licence MonoPoste ...";
            lbl_Validite_T.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Desc_T
            // 
            lbl_Desc_T.BorderStyle = BorderStyle.Fixed3D;
            lbl_Desc_T.ImeMode = ImeMode.NoControl;
            lbl_Desc_T.Location = new Point(92, 56);
            lbl_Desc_T.Name = "lbl_Desc_T";
            lbl_Desc_T.Size = new Size(239, 22);
            lbl_Desc_T.TabIndex = 93;
            lbl_Desc_T.Text = "Licence MonoPoste ...";
            lbl_Desc_T.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Lib_Desc_T
            // 
            lbl_Lib_Desc_T.ImeMode = ImeMode.NoControl;
            lbl_Lib_Desc_T.Location = new Point(4, 56);
            lbl_Lib_Desc_T.Name = "lbl_Lib_Desc_T";
            lbl_Lib_Desc_T.Size = new Size(224, 18);
            lbl_Lib_Desc_T.TabIndex = 92;
            lbl_Lib_Desc_T.Text = "Permanente :";
            lbl_Lib_Desc_T.TextAlign = ContentAlignment.BottomLeft;
            // 
            // btn_CA_Perm
            // 
            btn_CA_Perm.Image = (Image)resources.GetObject("btn_CA_Perm.Image");
            btn_CA_Perm.ImeMode = ImeMode.NoControl;
            btn_CA_Perm.Location = new Point(472, 22);
            btn_CA_Perm.Name = "btn_CA_Perm";
            btn_CA_Perm.Size = new Size(26, 26);
            btn_CA_Perm.TabIndex = 95;
            // 
            // btn_CA_Temp
            // 
            btn_CA_Temp.Image = (Image)resources.GetObject("btn_CA_Temp.Image");
            btn_CA_Temp.ImeMode = ImeMode.NoControl;
            btn_CA_Temp.Location = new Point(472, 54);
            btn_CA_Temp.Name = "btn_CA_Temp";
            btn_CA_Temp.Size = new Size(26, 26);
            btn_CA_Temp.TabIndex = 96;
            // 
            // btn_Nouvelle_CA
            // 
            btn_Nouvelle_CA.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            btn_Nouvelle_CA.FlatStyle = FlatStyle.System;
            btn_Nouvelle_CA.ImeMode = ImeMode.NoControl;
            btn_Nouvelle_CA.Location = new Point(10, 336);
            btn_Nouvelle_CA.Name = "btn_Nouvelle_CA";
            btn_Nouvelle_CA.Size = new Size(112, 24);
            btn_Nouvelle_CA.TabIndex = 97;
            btn_Nouvelle_CA.Text = "Nouvelle Licence...";
            // 
            // lbl_lib_CA
            // 
            lbl_lib_CA.ImeMode = ImeMode.NoControl;
            lbl_lib_CA.Location = new Point(133, 8);
            lbl_lib_CA.Name = "lbl_lib_CA";
            lbl_lib_CA.Size = new Size(160, 18);
            lbl_lib_CA.TabIndex = 98;
            lbl_lib_CA.Text = "Validité :";
            lbl_lib_CA.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // GroupBox1
            // 
            GroupBox1.Controls.Add(lbl_Desc_T);
            GroupBox1.Controls.Add(lbl_Desc_P);
            GroupBox1.Controls.Add(lbl_lib_CA);
            GroupBox1.Controls.Add(lbl_Lib_Desc_P);
            GroupBox1.Controls.Add(lbl_Validite_P);
            GroupBox1.Controls.Add(btn_CA_Temp);
            GroupBox1.Controls.Add(lbl_Lib_Validite);
            GroupBox1.Controls.Add(btn_CA_Perm);
            GroupBox1.Controls.Add(lbl_Lib_Desc_T);
            GroupBox1.Controls.Add(lbl_Validite_T);
            GroupBox1.Location = new Point(10, 132);
            GroupBox1.Name = "GroupBox1";
            GroupBox1.Size = new Size(504, 85);
            GroupBox1.TabIndex = 99;
            GroupBox1.TabStop = false;
            // 
            // frmLicence
            // 
            this.AutoScaleBaseSize = new Size(5, 13);
            this.ClientSize = new Size(522, 370);
            this.Controls.Add(GroupBox1);
            this.Controls.Add(btn_Nouvelle_CA);
            this.Controls.Add(lbl_CRCE);
            this.Controls.Add(lbl_Lib_CRCE);
            this.Controls.Add(lbl_Version);
            this.Controls.Add(lbl_Lib_Version);
            this.Controls.Add(lbl_Produit);
            this.Controls.Add(lbl_lib_Produit);
            this.Controls.Add(lbl_Retour);
            this.Controls.Add(lbl_Message);
            this.Controls.Add(btn_CopierCP);
            this.Controls.Add(lbl_App);
            this.Controls.Add(lbl_cp4);
            this.Controls.Add(lbl_cp2);
            this.Controls.Add(lbl_cp0);
            this.Controls.Add(lbl_cp3);
            this.Controls.Add(lbl_cp1);
            this.Controls.Add(lbl_CP);
            this.Controls.Add(btn_Fermer);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmLicence";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "xxx";
            GroupBox1.ResumeLayout(false);
            this.KeyDown += new KeyEventHandler(frmMain_KeyDown);
            this.Load += new EventHandler(frmLicenceClient_Load);
            this.ResumeLayout(false);
        }

        #endregion "Code généré par le Concepteur Windows Form"

        #region "Variables locales"

        /// <summary>
        /// Starts as the caller's permission and may be narrowed in Formulaire_Configurer. The
        /// result is passed on when an existing key is opened for editing, while creating a new
        /// licence always passes true.
        /// </summary>
        private bool _Modification_Autorisee = true;
        /// <summary>
        /// Appended to the status text in Licence_Charger, so it must be set before the form loads
        /// to appear on the first display.
        /// </summary>
        private string _Msg_Complement = string.Empty;
        private ClaLicenceManagerRoot _oLicenceManager;
        private ClaLicence _oLicence;
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        /// <summary>
        /// Permanent activation key, found in Licence_Charger, or null when the licence has none.
        /// </summary>
        private ClaCleActivation _oCAP;
        /// <summary>
        /// Temporary activation key, found in Licence_Charger, or null when the licence has none.
        /// </summary>
        private ClaCleActivation _oCAT;
        private string _Texte_Application = "";

        #endregion "Variables locales"

        /// <summary>
        /// No data is read here. All fields are filled in the Load handler, so the form must be
        /// shown before its labels are meaningful.
        /// </summary>
        public frmLicence(ref ClaLicenceManagerRoot p_LicenceManager, ref ClaLicence p_Licence, string p_Texte_Application, bool p_Modification_Autorisee)
        {
            // Cet appel est requis par le Concepteur Windows Form.
            InitializeComponent();
            // Ajoutez une initialisation quelconque après l'appel InitializeComponent()
            _oLicenceManager = p_LicenceManager;
            _oLicence = p_Licence;
            _Texte_Application = p_Texte_Application;
            _Modification_Autorisee = p_Modification_Autorisee;
        }

        #region "Propriétés"

        // Text complémentaire à ajouter dans la zone 'Message de retour' à la fin de l'initialisation 
        public string Msg_Complement
        {
            get
            {
                return _Msg_Complement;
            }
            set
            {
                _Msg_Complement = value;
            }
        }

        #endregion "Propriétés"

        /// <summary>
        /// Setting DialogResult closes the form when it was opened with ShowDialog.
        /// </summary>
        private void frmMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                this.DialogResult = DialogResult.Cancel;
            }
        }

        #region "Evenements"

        /// <summary>
        /// Fixed captions are localised first, then Formulaire_Configurer overwrites the data
        /// labels with values from the licence.
        /// </summary>
        private void frmLicenceClient_Load(object sender, EventArgs e)
        {
            this.Formulaire_Localiser();
            this.Formulaire_Configurer();
        }

        #endregion "Evenements"

        #region "Formulaire"

        private void Formulaire_Localiser()
        {
            // Each caption is looked up by key through the localisation object, which is also
            // given a French text.
            this.Text = _oLocal.GetText(0, "_#0220", "Détail de la licence");
            lbl_lib_Produit.Text = _oLocal.GetText(0, "_#0221", "Produit") + " :";
            lbl_Lib_Version.Text = _oLocal.GetText(0, "_#0031", "Version") + " :";
            lbl_Lib_CRCE.Text = _oLocal.GetText(0, "_#0222", "Environnement") + " :";
            lbl_CP.Text = _oLocal.GetText(0, "_#0089", "Clé Poste") + " :";
            lbl_Lib_Desc_P.Text = _oLocal.GetText(0, "_#0060", "Permanente") + " :";
            lbl_Lib_Desc_T.Text = _oLocal.GetText(0, "_#0223", "Temporaire") + " :";
            lbl_lib_CA.Text = _oLocal.GetText(0, "_#0047", "Licence") + " :";
            lbl_Lib_Validite.Text = _oLocal.GetText(0, "_#0203", "Validité") + " :";
            lbl_Message.Text = _oLocal.GetText(0, "_#0196", "Statut de la licence") + " :";
            btn_Nouvelle_CA.Text = _oLocal.GetText(0, "_#0198", "Nouvelle licence");
            btn_Fermer.Text = _oLocal.GetText(0, "_#0005", "Fermer");
        }

        private void Formulaire_Configurer()
        {
            // 'The Icon to display when the form is minimized.
            if (_oLicenceManager.Icon != null)
            {
                this.Icon = _oLicenceManager.Icon;
            }
            lbl_App.Text = _Texte_Application;
            // 'Clé Poste
            this.CP_Charger();
            // 'Info sur les licences
            this.Licence_Charger();
            // Permission can only be removed here, never granted. It stays true only if the caller
            // allowed it, the activation key file can be written and the workstation key is valid.
            // For example: caller true, file writable, key invalid gives false, so the new-licence
            // button is disabled.
            if (_Modification_Autorisee)
            {
                _Modification_Autorisee = (_oLicenceManager.Ecriture_Fichier_CA_possible && _oLicenceManager.ClePoste.Valide);
            }
            btn_Nouvelle_CA.Enabled = _Modification_Autorisee;
            // Copying is offered only for a valid workstation key.
            btn_CopierCP.Visible = _oLicenceManager.ClePoste.Valide;
        }

        private void CP_Charger()
        {
            // blocs de 5 chiffres sur 5 labels
            string[] Tab = _oLicenceManager.ClePoste.CP.Split('-');
            // UBound of 4 means the split produced exactly five parts, for example
            // "11111-22222-33333-44444-55555". Any other count, including an empty key that splits
            // into one element, clears all five boxes.
            if (Information.UBound(Tab, 1) == 4)
            {
                lbl_cp0.Text = Tab[0];
                lbl_cp1.Text = Tab[1];
                lbl_cp2.Text = Tab[2];
                lbl_cp3.Text = Tab[3];
                lbl_cp4.Text = Tab[4];
            }
            else
            {
                lbl_cp0.Text = "";
                lbl_cp1.Text = "";
                lbl_cp2.Text = "";
                lbl_cp3.Text = "";
                lbl_cp4.Text = "";
            }
        }

        private void Licence_Charger()
        {
            //  Informations sur la licence
            lbl_Produit.Text = _oLicence.Nom_Produit; 
            lbl_Version.Text = _oLicence.Nom_Version;
            lbl_CRCE.Text = _oLicence.LIC_CRCE;
            // Clés d'activation
            _oCAT = null;
            _oCAP = null;
            // The lookup with false feeds the permanent row and the lookup with true feeds the
            // temporary row. Formulaire_Modifier_CA uses the same pairing.
            _oCAP = _oLicence.Chercher_CA(1, false);
            _oCAT = _oLicence.Chercher_CA(1, true);
            if (_oCAP != null)
            {
                lbl_Desc_P.Text = _oCAP.Description;
                lbl_Validite_P.Text = _oCAP.Texte_Statut;
                // Accepted keys are highlighted in yellow. Otherwise the colour is reset to
                // Control, so a reload after an edit removes an older highlight.
                if (_oCAP.Acceptee)
                {
                    lbl_Desc_P.BackColor = Color.LemonChiffon;
                    lbl_Validite_P.BackColor = Color.LemonChiffon;
                }
                else
                {
                    lbl_Desc_P.BackColor = SystemColors.Control;
                    lbl_Validite_P.BackColor = SystemColors.Control;
                }
                // The edit button exists only when a key was found, so these buttons never open
                // the editor on a null key.
                btn_CA_Perm.Visible = true;
            }
            else
            {
                lbl_Desc_P.Text = "< " + _oLocal.GetText(0, "_#0225", "Pas de licence") + " >";
                lbl_Validite_P.Text = "";
                lbl_Desc_P.BackColor = SystemColors.Control;
                lbl_Validite_P.BackColor = SystemColors.Control;
                // With no permanent key, a localised "no licence" text is shown and the edit
                // button is hidden.
                btn_CA_Perm.Visible = false;
            }
            if (_oCAT != null)
            {
                lbl_Desc_T.Text = _oCAT.Description;
                lbl_Validite_T.Text = _oCAT.Texte_Statut;
                if (_oCAT.Acceptee)
                {
                    lbl_Desc_T.BackColor = Color.LemonChiffon;
                    lbl_Validite_T.BackColor = Color.LemonChiffon;
                }
                else
                {
                    lbl_Desc_T.BackColor = SystemColors.Control;
                    lbl_Validite_T.BackColor = SystemColors.Control;
                }
                btn_CA_Temp.Visible = true;
            }
            else
            {
                lbl_Desc_T.Text = "< " + _oLocal.GetText(0, "_#0225", "Pas de licence") + " >";
                lbl_Validite_T.Text = "";
                lbl_Desc_T.BackColor = SystemColors.Control;
                lbl_Validite_T.BackColor = SystemColors.Control;
                btn_CA_Temp.Visible = false;
            }
            // Message de retour
            lbl_Retour.Text = _oLicence.Texte_Statut;
            // The status box is built line by line: the licence status, then its error message if
            // any, then the caller's extra text, then the access-rights notice.
            if (_oLicence.Message_Erreur.Length > 0)
            {
                lbl_Retour.Text = lbl_Retour.Text + "\r\n" + _oLicence.Message_Erreur;
            }
            if (!string.IsNullOrEmpty(_Msg_Complement))
            {
                lbl_Retour.Text = lbl_Retour.Text + "\r\n" + _Msg_Complement;
            }
            // Explains why the new-licence button can be disabled when the activation key file
            // cannot be written.
            if (!_oLicenceManager.Ecriture_Fichier_CA_possible)
            {
                lbl_Retour.Text = lbl_Retour.Text + "\r\n" + "(" + _oLocal.GetText(0, "_#0255", "Vos droits d'accès ne sont pas suffisants pour saisir une nouvelle licence.") + ")";
            }
        }

        /// <summary>
        /// Opens the editor on the chosen existing key and configures it before showing it modally.
        /// After it closes, the editor is disposed, and the fields are reloaded if the manager
        /// reports a change to either a description or the licence. The reload refreshes labels and
        /// edit buttons but not the enabled state of btn_Nouvelle_CA.
        /// </summary>
        private void Formulaire_Modifier_CA(bool p_Temporaire)
        {
            CalreVo.Kernel.frmCleActivation frm;
            if (p_Temporaire)
            {
                frm = new CalreVo.Kernel.frmCleActivation(ref _oLicenceManager, _oLicence, _oCAT, _Texte_Application, _Modification_Autorisee);
            }
            else
            {
                frm = new CalreVo.Kernel.frmCleActivation(ref _oLicenceManager, _oLicence, _oCAP, _Texte_Application, _Modification_Autorisee);
            }
            frm.Formulaire_Configurer();
            frm.ShowDialog(this);
            frm.Dispose();
            if (_oLicenceManager.DescriptionModifiee || _oLicenceManager.LicenceModifiee)
            {
                this.Licence_Charger();
            }
        }

        /// <summary>
        /// Opens the editor with no licence and no key, with editing allowed. If the manager
        /// reports the licence as modified afterwards, this dialog closes instead of reloading its
        /// fields.
        /// </summary>
        private void Formulaire_Creer_CA()
        {
            CalreVo.Kernel.frmCleActivation frm;
            frm = new CalreVo.Kernel.frmCleActivation(ref _oLicenceManager, null, null, _Texte_Application, true);
            frm.Formulaire_Configurer();
            frm.ShowDialog(this);
            frm.Dispose();
            if (_oLicenceManager.LicenceModifiee)
            {
                this.Close();
            }
        }

        #endregion "Formulaire"

        #region "Interface"

        private void btn_Fermer_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void btn_CopierCP_Click(object sender, EventArgs e)
        {
            // Copies the workstation key string held by the licence object, while the five boxes
            // are filled from the manager's workstation key.
            Clipboard.SetDataObject(_oLicence.ClePoste.CP);
        }

        private void btn_CA_Perm_Click(object sender, EventArgs e)
        {
            this.Formulaire_Modifier_CA(false);
        }

        private void btn_CA_Temp_Click(object sender, EventArgs e)
        {
            this.Formulaire_Modifier_CA(true);
        }

        /// <summary>
        /// Handler for the "new licence" button.
        /// </summary>
        private void btn_Licence_Click(object sender, EventArgs e)
        {
            this.Formulaire_Creer_CA();
        }

        #endregion "Interface"
    }

    #endregion "frmLicence"

}
