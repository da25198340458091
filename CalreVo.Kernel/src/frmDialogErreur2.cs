        /*
         * Shows the first notice of an unhandled software error: an icon, a localised message that
         * names the application and says it will now close, a Details button and a Quit button.
         * Formulaire_Configurer stores the application name and exception and builds the message.
         * Details then opens frmDetailErreur2 modally with those same values. Quit and Escape set
         * DialogResult to Abort, and with the control box off the title bar offers no close
         * button.
         */
        using System;
        using System.ComponentModel;
        using System.Diagnostics;
        using System.Drawing;
        using Microsoft.VisualBasic;
        using Microsoft.VisualBasic.CompilerServices;
        using System.Windows.Forms;
        using CalreVo.Kernel;

        namespace CalreVo.Kernel
        {

          [DesignerGenerated()]
          public class frmDialogErreur2 : Form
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
              var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmDialogErreur2));
              this.PictureBox1 = new System.Windows.Forms.PictureBox();
              this.lbl_Message = new System.Windows.Forms.Label();
              this.btn_Abort = new System.Windows.Forms.Button();
              this.btn_Abort.Click += new System.EventHandler(this.btn_Abort_Click);
              this.btn_Details = new System.Windows.Forms.Button();
              this.btn_Details.Click += new System.EventHandler(this.btn_Details_Click);
              ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
              this.SuspendLayout();
              // 
              // PictureBox1
              // 
              this.PictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
              this.PictureBox1.Location = new System.Drawing.Point(22, 12);
              this.PictureBox1.Name = "PictureBox1";
              this.PictureBox1.Size = new System.Drawing.Size(40, 40);
              this.PictureBox1.TabIndex = 1;
              this.PictureBox1.TabStop = false;
              // 
              // lbl_Message
              // 
              this.lbl_Message.Location = new System.Drawing.Point(81, 16);
              this.lbl_Message.Name = "lbl_Message";
              this.lbl_Message.Size = new System.Drawing.Size(293, 71);
              this.lbl_Message.TabIndex = 2;
              this.lbl_Message.Text = "---";
              // 
              // btn_Abort
              // 
              this.btn_Abort.FlatStyle = System.Windows.Forms.FlatStyle.System;
              this.btn_Abort.Location = new System.Drawing.Point(234, 90);
              this.btn_Abort.Name = "btn_Abort";
              this.btn_Abort.Size = new System.Drawing.Size(133, 24);
              this.btn_Abort.TabIndex = 4;
              this.btn_Abort.Text = "Quitter";
              // 
              // btn_Details
              // 
              this.btn_Details.FlatStyle = System.Windows.Forms.FlatStyle.System;
              this.btn_Details.Location = new System.Drawing.Point(12, 90);
              this.btn_Details.Name = "btn_Details";
              this.btn_Details.Size = new System.Drawing.Size(133, 24);
              this.btn_Details.TabIndex = 3;
              this.btn_Details.Text = "Détails ...";
              // 
              // frmDialogErreur2
              // 
              this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
              this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
              this.ClientSize = new System.Drawing.Size(379, 126);
              this.ControlBox = false;
              this.Controls.Add(this.btn_Abort);
              this.Controls.Add(this.btn_Details);
              this.Controls.Add(this.lbl_Message);
              this.Controls.Add(this.PictureBox1);
              this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
              this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
              this.KeyPreview = true;
              this.Name = "frmDialogErreur2";
              this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
              this.Text = "frmDialogErreur2";
              ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
              this.ResumeLayout(false);
            }

            internal System.Windows.Forms.PictureBox PictureBox1;
            internal System.Windows.Forms.Label lbl_Message;
            internal System.Windows.Forms.Button btn_Abort;
            internal System.Windows.Forms.Button btn_Details;
            /// <summary>
            /// Created in Formulaire_Initialiser before any text is localised.
            /// Formulaire_Configurer also relies on it, so it can only run after construction.
            /// </summary>
            private ClaLocalisation _oLocal;

            private string _AppName = "";
            /// <summary>
            /// Kept only to be handed to the detail form; the message shown here never displays the
            /// exception.
            /// </summary>
            private Exception _Exception;

            public frmDialogErreur2() : base()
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
              this.btn_Abort.Focus();
            }

            private void Formulaire_Localiser()
            {
              this.Text = _oLocal.GetText(0, "_#0245", "Anomalie logicielle rencontrée");
              this.btn_Details.Text = _oLocal.GetText(0, "_#0243", "Détail de l'anomalie");
              this.btn_Abort.Text = _oLocal.GetText(0, "_#0167", "Quitter");
            }

            // Point d'accueil pour le code de configuration du formulaire

            public void Formulaire_Configurer(string p_AppName, Exception p_Exception)
            {
              _AppName = p_AppName;
              _Exception = p_Exception;
              // The application name is passed as the argument for %1 in the first and third
              // texts, and the three texts are joined by CRLF into one label.
              lbl_Message.Text = _oLocal.GetText(0, "_#0246", "%1 a rencontré une anomalie logicielle.", new[] { _AppName });
              lbl_Message.Text += "\r\n" + _oLocal.GetText(0, "_#0247", "L'application va maintenant se terminer.");
              lbl_Message.Text += "\r\n" + _oLocal.GetText(0, "_#0248", "Merci de contacter le support %1.", new[] { _AppName });
            }

            private void btn_Abort_Click(object sender, EventArgs e)
            {
              // Gives the same result as Escape in OnKeyDown, so the caller sees Abort either way.
              this.DialogResult = DialogResult.Abort;
            }

            protected override void OnKeyDown(KeyEventArgs e)
            {
              if (e.KeyCode == Keys.Escape)
              {
                this.DialogResult = DialogResult.Abort;
              }
            }

            private void btn_Details_Click(object sender, EventArgs e)
            {
              var f_Detail_Erreur = new frmDetailErreur2();

              // No version is passed, so the detail report is built with an empty version.
              f_Detail_Erreur.Formulaire_Configurer(_AppName, _Exception);
              f_Detail_Erreur.ShowDialog();
              // Disposed as soon as it closes, because ShowDialog does not dispose the form it
              // shows.
              f_Detail_Erreur.Dispose();
            }
          }
        }
