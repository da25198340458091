using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    [DesignerGenerated()]
    public partial class frmErreur : Form
    {

        // Form remplace la méthode Dispose pour nettoyer la liste des composants.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Requis par le Concepteur Windows Form
        private IContainer components;

        // REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
        // Elle peut être modifiée en utilisant le Concepteur Windows Form.  
        // Ne la modifiez pas en utilisant l'éditeur de code.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmErreur));
            PictureBox1 = new PictureBox();
            box_Message = new GroupBox();
            lbl_Message = new Label();
            btn_Details = new Button();
            btn_Details.Click += new EventHandler(btn_Details_Click);
            box_Declaration = new GroupBox();
            txt_Description = new TextBox();
            lbl_Declaration = new Label();
            btn_Envoyer = new Button();
            btn_Envoyer.Click += new EventHandler(btn_Envoyer_Click);
            btn_Abort = new Button();
            btn_Abort.Click += new EventHandler(btn_Abort_Click);
            btn_OK = new Button();
            ((ISupportInitialize)(PictureBox1)).BeginInit();
            box_Message.SuspendLayout();
            box_Declaration.SuspendLayout();
            SuspendLayout();
            // 
            // PictureBox1
            // 
            PictureBox1.Image = (Image)(resources.GetObject("PictureBox1.Image"));
            PictureBox1.Location = new Point(16, 48);
            PictureBox1.Name = "PictureBox1";
            PictureBox1.Size = new Size(56, 56);
            PictureBox1.TabIndex = 0;
            PictureBox1.TabStop = false;
            // 
            // box_Message
            // 
            box_Message.Controls.Add(lbl_Message);
            box_Message.Controls.Add(btn_Details);
            box_Message.FlatStyle = FlatStyle.System;
            box_Message.Location = new Point(80, 8);
            box_Message.Name = "box_Message";
            box_Message.Size = new Size(504, 112);
            box_Message.TabIndex = 0;
            box_Message.TabStop = false;
            box_Message.Text = "Erreur logicielle";
            // 
            // lbl_Message
            // 
            lbl_Message.Location = new Point(16, 24);
            lbl_Message.Name = "lbl_Message";
            lbl_Message.Size = new Size(480, 48);
            lbl_Message.TabIndex = 0;
            lbl_Message.Text = "---";
            // 
            // btn_Details
            // 
            btn_Details.FlatStyle = FlatStyle.System;
            btn_Details.Location = new Point(336, 80);
            btn_Details.Name = "btn_Details";
            btn_Details.Size = new Size(160, 24);
            btn_Details.TabIndex = 1;
            btn_Details.Text = "Détails ...";
            // 
            // box_Declaration
            // 
            box_Declaration.Controls.Add(txt_Description);
            box_Declaration.Controls.Add(lbl_Declaration);
            box_Declaration.Controls.Add(btn_Envoyer);
            box_Declaration.FlatStyle = FlatStyle.System;
            box_Declaration.Location = new Point(80, 128);
            box_Declaration.Name = "box_Declaration";
            box_Declaration.Size = new Size(504, 235);
            box_Declaration.TabIndex = 1;
            box_Declaration.TabStop = false;
            box_Declaration.Text = "Déclaration";
            // 
            // txt_Description
            // 
            txt_Description.Location = new Point(22, 93);
            txt_Description.MaxLength = 1000;
            txt_Description.Multiline = true;
            txt_Description.Name = "txt_Description";
            txt_Description.ScrollBars = ScrollBars.Vertical;
            txt_Description.Size = new Size(460, 101);
            txt_Description.TabIndex = 1;
            // 
            // lbl_Declaration
            // 
            lbl_Declaration.Location = new Point(16, 20);
            lbl_Declaration.Name = "lbl_Declaration";
            lbl_Declaration.Size = new Size(480, 70);
            lbl_Declaration.TabIndex = 0;
            lbl_Declaration.Text = "x\r\nx\r\nx\r\nx\r\nx";
            // 
            // btn_Envoyer
            // 
            btn_Envoyer.FlatStyle = FlatStyle.System;
            btn_Envoyer.Location = new Point(176, 200);
            btn_Envoyer.Name = "btn_Envoyer";
            btn_Envoyer.Size = new Size(160, 24);
            btn_Envoyer.TabIndex = 2;
            btn_Envoyer.Text = "Envoyer le rapport d'erreur ...";
            // 
            // btn_Abort
            // 
            btn_Abort.FlatStyle = FlatStyle.System;
            btn_Abort.Location = new Point(424, 374);
            btn_Abort.Name = "btn_Abort";
            btn_Abort.Size = new Size(160, 24);
            btn_Abort.TabIndex = 3;
            btn_Abort.Text = "Abandonner";
            // 
            // btn_OK
            // 
            btn_OK.FlatStyle = FlatStyle.System;
            btn_OK.Location = new Point(256, 374);
            btn_OK.Name = "btn_OK";
            btn_OK.Size = new Size(160, 24);
            btn_OK.TabIndex = 2;
            btn_OK.Text = "Continuer";
            // 
            // frmErreur
            // 
            AutoScaleBaseSize = new Size(5, 13);
            ClientSize = new Size(594, 409);
            ControlBox = false;
            Controls.Add(box_Message);
            Controls.Add(PictureBox1);
            Controls.Add(box_Declaration);
            Controls.Add(btn_Abort);
            Controls.Add(btn_OK);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            KeyPreview = true;
            Name = "frmErreur";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "frmErreur";
            ((ISupportInitialize)(PictureBox1)).EndInit();
            box_Message.ResumeLayout(false);
            box_Declaration.ResumeLayout(false);
            box_Declaration.PerformLayout();
            ResumeLayout(false);
        }

        internal PictureBox PictureBox1;
        internal GroupBox box_Message;
        internal Button btn_Details;
        internal Label lbl_Message;
        internal GroupBox box_Declaration;
        internal Label lbl_Declaration;
        internal Button btn_Envoyer;
        internal Button btn_Abort;
        internal Button btn_OK;
        internal TextBox txt_Description;
    }
}
