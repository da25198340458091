using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    [DesignerGenerated()]
    public partial class frmErreurSimple : Form
    {

        // Form remplace la méthode Dispose pour nettoyer la liste des composants.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components is object)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // Requis par le Concepteur Windows Form
        private IContainer components;

        // REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
        // Elle peut être modifiée en utilisant le Concepteur Windows Form.  
        // Ne la modifiez pas en utilisant l'éditeur de code.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmErreurSimple));
            PictureBox1 = new PictureBox();
            lbl_Message = new Label();
            btn_Details = new Button();
            btn_Details.Click += new EventHandler(btn_Details_Click);
            btn_ok = new Button();
            btn_ok.Click += new EventHandler(btn_ok_Click);
            lbl_details = new TextBox();
            lbl_Code_Erreur = new Label();
            ((ISupportInitialize)(PictureBox1)).BeginInit();
            SuspendLayout();
            // 
            // PictureBox1
            // 
            PictureBox1.Image = (Image)(resources.GetObject("PictureBox1.Image"));
            PictureBox1.Location = new Point(34, 22);
            PictureBox1.Name = "PictureBox1";
            PictureBox1.Size = new Size(51, 56);
            PictureBox1.TabIndex = 1;
            PictureBox1.TabStop = false;
            // 
            // lbl_Message
            // 
            lbl_Message.Location = new Point(111, 22);
            lbl_Message.Name = "lbl_Message";
            lbl_Message.Size = new Size(349, 56);
            lbl_Message.TabIndex = 1;
            lbl_Message.Text = "XXX";
            // 
            // btn_Details
            // 
            btn_Details.Anchor = AnchorStyles.Top | AnchorStyles.Left;
            btn_Details.FlatStyle = FlatStyle.System;
            btn_Details.Location = new Point(304, 91);
            btn_Details.Name = "btn_Details";
            btn_Details.Size = new Size(75, 24);
            btn_Details.TabIndex = 0;
            btn_Details.Text = "Détails ...";
            // 
            // btn_ok
            // 
            btn_ok.Anchor = AnchorStyles.Top | AnchorStyles.Left;
            btn_ok.Location = new Point(385, 91);
            btn_ok.Name = "btn_ok";
            btn_ok.Size = new Size(75, 23);
            btn_ok.TabIndex = 3;
            btn_ok.Text = "Fermer";
            btn_ok.UseVisualStyleBackColor = true;
            // 
            // lbl_details
            // 
            lbl_details.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lbl_details.Location = new Point(77, 132);
            lbl_details.Multiline = true;
            lbl_details.Name = "lbl_details";
            lbl_details.ReadOnly = true;
            lbl_details.ScrollBars = ScrollBars.Vertical;
            lbl_details.Size = new Size(383, 248);
            lbl_details.TabIndex = 4;
            lbl_details.Text = "---";
            lbl_details.Visible = false;
            // 
            // lbl_Code_Erreur
            // 
            lbl_Code_Erreur.AutoSize = true;
            lbl_Code_Erreur.BackColor = SystemColors.Control;
            lbl_Code_Erreur.BorderStyle = BorderStyle.Fixed3D;
            lbl_Code_Erreur.Font = new Font("Courier New", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
            lbl_Code_Erreur.ForeColor = Color.Black;
            lbl_Code_Erreur.Location = new Point(14, 81);
            lbl_Code_Erreur.Name = "lbl_Code_Erreur";
            lbl_Code_Erreur.Padding = new Padding(3, 0, 3, 0);
            lbl_Code_Erreur.Size = new Size(88, 18);
            lbl_Code_Erreur.TabIndex = 5;
            lbl_Code_Erreur.Text = "XXXX-XXXX";
            lbl_Code_Erreur.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // frmErreurSimple
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            ClientSize = new Size(472, 126);
            Controls.Add(lbl_Code_Erreur);
            Controls.Add(btn_Details);
            Controls.Add(btn_ok);
            Controls.Add(lbl_details);
            Controls.Add(lbl_Message);
            Controls.Add(PictureBox1);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmErreurSimple";
            ShowIcon = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = "frmErreurSimple";
            ((ISupportInitialize)(PictureBox1)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal PictureBox PictureBox1;
        internal Label lbl_Message;
        internal Button btn_Details;
        internal Button btn_ok;
        internal TextBox lbl_details;
        internal Label lbl_Code_Erreur;
    }
}
