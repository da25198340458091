        /*
         * Shows the full report of a runtime error in a read-only, non-wrapping text box whose
         * contents the user can copy. The constructor localises the title and button captions
         * through ClaLocalisation. Formulaire_Configurer stores the application name, version and
         * exception and asks claEnvInfos to build the report text; until it is called, the text
         * box shows the designer placeholder. The close button and Escape both set DialogResult to
         * Abort, which ends a form shown with ShowDialog.
         */
        using System;
        using System.ComponentModel;
        using System.Diagnostics;
        using System.Drawing;
        using Microsoft.VisualBasic;
        using Microsoft.VisualBasic.CompilerServices;
        using System.Windows.Forms;
        using CalreVo.Kernel;

        // -------------------------------------------------------------------------------------------------------------------------------
        // formulaire pour affichage des anomalies d'exécution
        // -------------------------------------------------------------------------------------------------------------------------------

        namespace CalreVo.Kernel
        {

          [DesignerGenerated()]
          public class frmDetailErreur2 : Form
          {

            // Form remplace la méthode Dispose pour nettoyer la liste des composants.
            [DebuggerNonUserCode()]
            protected override void Dispose(bool disposing)
            {
              try
              {
                if (disposing && components != null)
                  components.Dispose();
              }
              finally
              {
                base.Dispose(disposing);
              }
            }

            // Requise par le Concepteur Windows Form
            private System.ComponentModel.IContainer components;

            // REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
            // Elle peut être modifiée en utilisant le Concepteur Windows Form.  
            // Ne la modifiez pas en utilisant l'éditeur de code.
            [DebuggerStepThrough()]
            private void InitializeComponent()
            {
              var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmDetailErreur2));
              this.Pan_bas = new System.Windows.Forms.Panel();
              this.btn_Fermer = new System.Windows.Forms.Button();
              this.btn_Fermer.Click += new System.EventHandler(this.btn_Abort_Click);
              this.btn_Copier = new System.Windows.Forms.Button();
              this.btn_Copier.Click += new System.EventHandler(this.btn_Copier_Click);
              this.txt_Infos = new System.Windows.Forms.TextBox();
              this.Pan_bas.SuspendLayout();
              this.SuspendLayout();
              // 
              // Pan_bas
              // 
              this.Pan_bas.Controls.Add(this.btn_Fermer);
              this.Pan_bas.Controls.Add(this.btn_Copier);
              this.Pan_bas.Dock = System.Windows.Forms.DockStyle.Bottom;
              this.Pan_bas.Location = new System.Drawing.Point(0, 238);
              this.Pan_bas.Name = "Pan_bas";
              this.Pan_bas.Size = new System.Drawing.Size(426, 40);
              this.Pan_bas.TabIndex = 17;
              // 
              // btn_Fermer
              // 
              this.btn_Fermer.DialogResult = System.Windows.Forms.DialogResult.Cancel;
              this.btn_Fermer.FlatStyle = System.Windows.Forms.FlatStyle.System;
              this.btn_Fermer.ImeMode = System.Windows.Forms.ImeMode.NoControl;
              this.btn_Fermer.Location = new System.Drawing.Point(317, 9);
              this.btn_Fermer.Name = "btn_Fermer";
              this.btn_Fermer.Size = new System.Drawing.Size(96, 24);
              this.btn_Fermer.TabIndex = 13;
              this.btn_Fermer.Text = "Fermer";
              // 
              // btn_Copier
              // 
              this.btn_Copier.FlatStyle = System.Windows.Forms.FlatStyle.System;
              this.btn_Copier.ImeMode = System.Windows.Forms.ImeMode.NoControl;
              this.btn_Copier.Location = new System.Drawing.Point(9, 9);
              this.btn_Copier.Name = "btn_Copier";
              this.btn_Copier.Size = new System.Drawing.Size(162, 24);
              this.btn_Copier.TabIndex = 14;
              this.btn_Copier.Text = "Copier le texte de l'anomalie";
              // 
              // txt_Infos
              // 
              this.txt_Infos.BackColor = System.Drawing.Color.White;
              this.txt_Infos.Dock = System.Windows.Forms.DockStyle.Fill;
              this.txt_Infos.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f);
              this.txt_Infos.Location = new System.Drawing.Point(0, 0);
              this.txt_Infos.Multiline = true;
              this.txt_Infos.Name = "txt_Infos";
              this.txt_Infos.ReadOnly = true;
              this.txt_Infos.ScrollBars = System.Windows.Forms.ScrollBars.Both;
              this.txt_Infos.Size = new System.Drawing.Size(426, 238);
              this.txt_Infos.TabIndex = 16;
              this.txt_Infos.TabStop = false;
              this.txt_Infos.Text = "Lis_Infos";
              this.txt_Infos.WordWrap = false;
              // 
              // frmDetailErreur2
              // 
              this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
              this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
              this.ClientSize = new System.Drawing.Size(426, 278);
              this.Controls.Add(this.txt_Infos);
              this.Controls.Add(this.Pan_bas);
              this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
              this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
              this.KeyPreview = true;
              this.Name = "frmDetailErreur2";
              this.ShowInTaskbar = false;
              this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
              this.Pan_bas.ResumeLayout(false);
              this.ResumeLayout(false);
              this.PerformLayout();
            }

            internal System.Windows.Forms.Panel Pan_bas;
            internal System.Windows.Forms.Button btn_Fermer;
            internal System.Windows.Forms.Button btn_Copier;
            internal System.Windows.Forms.TextBox txt_Infos;
            /// <summary>
            /// Created in Formulaire_Initialiser, so it exists before any caption is localised.
            /// </summary>
            private ClaLocalisation _oLocal;

            private string _AppName = "";
            private string _Version = "";
            private Exception _Exception;

            public frmDetailErreur2() : base()
            {

              // Cet appel est requis par le Concepteur Windows Form.
              InitializeComponent();

              // Ajoutez une initialisation quelconque après l'appel InitializeComponent()
              Formulaire_Initialiser();
            }

            private void Formulaire_Initialiser()
            {

              // instancier l'objet de localisation
              _oLocal = new ClaLocalisation("calrevo.kernel.vskernel10");

              // Localiser les libellés avec la langue utilisateur
              Formulaire_Localiser();

              // donner le focus pour que les "Touches" fonctionnent dès l'ouverture du formulaire
              this.btn_Fermer.Focus();
            }

            private void Formulaire_Localiser()
            {

              // libellés boutons
              this.Text = _oLocal.GetText(0, "_#0243", "Détail de l'anomalie");
              // Each caption is looked up by key, with the French text given alongside it in the
              // call.
              this.btn_Copier.Text = _oLocal.GetText(0, "_#0244", "Copier le texte de l'anomalie");
              this.btn_Fermer.Text = _oLocal.GetText(0, "_#0005", "Fermer");
            }

            // Point d'accueil pour le code de configuration du formulaire

            public void Formulaire_Configurer(string p_AppName, Exception p_Exception)
            {
              // With no version given, an empty string is passed on.
              Formulaire_Configurer(p_AppName, "", p_Exception);
            }

            public void Formulaire_Configurer(string p_AppName, string p_Version, Exception p_Exception)
            {
              var Infos = new claEnvInfos();

              _AppName = p_AppName;
              _Version = p_Version;
              _Exception = p_Exception;
              // The report is built once, here; later changes to the stored fields do not refresh
              // txt_Infos.
              Infos.Construire_Infos_Erreur(_AppName, _Version, _Exception, "");
              txt_Infos.Text = Infos.InfosText;
            }

            private void btn_Abort_Click(object sender, EventArgs e)
            {
              // Sets the same result that the Escape key gives in OnKeyDown.
              this.DialogResult = DialogResult.Abort;
            }

            /// <summary>
            /// KeyPreview is on, so this override sees Escape even while a child control has focus.
            /// base.OnKeyDown is not called, so KeyDown handlers attached to the form are not
            /// raised.
            /// </summary>
            protected override void OnKeyDown(KeyEventArgs e)
            {
              if (e.KeyCode == Keys.Escape)
              {
                this.DialogResult = DialogResult.Abort;
              }
            }

            private void btn_Copier_Click(object sender, EventArgs e)
            {
              try
              {
                // Any clipboard failure is swallowed, so a failed copy shows no message.
                Clipboard.SetDataObject(txt_Infos.Text);
              }
              catch
              {
              }
            }
          }
        }
