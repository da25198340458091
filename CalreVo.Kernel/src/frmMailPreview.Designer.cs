using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    [DesignerGenerated()]
    public partial class frmMailPreview : Form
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
            Txt_Comment = new TextBox();
            lbl_Titre = new Label();
            btn_OK = new Button();
            btn_OK.Click += new EventHandler(btn_OK_Click);
            btn_Annuler = new Button();
            btn_Annuler.Click += new EventHandler(btn_Annuler_Click);
            txt_Body = new TextBox();
            SuspendLayout();
            // 
            // Txt_Comment
            // 
            Txt_Comment.Location = new Point(8, 80);
            Txt_Comment.Multiline = true;
            Txt_Comment.Name = "Txt_Comment";
            Txt_Comment.ScrollBars = ScrollBars.Vertical;
            Txt_Comment.Size = new Size(560, 112);
            Txt_Comment.TabIndex = 0;
            Txt_Comment.Text = "";
            // 
            // lbl_Titre
            // 
            lbl_Titre.Location = new Point(8, 16);
            lbl_Titre.Name = "lbl_Titre";
            lbl_Titre.Size = new Size(552, 56);
            lbl_Titre.TabIndex = 1;
            lbl_Titre.Text = "com";
            // 
            // btn_OK
            // 
            btn_OK.FlatStyle = FlatStyle.System;
            btn_OK.Location = new Point(408, 328);
            btn_OK.Name = "btn_OK";
            btn_OK.TabIndex = 2;
            btn_OK.Text = "OK";
            // 
            // btn_Annuler
            // 
            btn_Annuler.FlatStyle = FlatStyle.System;
            btn_Annuler.Location = new Point(488, 328);
            btn_Annuler.Name = "btn_Annuler";
            btn_Annuler.TabIndex = 2;
            btn_Annuler.Text = "Annuler";
            // 
            // txt_Body
            // 
            txt_Body.BackColor = Color.LemonChiffon;
            txt_Body.BorderStyle = BorderStyle.FixedSingle;
            txt_Body.Location = new Point(8, 200);
            txt_Body.Multiline = true;
            txt_Body.Name = "txt_Body";
            txt_Body.ScrollBars = ScrollBars.Vertical;
            txt_Body.Size = new Size(560, 120);
            txt_Body.TabIndex = 0;
            txt_Body.Text = "";
            // 
            // frmMailPreview
            // 
            AutoScaleBaseSize = new Size(5, 13);
            ClientSize = new Size(578, 360);
            Controls.Add(btn_OK);
            Controls.Add(lbl_Titre);
            Controls.Add(Txt_Comment);
            Controls.Add(txt_Body);
            Controls.Add(btn_Annuler);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            KeyPreview = true;
            Name = "frmMailPreview";
            StartPosition = FormStartPosition.CenterParent;
            ResumeLayout(false);
        }

        internal TextBox Txt_Comment;
        internal Label lbl_Titre;
        internal Button btn_OK;
        internal Button btn_Annuler;
        internal TextBox txt_Body;
    }
}
