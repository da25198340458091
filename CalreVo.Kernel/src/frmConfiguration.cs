/*
 * Runs the workstation licence configuration dialog. It shows the station key (CP) split into five
 * labels and lets the user choose between local activation keys and a licence server. The licence
 * server is either VLS, with a server name and port, or the named-licence server (SLN). The caller
 * builds the form with a shared claLicenceManager, then calls Formulaire_Configurer to fill and
 * lay out the controls before showing it. Buttons open the licence-detail, activation-key and
 * named-licence sub-forms; if a sub-form sets LicenceModifiee, this form closes too. On closing,
 * frmConfiguration_FormClosing validates the chosen mode and calls Formulaire_Maj_Fichier_Licences
 * to write the licence file, cancelling the close when validation or the write fails.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Designer-built licence configuration form; every handler and layout method reads and updates
    /// the one _oLicenceManager received by reference in the constructor.
    /// </summary>
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class frmConfiguration : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;

        #region Event subscriptions
        private void btn_Fermer_Click(object sender, EventArgs e)
        {
            // Close raises FormClosing, which may still cancel the close to report a missing
            // setting or a failed save.
            Close();
        }

        private void btn_Licence_Click(object sender, EventArgs e)
        {
            // LicenceActive can be null; Licence_Charger_Unique hides the detail button in that
            // case.
            Formulaire_Ouvrir_Fenetre_Licence(_oLicenceManager.LicenceActive);
        }

        private void btn_CleActivation_Click(object sender, EventArgs e)
        {
            // Opens the activation-key form; this form closes afterwards if that form reports a
            // licence change.
            Formulaire_Creer_CA();
        }

        private void btn_CopierCP_Click(object sender, EventArgs e)
        {
            // Copies the whole dash-separated station key, not the five label parts.
            System.Windows.Forms.Clipboard.SetDataObject(_oLicenceManager.ClePoste.CP);
        }

        private void btn_RecalculerCP_Click(object sender, EventArgs e)
        {
            // The confirmation text warns that activation keys already received stop working, so
            // recalculation runs only when the user answers Yes.
            string Titre = _oLocal.GetText(0, "_#0206", "Recalcul de la Clé Poste", new string[] { });

            if (Microsoft.VisualBasic.Interaction.MsgBox(_oLocal.GetText(0, "_#0207", "AVERTISSEMENT", new string[] { }) + ":\r\n\r\n" + _oLocal.GetText(0, "_#0208", "Toutes les clés d'activation que vous avez déjà reçues seront définitivement inutilisables.", new string[] { }) + "\r\n\r\n" + _oLocal.GetText(0, "_#0209", "Confirmez-vous le recalcul de la Clé Poste ?", new string[] { }), Microsoft.VisualBasic.MsgBoxStyle.YesNo | Microsoft.VisualBasic.MsgBoxStyle.Critical | Microsoft.VisualBasic.MsgBoxStyle.Question, Titre) == Microsoft.VisualBasic.MsgBoxResult.Yes)
            {
                //=== Recalculer la CP
                _oLicenceManager.ClePoste.Recalculer_CP();
                //=== Afficher et agencer les éléments sur le FRM.
                if (!string.IsNullOrEmpty(_oLicenceManager.ClePoste.Code_Erreur))
                {
                    // The first two characters of the error code are dropped for display, so a
                    // code "XY42" appears as "[42]" before the failure text.
                    lbl_Retour.Text = "[" + _oLicenceManager.ClePoste.Code_Erreur.Substring(2) + "] " + _oLocal.GetText(0, "_#0253", "Le recalcul de la Clé Poste a échoué.", new string[] { });
                }
                else
                {
                    // Clears any earlier message when the recalculation reports no error.
                    lbl_Retour.Text = "";
                }
                //=== Recharger les infos
                _oLicenceManager.ClePoste.Lire_Fichier_CP_Local();
                //=== Mettre à jour le formulaire
                CP_Charger();
                // Re-runs the full layout so the copy button replaces the recalculate button once
                // the new key is valid.
                Formulaire_Agencer();
            }
        }

        private void btn_Associer_LN_Click(object sender, EventArgs e)
        {
            // The sub-form receives the shared manager by reference, so any change it makes is
            // visible here afterwards.
            frmConfigLicenceNommee frmConfigLicenceNommee = new frmConfigLicenceNommee(ref _oLicenceManager, _Texte_Application);

            // The sub-form's controls are filled before it is shown, the same order this form
            // expects from its own caller.
            frmConfigLicenceNommee.Formulaire_Configurer();
            frmConfigLicenceNommee.ShowDialog();
            // The dialog is disposed straight after ShowDialog returns, because a modal form is
            // not disposed by closing.
            frmConfigLicenceNommee.Dispose();
            // The constructor reset LicenceModifiee to false, so it is true here only if the
            // sub-form wrote a change; this form then closes as well.
            if (_oLicenceManager.LicenceModifiee)
            {
                Close();
            }
        }

        private void btn_Imprimer_CP_Click(object sender, EventArgs e)
        {
            // The document's PrintPage handler builds the page text; printing starts only when the
            // user confirms the print dialog.
            PrintDialog1.Document = PrintDocument1;
            if (PrintDialog1.ShowDialog(this) == DialogResult.OK)
            {
                PrintDocument1.Print();
            }
        }

        private void Btn_test_conn_Click(object sender, EventArgs e)
        {
            // Only meaningful in VLS mode, where grp_Client holding this button is visible.
            Client_Test_Connexion();
        }

        /// <summary>
        /// Wired to both rad_Client and rad_MonoPoste, so one switch of mode runs it twice: once
        /// for the button losing its check and once for the button gaining it.
        /// </summary>
        private void rad_Client_CheckedChanged(object sender, EventArgs e)
        {
            // The layout is redone before the Close-button check, since Formulaire_Agencer can
            // change the port text that the check compares.
            Formulaire_Agencer();
            Formulaire_Agencer_Test_Connexion();
        }

        private void chk_num_port_Serveur_CheckStateChanged(object sender, EventArgs e)
        {
            // Unchecking resets the port text to the default inside Formulaire_Agencer, so the
            // port is then revalidated through the Leave handler.
            Formulaire_Agencer();
            txt_num_port_serveur_Leave(this, e);
        }

        private void txt_Ident_Serveur_Leave(object sender, EventArgs e)
        {
            // Editing the server name can make it differ from the last tested value, which
            // disables Close.
            Formulaire_Agencer_Test_Connexion();
        }

        private void txt_num_port_serveur_Leave(object sender, EventArgs e)
        {
            // Conversion.Val reads the leading numeric part of the text and returns 0 for
            // non-numeric text, so "11000" passes, "80" and "70000" fail, and "abc" fails as 0;
            // the single & evaluates both comparisons.
            if (Conversion.Val(txt_Num_Port_Serveur.Text) <= 65535d & Conversion.Val(txt_Num_Port_Serveur.Text) >= 1025d)
            {
                lbl_Retour.Text = "";
                btn_test_conn.Enabled = true;
                // On a valid port, focus moves to the test button so the user can test the
                // connection next.
                btn_test_conn.Focus();
            }
            else
            {
                // On an invalid port, the test button is disabled and focus is returned to the
                // port field until a value in range is entered.
                lbl_Retour.Text = _oLocal.GetText(0, "_#0063", "Vous devez saisir un numéro de port compris entre 1025 et 65535", new string[] { });
                btn_test_conn.Enabled = false;
                txt_Num_Port_Serveur.Focus();
            }
            // The Close button is re-evaluated after every port check, because the port may now
            // differ from the last tested value.
            Formulaire_Agencer_Test_Connexion();
        }
        #endregion
        internal System.Windows.Forms.Button btn_Fermer;
        internal System.Windows.Forms.Button btn_Nouvelle_CA;
        internal System.Windows.Forms.Label lbl_App;
        internal System.Drawing.Printing.PrintDocument PrintDocument1;
        internal System.Windows.Forms.PrintDialog PrintDialog1;
        internal System.Windows.Forms.ListView lvw_Licences;
        internal System.Windows.Forms.Button btn_Imprimer_CP;
        internal System.Windows.Forms.GroupBox grp_Client;
        internal System.Windows.Forms.Button btn_test_conn;
        internal System.Windows.Forms.TextBox txt_Ident_Serveur;
        internal System.Windows.Forms.Label lbl_NomServeur;
        internal System.Windows.Forms.Label lbl_Num_Port_Serveur;
        internal System.Windows.Forms.TextBox txt_Num_Port_Serveur;
        internal System.Windows.Forms.CheckBox chk_num_port_Serveur;
        internal System.Windows.Forms.RadioButton rad_Client;
        internal System.Windows.Forms.Button btn_CopierCP;
        internal System.Windows.Forms.Label lbl_cp4;
        internal System.Windows.Forms.Label lbl_cp2;
        internal System.Windows.Forms.Label lbl_cp0;
        internal System.Windows.Forms.Label lbl_cp3;
        internal System.Windows.Forms.Label lbl_cp1;
        internal System.Windows.Forms.Label lbl_CP;
        internal System.Windows.Forms.RadioButton rad_MonoPoste;
        internal System.Windows.Forms.Label lbl_Retour;
        internal System.Windows.Forms.Label lbl_Message;
        internal System.Windows.Forms.Label lbl_Description;
        internal System.Windows.Forms.Label lbl_Lib_Description;
        internal System.Windows.Forms.Label lbl_Lib_Statut;
        internal System.Windows.Forms.Label lbl_Statut;
        internal System.Windows.Forms.Button btn_Detail_Licence;
        internal System.Windows.Forms.GroupBox grp_MonoPoste;
        internal System.Windows.Forms.Button btn_RecalculerCP;
        internal System.Windows.Forms.Panel pan_Licences;
        internal System.Windows.Forms.Button btn_Associer_LN;
        /// <summary>
        /// Licence manager shared with the caller and the sub-forms; the casts in
        /// Formulaire_Ouvrir_Fenetre_Licence and Formulaire_Creer_CA can replace this reference.
        /// </summary>
        private claLicenceManager _oLicenceManager;
        private bool _Demarrage_Application;
        /// <summary>
        /// Set when writing the licence file fails; later close attempts then skip both the SLN
        /// path check and the save, so the form can close after one failure.
        /// </summary>
        private bool _Erreur_enregistrement_detectee;
        /// <summary>
        /// Localised messages cached by Formulaire_Localiser for Client_Test_Connexion.
        /// </summary>
        private string _Texte_Serveur_repond_pas;
        private string _Texte_TEST_OK;
        /// <summary>
        /// Server name and port taken as the reference for connection tests: the values loaded by
        /// Formulaire_Configurer or the last successful test. In VLS client mode Close stays
        /// disabled while the fields differ from them.
        /// </summary>
        private string _Test_NomServeur;
        private string _Test_NumPortServeur;
        /// <summary>
        /// Set only by the Escape key, so that FormClosing skips validation and saving.
        /// </summary>
        private bool _btn_Escape_Clic;
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
        // Elle peut être modifiée en utilisant le Concepteur Windows Form.  
        // Ne la modifiez pas en utilisant l'éditeur de code.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmConfiguration));
            btn_Fermer = new System.Windows.Forms.Button();
            btn_Fermer.Click += new EventHandler(btn_Fermer_Click);
            btn_Nouvelle_CA = new System.Windows.Forms.Button();
            btn_Nouvelle_CA.Click += new EventHandler(btn_CleActivation_Click);
            lbl_App = new System.Windows.Forms.Label();
            PrintDocument1 = new System.Drawing.Printing.PrintDocument();
            PrintDocument1.PrintPage += new PrintPageEventHandler(PrintDocument1_PrintPage);
            PrintDialog1 = new System.Windows.Forms.PrintDialog();
            lvw_Licences = new System.Windows.Forms.ListView();
            lvw_Licences.DoubleClick += new EventHandler(lvw_Licences_DoubleClick);
            lvw_Licences.KeyDown += new KeyEventHandler(lvw_Licences_KeyDown);
            btn_Imprimer_CP = new System.Windows.Forms.Button();
            btn_Imprimer_CP.Click += new EventHandler(btn_Imprimer_CP_Click);
            grp_Client = new System.Windows.Forms.GroupBox();
            btn_test_conn = new System.Windows.Forms.Button();
            btn_test_conn.Click += new EventHandler(Btn_test_conn_Click);
            txt_Ident_Serveur = new System.Windows.Forms.TextBox();
            txt_Ident_Serveur.Leave += new EventHandler(txt_Ident_Serveur_Leave);
            lbl_NomServeur = new System.Windows.Forms.Label();
            lbl_Num_Port_Serveur = new System.Windows.Forms.Label();
            txt_Num_Port_Serveur = new System.Windows.Forms.TextBox();
            txt_Num_Port_Serveur.Leave += new EventHandler(txt_num_port_serveur_Leave);
            chk_num_port_Serveur = new System.Windows.Forms.CheckBox();
            chk_num_port_Serveur.CheckStateChanged += new EventHandler(chk_num_port_Serveur_CheckStateChanged);
            rad_Client = new System.Windows.Forms.RadioButton();
            rad_Client.CheckedChanged += new EventHandler(rad_Client_CheckedChanged);
            btn_CopierCP = new System.Windows.Forms.Button();
            btn_CopierCP.Click += new EventHandler(btn_CopierCP_Click);
            lbl_cp4 = new System.Windows.Forms.Label();
            lbl_cp2 = new System.Windows.Forms.Label();
            lbl_cp0 = new System.Windows.Forms.Label();
            lbl_cp3 = new System.Windows.Forms.Label();
            lbl_cp1 = new System.Windows.Forms.Label();
            lbl_CP = new System.Windows.Forms.Label();
            rad_MonoPoste = new System.Windows.Forms.RadioButton();
            rad_MonoPoste.CheckedChanged += new EventHandler(rad_Client_CheckedChanged);
            lbl_Retour = new System.Windows.Forms.Label();
            lbl_Message = new System.Windows.Forms.Label();
            lbl_Description = new System.Windows.Forms.Label();
            lbl_Lib_Description = new System.Windows.Forms.Label();
            lbl_Lib_Statut = new System.Windows.Forms.Label();
            lbl_Statut = new System.Windows.Forms.Label();
            btn_Detail_Licence = new System.Windows.Forms.Button();
            btn_Detail_Licence.Click += new EventHandler(btn_Licence_Click);
            grp_MonoPoste = new System.Windows.Forms.GroupBox();
            btn_RecalculerCP = new System.Windows.Forms.Button();
            btn_RecalculerCP.Click += new EventHandler(btn_RecalculerCP_Click);
            pan_Licences = new System.Windows.Forms.Panel();
            btn_Associer_LN = new System.Windows.Forms.Button();
            btn_Associer_LN.Click += new EventHandler(btn_Associer_LN_Click);
            grp_Client.SuspendLayout();
            grp_MonoPoste.SuspendLayout();
            pan_Licences.SuspendLayout();
            SuspendLayout();
            // btn_Fermer
            // 
            btn_Fermer.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btn_Fermer.DialogResult = DialogResult.Cancel;
            btn_Fermer.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Fermer.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Fermer.Location = new System.Drawing.Point(375, 422);
            btn_Fermer.Name = "btn_Fermer";
            btn_Fermer.Size = new System.Drawing.Size(132, 24);
            btn_Fermer.TabIndex = 11;
            btn_Fermer.Text = "Fermer";
            // 
            // btn_Nouvelle_CA
            // 
            btn_Nouvelle_CA.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Nouvelle_CA.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Nouvelle_CA.Location = new System.Drawing.Point(373, 3);
            btn_Nouvelle_CA.Name = "btn_Nouvelle_CA";
            btn_Nouvelle_CA.Size = new System.Drawing.Size(132, 24);
            btn_Nouvelle_CA.TabIndex = 1;
            btn_Nouvelle_CA.Text = "Nouvelle Licence";
            // 
            // lbl_App
            // 
            lbl_App.BackColor = System.Drawing.SystemColors.ActiveCaption;
            lbl_App.Font = new System.Drawing.Font("Verdana", 9.75f, System.Drawing.FontStyle.Bold);
            lbl_App.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            lbl_App.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_App.Location = new System.Drawing.Point(9, 9);
            lbl_App.Name = "lbl_App";
            lbl_App.Size = new System.Drawing.Size(501, 16);
            lbl_App.TabIndex = 36;
            lbl_App.Text = "XXX";
            lbl_App.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lvw_Licences
            // 
            lvw_Licences.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            lvw_Licences.FullRowSelect = true;
            lvw_Licences.GridLines = true;
            lvw_Licences.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            lvw_Licences.Location = new System.Drawing.Point(30, 33);
            lvw_Licences.MultiSelect = false;
            lvw_Licences.Name = "lvw_Licences";
            lvw_Licences.Size = new System.Drawing.Size(478, 95);
            lvw_Licences.TabIndex = 43;
            lvw_Licences.UseCompatibleStateImageBehavior = false;
            lvw_Licences.View = System.Windows.Forms.View.Details;
            // 
            // btn_Imprimer_CP
            // 
            btn_Imprimer_CP.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            btn_Imprimer_CP.Image = (System.Drawing.Image)resources.GetObject("btn_Imprimer_CP.Image");
            btn_Imprimer_CP.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Imprimer_CP.Location = new System.Drawing.Point(14, 420);
            btn_Imprimer_CP.Name = "btn_Imprimer_CP";
            btn_Imprimer_CP.Size = new System.Drawing.Size(132, 26);
            btn_Imprimer_CP.TabIndex = 44;
            btn_Imprimer_CP.Text = "Imprimer...";
            btn_Imprimer_CP.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            // 
            // grp_Client
            // 
            grp_Client.Controls.Add(btn_test_conn);
            grp_Client.Controls.Add(txt_Ident_Serveur);
            grp_Client.Controls.Add(lbl_NomServeur);
            grp_Client.Controls.Add(lbl_Num_Port_Serveur);
            grp_Client.Controls.Add(txt_Num_Port_Serveur);
            grp_Client.Controls.Add(chk_num_port_Serveur);
            grp_Client.Location = new System.Drawing.Point(28, 163);
            grp_Client.Name = "grp_Client";
            grp_Client.Size = new System.Drawing.Size(480, 75);
            grp_Client.TabIndex = 4;
            grp_Client.TabStop = false;
            // 
            // btn_test_conn
            // 
            btn_test_conn.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_test_conn.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_test_conn.Location = new System.Drawing.Point(362, 40);
            btn_test_conn.Name = "btn_test_conn";
            btn_test_conn.Size = new System.Drawing.Size(112, 24);
            btn_test_conn.TabIndex = 17;
            btn_test_conn.Text = "Tester la connexion";
            // 
            // txt_Ident_Serveur
            // 
            txt_Ident_Serveur.BackColor = System.Drawing.SystemColors.Window;
            txt_Ident_Serveur.CharacterCasing = CharacterCasing.Upper;
            txt_Ident_Serveur.Font = new System.Drawing.Font("Courier New", 9.75f);
            txt_Ident_Serveur.Location = new System.Drawing.Point(199, 16);
            txt_Ident_Serveur.Name = "txt_Ident_Serveur";
            txt_Ident_Serveur.Size = new System.Drawing.Size(139, 22);
            txt_Ident_Serveur.TabIndex = 13;
            // 
            // lbl_NomServeur
            // 
            lbl_NomServeur.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_NomServeur.Location = new System.Drawing.Point(35, 16);
            lbl_NomServeur.Name = "lbl_NomServeur";
            lbl_NomServeur.Size = new System.Drawing.Size(224, 18);
            lbl_NomServeur.TabIndex = 12;
            lbl_NomServeur.Text = "Identification Serveur :";
            lbl_NomServeur.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // lbl_Num_Port_Serveur
            // 
            lbl_Num_Port_Serveur.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Num_Port_Serveur.Location = new System.Drawing.Point(36, 39);
            lbl_Num_Port_Serveur.Name = "lbl_Num_Port_Serveur";
            lbl_Num_Port_Serveur.Size = new System.Drawing.Size(136, 24);
            lbl_Num_Port_Serveur.TabIndex = 15;
            lbl_Num_Port_Serveur.Text = "Numéro de Port Serveur :";
            lbl_Num_Port_Serveur.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txt_Num_Port_Serveur
            // 
            txt_Num_Port_Serveur.BackColor = System.Drawing.SystemColors.Window;
            txt_Num_Port_Serveur.CharacterCasing = CharacterCasing.Upper;
            txt_Num_Port_Serveur.Font = new System.Drawing.Font("Courier New", 9.75f);
            txt_Num_Port_Serveur.Location = new System.Drawing.Point(199, 41);
            txt_Num_Port_Serveur.MaxLength = 5;
            txt_Num_Port_Serveur.Name = "txt_Num_Port_Serveur";
            txt_Num_Port_Serveur.Size = new System.Drawing.Size(50, 22);
            txt_Num_Port_Serveur.TabIndex = 16;
            txt_Num_Port_Serveur.Text = "11000";
            // 
            // chk_num_port_Serveur
            // 
            chk_num_port_Serveur.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            chk_num_port_Serveur.Location = new System.Drawing.Point(14, 40);
            chk_num_port_Serveur.Name = "chk_num_port_Serveur";
            chk_num_port_Serveur.Size = new System.Drawing.Size(16, 24);
            chk_num_port_Serveur.TabIndex = 14;
            // 
            // rad_Client
            // 
            rad_Client.AutoSize = true;
            rad_Client.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            rad_Client.Location = new System.Drawing.Point(10, 147);
            rad_Client.Name = "rad_Client";
            rad_Client.Size = new System.Drawing.Size(211, 17);
            rad_Client.TabIndex = 2;
            rad_Client.TabStop = true;
            rad_Client.Text = "Se connecter au Serveur de Licences :";
            rad_Client.UseVisualStyleBackColor = true;
            // 
            // btn_CopierCP
            // 
            btn_CopierCP.Image = (System.Drawing.Image)resources.GetObject("btn_CopierCP.Image");
            btn_CopierCP.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            btn_CopierCP.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_CopierCP.Location = new System.Drawing.Point(374, 36);
            btn_CopierCP.Name = "btn_CopierCP";
            btn_CopierCP.Size = new System.Drawing.Size(132, 26);
            btn_CopierCP.TabIndex = 53;
            btn_CopierCP.Text = "Copier la clé poste";
            btn_CopierCP.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            // 
            // lbl_cp4
            // 
            lbl_cp4.BackColor = System.Drawing.SystemColors.Control;
            lbl_cp4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_cp4.Font = new System.Drawing.Font("Courier New", 9.75f);
            lbl_cp4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_cp4.Location = new System.Drawing.Point(294, 38);
            lbl_cp4.Name = "lbl_cp4";
            lbl_cp4.Size = new System.Drawing.Size(43, 22);
            lbl_cp4.TabIndex = 52;
            lbl_cp4.Text = "4758";
            lbl_cp4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbl_cp2
            // 
            lbl_cp2.BackColor = System.Drawing.SystemColors.Control;
            lbl_cp2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_cp2.Font = new System.Drawing.Font("Courier New", 9.75f);
            lbl_cp2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_cp2.Location = new System.Drawing.Point(198, 38);
            lbl_cp2.Name = "lbl_cp2";
            lbl_cp2.Size = new System.Drawing.Size(43, 22);
            lbl_cp2.TabIndex = 50;
            lbl_cp2.Text = "4758";
            lbl_cp2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbl_cp0
            // 
            lbl_cp0.BackColor = System.Drawing.SystemColors.Control;
            lbl_cp0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_cp0.Font = new System.Drawing.Font("Courier New", 9.75f);
            lbl_cp0.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_cp0.Location = new System.Drawing.Point(102, 38);
            lbl_cp0.Name = "lbl_cp0";
            lbl_cp0.Size = new System.Drawing.Size(43, 22);
            lbl_cp0.TabIndex = 48;
            lbl_cp0.Text = "4758";
            lbl_cp0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbl_cp3
            // 
            lbl_cp3.BackColor = System.Drawing.SystemColors.Control;
            lbl_cp3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_cp3.Font = new System.Drawing.Font("Courier New", 9.75f);
            lbl_cp3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_cp3.Location = new System.Drawing.Point(246, 38);
            lbl_cp3.Name = "lbl_cp3";
            lbl_cp3.Size = new System.Drawing.Size(43, 22);
            lbl_cp3.TabIndex = 51;
            lbl_cp3.Text = "4758";
            lbl_cp3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbl_cp1
            // 
            lbl_cp1.BackColor = System.Drawing.SystemColors.Control;
            lbl_cp1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_cp1.Font = new System.Drawing.Font("Courier New", 9.75f);
            lbl_cp1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_cp1.Location = new System.Drawing.Point(150, 38);
            lbl_cp1.Name = "lbl_cp1";
            lbl_cp1.Size = new System.Drawing.Size(43, 22);
            lbl_cp1.TabIndex = 49;
            lbl_cp1.Text = "4758";
            lbl_cp1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbl_CP
            // 
            lbl_CP.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_CP.Location = new System.Drawing.Point(12, 42);
            lbl_CP.Name = "lbl_CP";
            lbl_CP.Size = new System.Drawing.Size(75, 18);
            lbl_CP.TabIndex = 47;
            lbl_CP.Text = "Clé Poste :";
            // 
            // rad_MonoPoste
            // 
            rad_MonoPoste.AutoSize = true;
            rad_MonoPoste.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            rad_MonoPoste.Location = new System.Drawing.Point(10, 7);
            rad_MonoPoste.Name = "rad_MonoPoste";
            rad_MonoPoste.Size = new System.Drawing.Size(145, 17);
            rad_MonoPoste.TabIndex = 0;
            rad_MonoPoste.TabStop = true;
            rad_MonoPoste.Text = "Clés d'Activation locales :";
            rad_MonoPoste.UseVisualStyleBackColor = true;
            // 
            // lbl_Retour
            // 
            lbl_Retour.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            lbl_Retour.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_Retour.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Retour.Location = new System.Drawing.Point(12, 343);
            lbl_Retour.Name = "lbl_Retour";
            lbl_Retour.Size = new System.Drawing.Size(498, 68);
            lbl_Retour.TabIndex = 56;
            lbl_Retour.Text = "Licence MonoPoste ...";
            // 
            // lbl_Message
            // 
            lbl_Message.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            lbl_Message.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Message.Location = new System.Drawing.Point(12, 325);
            lbl_Message.Name = "lbl_Message";
            lbl_Message.Size = new System.Drawing.Size(356, 16);
            lbl_Message.TabIndex = 55;
            lbl_Message.Text = "Message :";
            // 
            // lbl_Description
            // 
            lbl_Description.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_Description.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Description.Location = new System.Drawing.Point(103, 16);
            lbl_Description.Name = "lbl_Description";
            lbl_Description.Size = new System.Drawing.Size(285, 23);
            lbl_Description.TabIndex = 84;
            lbl_Description.Text = "Licence MonoPoste ...";
            lbl_Description.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_Lib_Description
            // 
            lbl_Lib_Description.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Lib_Description.Location = new System.Drawing.Point(19, 21);
            lbl_Lib_Description.Name = "lbl_Lib_Description";
            lbl_Lib_Description.Size = new System.Drawing.Size(96, 22);
            lbl_Lib_Description.TabIndex = 83;
            lbl_Lib_Description.Text = "Description";
            // 
            // lbl_Lib_Statut
            // 
            lbl_Lib_Statut.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Lib_Statut.Location = new System.Drawing.Point(19, 47);
            lbl_Lib_Statut.Name = "lbl_Lib_Statut";
            lbl_Lib_Statut.Size = new System.Drawing.Size(127, 18);
            lbl_Lib_Statut.TabIndex = 93;
            lbl_Lib_Statut.Text = "Validité :";
            // 
            // lbl_Statut
            // 
            lbl_Statut.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbl_Statut.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            lbl_Statut.Location = new System.Drawing.Point(103, 43);
            lbl_Statut.Name = "lbl_Statut";
            lbl_Statut.Size = new System.Drawing.Size(285, 22);
            lbl_Statut.TabIndex = 92;
            lbl_Statut.Text = "Licence MonoPoste ...";
            lbl_Statut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btn_Detail_Licence
            // 
            btn_Detail_Licence.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Detail_Licence.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Detail_Licence.Location = new System.Drawing.Point(362, 70);
            btn_Detail_Licence.Name = "btn_Detail_Licence";
            btn_Detail_Licence.Size = new System.Drawing.Size(112, 24);
            btn_Detail_Licence.TabIndex = 0;
            btn_Detail_Licence.Text = "Détail";
            // 
            // grp_MonoPoste
            // 
            grp_MonoPoste.Controls.Add(lbl_Description);
            grp_MonoPoste.Controls.Add(btn_Detail_Licence);
            grp_MonoPoste.Controls.Add(lbl_Statut);
            grp_MonoPoste.Controls.Add(lbl_Lib_Statut);
            grp_MonoPoste.Controls.Add(lbl_Lib_Description);
            grp_MonoPoste.ForeColor = System.Drawing.SystemColors.ControlText;
            grp_MonoPoste.Location = new System.Drawing.Point(28, 33);
            grp_MonoPoste.Name = "grp_MonoPoste";
            grp_MonoPoste.Size = new System.Drawing.Size(480, 100);
            grp_MonoPoste.TabIndex = 95;
            grp_MonoPoste.TabStop = false;
            // 
            // btn_RecalculerCP
            // 
            btn_RecalculerCP.BackColor = System.Drawing.SystemColors.Control;
            btn_RecalculerCP.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_RecalculerCP.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_RecalculerCP.Location = new System.Drawing.Point(374, 35);
            btn_RecalculerCP.Name = "btn_RecalculerCP";
            btn_RecalculerCP.Size = new System.Drawing.Size(132, 26);
            btn_RecalculerCP.TabIndex = 96;
            btn_RecalculerCP.Text = "Recalculer la Clé Poste";
            btn_RecalculerCP.UseVisualStyleBackColor = false;
            // 
            // pan_Licences
            // 
            pan_Licences.Controls.Add(btn_Associer_LN);
            pan_Licences.Controls.Add(grp_MonoPoste);
            pan_Licences.Controls.Add(rad_Client);
            pan_Licences.Controls.Add(grp_Client);
            pan_Licences.Controls.Add(rad_MonoPoste);
            pan_Licences.Controls.Add(btn_Nouvelle_CA);
            pan_Licences.Controls.Add(lvw_Licences);
            pan_Licences.Location = new System.Drawing.Point(2, 75);
            pan_Licences.Name = "pan_Licences";
            pan_Licences.Size = new System.Drawing.Size(515, 247);
            pan_Licences.TabIndex = 97;
            // 
            // btn_Associer_LN
            // 
            btn_Associer_LN.FlatStyle = System.Windows.Forms.FlatStyle.System;
            btn_Associer_LN.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            btn_Associer_LN.Location = new System.Drawing.Point(390, 143);
            btn_Associer_LN.Name = "btn_Associer_LN";
            btn_Associer_LN.Size = new System.Drawing.Size(112, 24);
            btn_Associer_LN.TabIndex = 3;
            btn_Associer_LN.Text = "Associer...";
            // 
            // frmConfiguration
            // 
            AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            ClientSize = new System.Drawing.Size(522, 458);
            Controls.Add(pan_Licences);
            Controls.Add(btn_CopierCP);
            Controls.Add(btn_RecalculerCP);
            Controls.Add(lbl_Retour);
            Controls.Add(lbl_Message);
            Controls.Add(lbl_cp4);
            Controls.Add(lbl_cp2);
            Controls.Add(lbl_cp0);
            Controls.Add(lbl_cp3);
            Controls.Add(lbl_cp1);
            Controls.Add(lbl_CP);
            Controls.Add(btn_Imprimer_CP);
            Controls.Add(lbl_App);
            Controls.Add(btn_Fermer);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmConfiguration";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Configuration du Poste";
            Load += new EventHandler(frmApropos_Load);
            KeyDown += new KeyEventHandler(frmConfiguration_KeyDown);
            FormClosing += new FormClosingEventHandler(frmConfiguration_FormClosing);
            grp_Client.ResumeLayout(false);
            grp_Client.PerformLayout();
            grp_MonoPoste.ResumeLayout(false);
            pan_Licences.ResumeLayout(false);
            pan_Licences.PerformLayout();
            ResumeLayout(false);
        }

        /// <summary>
        /// Source of every displayed text; each GetText call passes a key, the French default text
        /// and values for %1-style placeholders.
        /// </summary>
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        private string _Texte_Application = "";

        /// <summary>
        /// The constructor fills no controls; Formulaire_Configurer does that. The two modification
        /// flags are reset so they reflect only changes made while this form and its sub-forms are
        /// open.
        /// </summary>
        public frmConfiguration(ref claLicenceManager p_LicenceManager, bool p_Demarrage_Application, string p_Texte_Application) : base()
        {
            InitializeComponent();

            _oLicenceManager = p_LicenceManager;
            _Demarrage_Application = p_Demarrage_Application;
            _oLicenceManager.LicenceModifiee = false;
            _oLicenceManager.DescriptionModifiee = false;

            _Texte_Application = p_Texte_Application;
        }

        /// <summary>
        /// Runs on this form's Load event despite its name, after Formulaire_Configurer when the
        /// caller follows the usual order.
        /// </summary>
        private void frmApropos_Load(object sender, EventArgs e)
        {
            Formulaire_Localiser();
        }

        private void frmConfiguration_KeyDown(object sender, KeyEventArgs e)
        {
            // KeyPreview is enabled on the form, so Escape reaches this handler even when a child
            // control has focus.
            if (e.KeyCode == Keys.Escape)
            {
                // The flag must be set before Close so that FormClosing sees it and skips saving.
                _btn_Escape_Clic = true;
                Close();
            }
        }

        private void frmConfiguration_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Escape skips everything below, so neither validation nor saving takes place.
            if (!_btn_Escape_Clic)
            {
                //=== Vérifier dans quel type de mode de connexion on est demandé.
                if (_oLicenceManager.SLN_Actif)
                {
                    //=== SLN.
                    if (rad_Client.Checked && _oLicenceManager.Ecriture_Fichier_CA_possible && !_Erreur_enregistrement_detectee)
                    {
                        //=== L'utilisateur a choisi d'utiliser un Serveur de licences nommées.
                        if (string.IsNullOrEmpty(_oLicenceManager.SLN_Path))
                        {
                            // Whether the user answers Yes, which switches back to local keys, or
                            // No, the close is cancelled; the user sees the new state and closes
                            // again, and on that second attempt the local-mode save runs.
                            if (Interaction.MsgBox(_oLocal.GetText(0, "_#0291", "Le nom du fichier du serveur de licences nommées n'est pas renseigné.", new string[] { }) + "\r\n" + _oLocal.GetText(0, "_#0340", "Voulez-vous annuler votre connexion à un Serveur de licences nommées ?", new string[] { }), Microsoft.VisualBasic.MsgBoxStyle.YesNo | Microsoft.VisualBasic.MsgBoxStyle.Question, Text) == Microsoft.VisualBasic.MsgBoxResult.Yes)
                            {
                                rad_MonoPoste.Checked = true;
                            }
                            e.Cancel = true;
                            return;
                        }
                    }
                }
                else
                {
                    //=== VLS
                    if (rad_Client.Checked)
                    {
                        // VLS client mode needs both a server name and a port before the close is
                        // allowed.
                        if (string.IsNullOrEmpty(txt_Ident_Serveur.Text) || string.IsNullOrEmpty(txt_Num_Port_Serveur.Text))
                        {
                            Interaction.MsgBox(_oLocal.GetText(0, "_#0252", "Vous devez saisir un identifiant de Serveur et un numéro de port avant de pouvoir valider votre licence.", new string[] { }), Microsoft.VisualBasic.MsgBoxStyle.Exclamation, Text);
                            e.Cancel = true;
                            return;
                        }
                    }
                }

                //=== Sauvegarder les paramétrages client.
                if (_oLicenceManager.Ecriture_Fichier_CA_possible && !_Erreur_enregistrement_detectee)
                {
                    // A failed write cancels this close; the error flag it sets lets the next
                    // attempt close without saving.
                    if (Formulaire_Maj_Fichier_Licences() == false)
                    {
                        e.Cancel = true;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// The form title and static labels get localised text here; rad_Client's text is set in
        /// Formulaire_Agencer instead, because it depends on SLN or VLS mode.
        /// </summary>
        private void Formulaire_Localiser()
        {
            Text = _oLocal.GetText(0, "_#0142", "Configuration du Poste", new string[] { });
            lbl_CP.Text = _oLocal.GetText(0, "_#0089", "Clé Poste", new string[] { }) + " :";
            rad_MonoPoste.Text = _oLocal.GetText(0, "_#0145", "Clés d'Activation locales", new string[] { }) + " :";
            lbl_NomServeur.Text = _oLocal.GetText(0, "_#0179", "Identification Serveur", new string[] { }) + " :";
            lbl_Num_Port_Serveur.Text = _oLocal.GetText(0, "_#0181", "Numéro de port Serveur", new string[] { }) + " :";
            lbl_Message.Text = _oLocal.GetText(0, "_#0196", "Statut de la licence", new string[] { }) + " :";
            lbl_Lib_Description.Text = _oLocal.GetText(0, "_#0091", "Description", new string[] { }) + " :";
            lbl_Lib_Statut.Text = _oLocal.GetText(0, "_#0197", "Statut", new string[] { }) + " :";
            btn_Nouvelle_CA.Text = _oLocal.GetText(0, "_#0198", "Nouvelle licence", new string[] { }) + "...";
            btn_Detail_Licence.Text = _oLocal.GetText(0, "_#0199", "Détail licence", new string[] { }) + "...";
            btn_test_conn.Text = _oLocal.GetText(0, "_#0200", "Tester la connexion", new string[] { });
            btn_Imprimer_CP.Text = _oLocal.GetText(0, "_#0126", "Imprimer", new string[] { }) + "...";
            btn_Fermer.Text = _oLocal.GetText(0, "_#0005", "Fermer", new string[] { });
            btn_RecalculerCP.Text = _oLocal.GetText(0, "_#0270", "Recalculer la clé poste", new string[] { });
            btn_CopierCP.Text = _oLocal.GetText(0, "_#0271", "Copier la clé poste", new string[] { });
            btn_Associer_LN.Text = _oLocal.GetText(0, "_#0341", "Associer", new string[] { }) + "...";

            // Cached because Client_Test_Connexion shows these two messages directly.
            _Texte_Serveur_repond_pas = _oLocal.GetText(0, "_#0076", "Le serveur ne répond pas, veuillez paramétrer un autre serveur.", new string[] { });
            _Texte_TEST_OK = _oLocal.GetText(0, "_#0077", "Connexion réussie...", new string[] { });
        }

        /// <summary>
        /// Fills the controls from the manager and lays out the form; the caller calls it before
        /// showing the form.
        /// </summary>
        public void Formulaire_Configurer()
        {
            ClaRegistryBase oRegBase = new ClaRegistryBase();

            //On met l'icone de l'application si elle est renseignée
            if (_oLicenceManager.Icon is object)
            {
                // Replaces the designer icon only when the manager provides one.
                Icon = _oLicenceManager.Icon;
            }

            //=== Charger les infos de la CP
            CP_Charger();

            // The same condition appears in Formulaire_Raffraichir_Texte_Retour and
            // Formulaire_Agencer. No licence parts, or a VLS server key type, means there is no
            // licence section to show, so the mode controls are cleared and the panel is later
            // hidden.
            if (_oLicenceManager.LIC_NbParties == 0 || _oLicenceManager.Type_Cle == ClaCleActivation.eTypeCleActivation.ServeurVLS)
            {
                //=== Aucune licence concernée par la CP
                rad_Client.Checked = false;
                rad_MonoPoste.Checked = false;
                lbl_Description.Text = "";
                lbl_Statut.Text = "";
                txt_Ident_Serveur.Text = "";
                txt_Num_Port_Serveur.Text = "";
                chk_num_port_Serveur.Checked = false;
            }
            else
            {
                //=== Il y a au moins une licence concernée par la CP
                //=== Charger les infos sur les licences disponibles concernées par la CP. C'est différent des infos disponibles après la lecture du fichier des Clés d'Activation (FCA).
                if (_oLicenceManager.LIC_AvecCRCE)
                {
                    // With CRCE, every licence row is listed in the ListView; without it, the
                    // single active licence is shown in labels.
                    Licence_Charger_Liste();
                }
                else
                {
                    Licence_Charger_Unique();
                }

                //=== Charger les clés en local / Serveur de licences nommées / VLS.
                if (_oLicenceManager.SLN_Actif)
                {
                    //=== SLN.
                    rad_Client.Checked = _oLicenceManager.SLN_Client;
                    // In SLN mode the server and port fields are left as they are, since
                    // grp_Client is hidden.
                    rad_MonoPoste.Checked = !_oLicenceManager.SLN_Client;
                }
                else
                {
                    //=== VLS.
                    rad_Client.Checked = _oLicenceManager.VLS_Client;
                    rad_MonoPoste.Checked = !_oLicenceManager.VLS_Client;
                    // In VLS mode the stored server settings are loaded into the fields.
                    txt_Ident_Serveur.Text = _oLicenceManager.VLS_NomServeur;
                    txt_Num_Port_Serveur.Text = _oLicenceManager.VLS_NumPortServeur;
                    // The port checkbox starts checked only when the stored port differs from the
                    // default. For example, with a default "11000" and a stored "12000", the port
                    // field is editable.
                    chk_num_port_Serveur.Checked = (txt_Num_Port_Serveur.Text ?? "") != (_oLicenceManager.Num_Port_Defaut ?? "");
                }
            }

            lbl_App.Text = _Texte_Application;

            // These loaded values become the reference for the Close-button check, so an unchanged
            // setup can close without a test.
            _Test_NomServeur = txt_Ident_Serveur.Text;
            _Test_NumPortServeur = txt_Num_Port_Serveur.Text;

            //=== Est-ce que les fichiers des licences (FCA et FP) sont modifiables ?
            _oLicenceManager.Verifier_Droits_Ecriture_Fichier_CA();
            // Write rights must be known before the next two calls, which read
            // Ecriture_Fichier_CA_possible and Ecriture_Fichier_CP_possible.
            _oLicenceManager.ClePoste.Verifier_Droits_Ecriture_Fichier_CP();

            //=== Afficher le retour en fonction du statut du fichier des licences et de la CP
            Formulaire_Raffraichir_Texte_Retour();

            Formulaire_Agencer();
        }

        private void Formulaire_Raffraichir_Texte_Retour()
        {
            // Rebuilt from scratch, then the status and hint lines are appended.
            lbl_Retour.Text = "";
            if (_oLicenceManager.LIC_NbParties == 0 || _oLicenceManager.Type_Cle == ClaCleActivation.eTypeCleActivation.ServeurVLS)
            {
                if (!string.IsNullOrEmpty(_oLicenceManager.ClePoste.Code_Erreur))
                {
                    // Without a licence section only a CP error is reported, with the code shown
                    // without its first two characters.
                    lbl_Retour.Text = "[" + _oLicenceManager.ClePoste.Code_Erreur.Substring(2) + "] " + _oLocal.GetText(0, "_#0201", "Clé Poste non valide.", new string[] { });
                }
            }
            else
            {
                if (_oLicenceManager.LIC_AvecCRCE)
                {
                    // %1 is replaced by the licence environment (CRCE), and the status and error
                    // lines follow it.
                    lbl_Retour.Text = _oLocal.GetText(0, "_#0110", "Environnement %1", new string[] { _oLicenceManager.LIC_CRCE }) + "; ";
                }
                lbl_Retour.Text += _oLicenceManager.Texte_Statut + "\r\n" + _oLicenceManager.Message_Erreur;
            }
            if (_oLicenceManager.ClePoste.Valide)
            {
                // A valid key with a read-only activation-key file adds the hint about entering a
                // new licence with administrator rights.
                if (!_oLicenceManager.Ecriture_Fichier_CA_possible)
                {
                    lbl_Retour.Text += "\r\n(" + _oLocal.GetText(0, "_#0255", "Veuillez lancer ReflexClient en mode administrateur pour saisir une nouvelle licence.", new string[] { }) + ")";
                }
            }
            else
            {
                // An invalid key with a read-only CP file adds the hint about recalculating with
                // administrator rights instead.
                if (!_oLicenceManager.ClePoste.Ecriture_Fichier_CP_possible)
                {
                    lbl_Retour.Text += "\r\n(" + _oLocal.GetText(0, "_#0272", "Veuillez lancer ReflexClient en mode administrateur pour recalculer une clé poste.", new string[] { }) + ")";
                }
            }
        }

        private void Formulaire_Agencer()
        {
            // Visibility and enabled states are derived entirely from the manager and the radio
            // buttons, so this method is re-run after every change that affects them.
            if (_oLicenceManager.LIC_NbParties == 0 || _oLicenceManager.Type_Cle == ClaCleActivation.eTypeCleActivation.ServeurVLS)
            {
                //=== Cacher carrément le Panel contenant les licences.
                pan_Licences.Visible = false;
                // The form shrinks by the panel's height (247 at design time) so no empty gap
                // remains where the panel was.
                Height -= pan_Licences.Height;
            }
            else
            {
                pan_Licences.Visible = true;

                if (_oLicenceManager.SLN_Actif)
                {
                    // In SLN mode the VLS server box is hidden and the Associate button takes its
                    // place.
                    btn_Associer_LN.Visible = true;
                    grp_Client.Visible = false;   // On cache VLS.
                    rad_Client.Text = _oLocal.GetText(0, "_#0342", "Se connecter au Serveur de licences nommées", new string[] { });
                    //=== Client précoché.
                    if (rad_Client.Checked)
                    {
                        // In client mode the local licence controls are disabled, and only
                        // association with the named-licence server remains available.
                        grp_MonoPoste.Enabled = false;
                        lvw_Licences.Enabled = false;
                        btn_Nouvelle_CA.Enabled = false;
                        btn_Associer_LN.Enabled = true;
                    }
                    else
                    {
                        grp_MonoPoste.Enabled = true;
                        lvw_Licences.Enabled = true;
                        // A new licence can be entered only when the activation-key file is
                        // writable and the station key is valid.
                        btn_Nouvelle_CA.Enabled = _oLicenceManager.Ecriture_Fichier_CA_possible && _oLicenceManager.ClePoste.Valide;
                        btn_Associer_LN.Enabled = false;
                    }
                }
                else
                {
                    btn_Associer_LN.Visible = false;
                    grp_Client.Visible = true;
                    rad_Client.Text = _oLocal.GetText(0, "_#0147", "Se connecter au Serveur de Licences", new string[] { }) + " :";

                    //=== Client précoché.
                    if (rad_Client.Checked)
                    {
                        // In VLS client mode the server box is enabled and the local licence
                        // controls are locked.
                        grp_Client.Enabled = true;
                        grp_MonoPoste.Enabled = false;
                        lvw_Licences.Enabled = false;
                        btn_Nouvelle_CA.Enabled = false;
                    }
                    else
                    {
                        grp_Client.Enabled = false;
                        grp_MonoPoste.Enabled = true;
                        lvw_Licences.Enabled = true;
                        btn_Nouvelle_CA.Enabled = _oLicenceManager.Ecriture_Fichier_CA_possible && _oLicenceManager.ClePoste.Valide;
                    }
                    // With the box unchecked, the port is forced back to the default and cannot be
                    // edited.
                    if (chk_num_port_Serveur.CheckState == CheckState.Unchecked)
                    {
                        txt_Num_Port_Serveur.Enabled = false;
                        txt_Num_Port_Serveur.BackColor = System.Drawing.SystemColors.ActiveBorder;
                        txt_Num_Port_Serveur.Text = _oLicenceManager.Num_Port_Defaut;
                    }
                    else
                    {
                        txt_Num_Port_Serveur.Enabled = true;
                        txt_Num_Port_Serveur.BackColor = Color.White;
                        // With the box checked, focus goes to the port field, ready for input.
                        txt_Num_Port_Serveur.Focus();
                    }
                }
            }

            // CP validity decides which of the copy and recalculate buttons is shown and how the
            // five key labels are coloured.
            if (_oLicenceManager.ClePoste.Valide)
            {
                //=== La CP est valide.
                btn_CopierCP.Visible = true;
                btn_RecalculerCP.Visible = false;
                lbl_cp0.BackColor = System.Drawing.SystemColors.Control;
                lbl_cp1.BackColor = System.Drawing.SystemColors.Control;
                lbl_cp2.BackColor = System.Drawing.SystemColors.Control;
                lbl_cp3.BackColor = System.Drawing.SystemColors.Control;
                lbl_cp4.BackColor = System.Drawing.SystemColors.Control;
            }
            else
            {
                //=== La CP n'est pas valide.
                btn_CopierCP.Visible = false;
                btn_RecalculerCP.Visible = true;
                // Recalculation is offered but disabled when the CP file cannot be written.
                btn_RecalculerCP.Enabled = _oLicenceManager.ClePoste.Ecriture_Fichier_CP_possible;
                lbl_cp0.BackColor = Color.LightSalmon;
                lbl_cp1.BackColor = Color.LightSalmon;
                lbl_cp2.BackColor = Color.LightSalmon;
                lbl_cp3.BackColor = Color.LightSalmon;
                lbl_cp4.BackColor = Color.LightSalmon;
            }
        }

        private void Formulaire_Agencer_Test_Connexion()
        {
            // Close is blocked only in VLS client mode; SLN mode and local mode always allow it.
            if (_oLicenceManager.SLN_Actif)
            {
                btn_Fermer.Enabled = true;
            }
            else
            {
                if (rad_Client.Checked)
                {
                    // Close stays disabled while the fields differ from the last tested or loaded
                    // values. For example, with "SRV1"/"11000" stored and "SRV2" typed, Close
                    // returns only after a successful test.
                    if ((_Test_NomServeur ?? "") != (txt_Ident_Serveur.Text ?? "") || (_Test_NumPortServeur ?? "") != (txt_Num_Port_Serveur.Text ?? ""))
                    {
                        btn_Fermer.Enabled = false;
                    }
                    else
                    {
                        btn_Fermer.Enabled = true;
                    }
                }
                else
                {
                    btn_Fermer.Enabled = true;
                }
            }
        }

        private void CP_Charger()
        {
            // UBound of 4 means exactly five dash-separated parts, for example
            // "AAAA-BBBB-CCCC-DDDD-EEEE"; any other shape, including an empty key, blanks all five
            // labels.
            string[] oTab = _oLicenceManager.ClePoste.CP.Split('-');
            if (Information.UBound(oTab, 1) == 4)
            {
                lbl_cp0.Text = oTab[0];
                lbl_cp1.Text = oTab[1];
                lbl_cp2.Text = oTab[2];
                lbl_cp3.Text = oTab[3];
                lbl_cp4.Text = oTab[4];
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

        private void Licence_Charger_Unique()
        {
            //=== Afficher en non modifiable le contenu de lbl_Description/lbl_Statut.
            grp_MonoPoste.Visible = true;
            lvw_Licences.Visible = false;

            //=== Renseigner les champs en fonction du paramétrage.
            if (_oLicenceManager.LicenceActive is null)
            {
                // With no active licence the labels are cleared and the detail button is hidden,
                // so btn_Licence_Click cannot open an empty licence.
                lbl_Description.Text = "";
                lbl_Statut.Text = "";
                btn_Detail_Licence.Visible = false;
            }
            else
            {
                lbl_Description.Text = _oLicenceManager.LicenceActive.Description;
                lbl_Statut.Text = _oLicenceManager.LicenceActive.Texte_Statut;
                btn_Detail_Licence.Visible = true;
            }
        }

        private void Licence_Charger_Liste()
        {
            ListViewItem oLigne;

            //=== Afficher la liste des licences à la place de lbl_Description/lbl_Statut.
            grp_MonoPoste.Visible = false;
            lvw_Licences.Visible = true;

            //=== Formater la ListView.
            lvw_Licences.Items.Clear();
            // Columns are cleared along with the items because this method runs again after the
            // sub-forms close.
            lvw_Licences.Columns.Clear();
            lvw_Licences.Columns.Add(_oLocal.GetText(0, "_#0202", "Env", new string[] { }), 35);
            lvw_Licences.Columns.Add(_oLocal.GetText(0, "_#0091", "Description", new string[] { }), 245);
            lvw_Licences.Columns.Add(_oLocal.GetText(0, "_#0203", "Validité", new string[] { }), 190);

            //=== Assurer le tri par CRCE grâce à un Tri de dictionnaire en amont de mise à jour de lvw_Licences.
            var SortedList = new SortedList<string, ListViewItem>();

            // Rows are first collected into a SortedList keyed by licence key; a repeated
            // Cle_Licence would make SortedList.Add throw.
            foreach (dsLicences.lic_licenceRow dr in _oLicenceManager.dsLicences.lic_licence.Rows)
            {
                oLigne = new ListViewItem(dr.CRCE);
                oLigne.SubItems.Add(dr.Description);
                oLigne.SubItems.Add(dr.Texte_Statut);
                // The Tag carries the licence key that the double-click handler looks up in
                // DicLicences.
                oLigne.Tag = dr.Cle_Licence;

                SortedList.Add(dr.Cle_Licence, oLigne);
            }

            // ListView sorting is switched off so the order taken from the SortedList is kept.
            lvw_Licences.Sorting = SortOrder.None;

            foreach (var lsvItem in SortedList.Values)
            {
                oLigne = lsvItem;
                lvw_Licences.Items.Add(oLigne);
            }
        }

        private void Formulaire_Ouvrir_Fenetre_Licence(ClaLicence p_oLicence)
        {
            // The manager is passed by reference as its root type and cast back afterwards,
            // because the sub-form may replace the object.
            ClaLicenceManagerRoot oLicenceManager = (ClaLicenceManagerRoot)_oLicenceManager;
            frmLicence frmLicence = new frmLicence(ref oLicenceManager, ref p_oLicence, _Texte_Application, true);
            _oLicenceManager = (claLicenceManager)oLicenceManager;

            frmLicence.ShowDialog(this);
            frmLicence.Dispose();

            // A modified licence closes this form; otherwise the list or the labels are reloaded
            // to show any change to status or description.
            if (_oLicenceManager.LicenceModifiee)
            {
                Close();
            }
            else
            {
                if (_oLicenceManager.LIC_AvecCRCE)
                {
                    Licence_Charger_Liste();
                }
                else
                {
                    Licence_Charger_Unique();
                }
            }
        }

        private void Formulaire_Creer_CA()
        {
            ClaLicenceManagerRoot oLicenceManager = (ClaLicenceManagerRoot)_oLicenceManager;
            // Both null arguments open the form for a new activation key rather than an existing
            // one.
            frmCleActivation frmCleActivation = new frmCleActivation(ref oLicenceManager, null, null, _Texte_Application, true);
            _oLicenceManager = (claLicenceManager)oLicenceManager;

            frmCleActivation.Formulaire_Configurer();
            frmCleActivation.ShowDialog(this);
            frmCleActivation.Dispose();

            // The same close-or-reload rule as Formulaire_Ouvrir_Fenetre_Licence.
            if (_oLicenceManager.LicenceModifiee)
            {
                Close();
            }   // Si la licence a été modifiée, on quitte le formulaire.
            else
            {
                if (_oLicenceManager.LIC_AvecCRCE)
                {
                    Licence_Charger_Liste();
                }
                else
                {
                    Licence_Charger_Unique();
                }
            }
        }

        /// <summary>
        /// Returns true when nothing needs saving or the write succeeded. On a failed write it
        /// returns false after restoring the manager's previous values, setting the error flag and
        /// showing the error.
        /// </summary>
        private bool Formulaire_Maj_Fichier_Licences()
        {
            bool Maj_demandee = false;

            // In SLN mode only a change of radio button triggers a write.
            if (_oLicenceManager.SLN_Actif)
            {
                //=== SLN.
                if (rad_Client.Checked && !_oLicenceManager.SLN_Client)
                {
                    Maj_demandee = true;
                }
                else if (rad_MonoPoste.Checked && _oLicenceManager.SLN_Client)
                {
                    Maj_demandee = true;
                }
                if (Maj_demandee)
                {
                    bool SLN_Client_Avant = false;
                    SLN_Client_Avant = _oLicenceManager.SLN_Client;
                    // The new mode is set on the manager before writing, because
                    // Ecrire_Fichier_Licence writes from the manager's values.
                    _oLicenceManager.SLN_Client = rad_Client.Checked;

                    try
                    {
                        _oLicenceManager.Ecrire_Fichier_Licence();
                        // LicenceModifiee tells the caller, and any owner that checks it, that the
                        // licence file changed.
                        _oLicenceManager.LicenceModifiee = true;
                    }
                    catch (Exception ex)
                    {
                        //=== Rétablir les informations avant tentative d'écriture.
                        _oLicenceManager.SLN_Client = SLN_Client_Avant;

                        _Erreur_enregistrement_detectee = true;
                        Interaction.MsgBox(_oLocal.GetText(0, "_#0269", "L'enregistrement du fichier contenant votre licence a échoué : ", new string[] { }) + "\r\n" + ex.Message + "\r\n" + _oLocal.GetText(0, "_#0155", "il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur.", new string[] { }), Microsoft.VisualBasic.MsgBoxStyle.Critical, Text);
                        return false;
                    }
                }
            }
            else
            {
                //=== VLS.
                if (rad_Client.Checked && !_oLicenceManager.VLS_Client)
                {
                    Maj_demandee = true;
                }
                else if (rad_MonoPoste.Checked && _oLicenceManager.VLS_Client)
                {
                    Maj_demandee = true;
                }
                else if (rad_Client.Checked)
                {
                    if ((txt_Ident_Serveur.Text ?? "") != (_oLicenceManager.VLS_NomServeur ?? ""))
                    {
                        Maj_demandee = true;
                    }
                    else if ((txt_Num_Port_Serveur.Text ?? "") != (_oLicenceManager.VLS_NumPortServeur ?? ""))
                    {
                        Maj_demandee = true;
                    }
                }
                if (Maj_demandee)
                {
                    bool VLS_Client_Avant = false;
                    string VLS_NomServeur_Avant = null;
                    string VLS_NumPortServeur_Avant = null;
                    // All three VLS values are saved before being overwritten so that all of them
                    // can be rolled back together.
                    VLS_Client_Avant = _oLicenceManager.VLS_Client;
                    VLS_NomServeur_Avant = _oLicenceManager.VLS_NomServeur;
                    VLS_NumPortServeur_Avant = _oLicenceManager.VLS_NumPortServeur;
                    _oLicenceManager.VLS_Client = rad_Client.Checked;
                    // The text fields are copied even in local mode, so the server settings are
                    // written along with the mode.
                    _oLicenceManager.VLS_NomServeur = txt_Ident_Serveur.Text;
                    _oLicenceManager.VLS_NumPortServeur = txt_Num_Port_Serveur.Text;

                    try
                    {
                        _oLicenceManager.Ecrire_Fichier_Licence();
                        _oLicenceManager.LicenceModifiee = true;
                    }
                    catch (Exception ex)
                    {
                        //=== Rétablir les informations avant tentative d'écriture.
                        _oLicenceManager.VLS_Client = VLS_Client_Avant;
                        _oLicenceManager.VLS_NomServeur = VLS_NomServeur_Avant;
                        _oLicenceManager.VLS_NumPortServeur = VLS_NumPortServeur_Avant;

                        _Erreur_enregistrement_detectee = true;
                        Interaction.MsgBox(_oLocal.GetText(0, "_#0269", "L'enregistrement du fichier contenant votre licence a échoué : ", new string[] { }) + "\r\n" + ex.Message + "\r\n" + _oLocal.GetText(0, "_#0155", "il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur.", new string[] { }), Microsoft.VisualBasic.MsgBoxStyle.Critical, Text);
                        // Returning false makes FormClosing cancel the close.
                        return false;
                    }
                }
            }
            return true;
        }

        private void Client_Test_Connexion()
        {
            //=== Vérifier les paramétrages NomServeur/IP
            if (string.IsNullOrEmpty(txt_Ident_Serveur.Text) || string.IsNullOrEmpty(txt_Num_Port_Serveur.Text))
            {
                // Empty fields stop the test before any connection attempt, with the message shown
                // in the status area.
                lbl_Retour.Text = _oLocal.GetText(0, "_#0068", "Vous devez saisir un identifiant de Serveur et un numéro de port avant de pouvoir tester la connexion et valider votre licence.", new string[] { });
                return;
            }

            Cursor.Current = Cursors.WaitCursor;

            //=== Tester la connexion serveur.
            btn_test_conn.Enabled = false;
            var oClientVLS = new claClientVLS(_oLocal, 0, 0, "0000");
            // The port text is converted to an integer for the test; a failed connection changes
            // only the message.
            if (!oClientVLS.Tester_Connexion(txt_Ident_Serveur.Text, Conversions.ToInteger(txt_Num_Port_Serveur.Text)))
            {
                lbl_Retour.Text = _Texte_Serveur_repond_pas;
            }
            else
            {
                lbl_Retour.Text = _Texte_TEST_OK;
                // Success enables Close and makes these values the new reference, so
                // Formulaire_Agencer_Test_Connexion keeps Close enabled.
                btn_Fermer.Enabled = true;
                _Test_NomServeur = txt_Ident_Serveur.Text;
                _Test_NumPortServeur = txt_Num_Port_Serveur.Text;
            }

            Cursor.Current = Cursors.Default;
            btn_test_conn.Enabled = true;
        }

        private void lvw_Licences_DoubleClick(object sender, EventArgs e)
        {
            // Nothing happens without a selection, or when the stored key is missing from
            // DicLicences.
            if (lvw_Licences.SelectedItems.Count > 0)
            {
                string Cle_Licence = Conversions.ToString(lvw_Licences.SelectedItems[0].Tag);
                if (_oLicenceManager.DicLicences.ContainsKey(Cle_Licence))
                {
                    Formulaire_Ouvrir_Fenetre_Licence(_oLicenceManager.DicLicences[Cle_Licence]);
                }
            }
        }

        private void lvw_Licences_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                // Enter on the list acts like a double-click and opens the selected licence.
                lvw_Licences_DoubleClick(sender, e);
            }
        }

        private void PrintDocument1_PrintPage(object sender, PrintPageEventArgs e)
        {
            // Builds the whole page as one string; %1 is replaced by today's short date followed
            // by two line breaks.
            string texteCP = _oLocal.GetText(0, "_#0006", "SOCIETE EXEMPLE  -  CLE POSTE  -  Le %1", new string[] { DateTime.Today.ToShortDateString() + "\r\n\r\n" });
            texteCP += _oLocal.GetText(0, "_#0007", "Numéro de FAX      : 01 23 45 67 89", new string[] { }) + "\r\n\r\n";
            texteCP += _oLocal.GetText(0, "_#0008", "Nom utilisateur Poste : %1", new string[] { Environment.UserName }) + "\r\n";
            texteCP += _oLocal.GetText(0, "_#0009", "Application        : %1", new string[] { _oLicenceManager.Nom_Produit }) + " " + _oLicenceManager.Nom_Version + "\r\n\r\n";
            texteCP += _oLocal.GetText(0, "_#0237", "Licence               : %1", new string[] { _oLicenceManager.Texte_Statut }) + "\r\n";
            texteCP += _oLocal.GetText(0, "_#0011", "Statut             : %1", new string[] { _oLicenceManager.Message_Erreur }) + "\r\n\r\n";

            //=== Client/tablette/terminal.
            if (_oLicenceManager.VLS_Client)
            {
                texteCP += _oLocal.GetText(0, "_#0204", "Serveur Licences      : %1", new string[] { _oLicenceManager.VLS_NomServeur }) + "\r\n";
                texteCP += _oLocal.GetText(0, "_#0205", "Numéro de port        : %1", new string[] { _oLicenceManager.VLS_NumPortServeur }) + "\r\n";
            }
            else if (!_oLicenceManager.SLN_Client)
            {
                texteCP += _oLocal.GetText(0, "_#0010", "Clés d'Activation     :", new string[] { }) + "\r\n";
                foreach (ListViewItem item in lvw_Licences.Items)
                {
                    texteCP += item.Text + "     ";
                    if (item.SubItems.Count > 0)
                    {
                        // SubItems[0] holds the item text already printed, so the loop starts at
                        // index 1 to print description and validity.
                        for (int i = 1, loopTo = item.SubItems.Count - 1; i <= loopTo; i++)
                            texteCP += item.SubItems[i].Text + " ";
                    }
                    texteCP += "\r\n";
                }
            }
            texteCP += "\r\n\r\n";

            texteCP += _oLocal.GetText(0, "_#0013", "CLE POSTE             : %1", new string[] { _oLicenceManager.ClePoste.CP }) + "\r\n";

            // Drawn in one call at (50, 50) in bold 9-point type, using the font family of the
            // station key labels.
            e.Graphics.DrawString(texteCP, new Font(lbl_cp0.Font.Name, 9.0f, FontStyle.Bold), Brushes.Black, 50.0f, 50.0f);
        }
    }
}
