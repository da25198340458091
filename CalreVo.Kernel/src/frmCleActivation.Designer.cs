using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    [DesignerGenerated()]
    public partial class frmCleActivation : System.Windows.Forms.Form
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
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label lbl_Partie_2;
        internal System.Windows.Forms.TextBox txt_ca2_5;
        internal System.Windows.Forms.TextBox txt_ca2_8;
        internal System.Windows.Forms.TextBox txt_ca2_7;
        internal System.Windows.Forms.TextBox txt_ca2_L;
        internal System.Windows.Forms.TextBox txt_ca2_6;
        internal System.Windows.Forms.TextBox txt_ca2_4;
        internal System.Windows.Forms.TextBox txt_ca2_3;
        internal System.Windows.Forms.TextBox txt_ca2_2;
        internal System.Windows.Forms.TextBox txt_ca2_1;
        internal System.Windows.Forms.Button btn_CollerCA2;
        internal System.Windows.Forms.TextBox txt_ca2_0;
        internal System.Windows.Forms.Label lbl_Partie_1;
        internal System.Windows.Forms.Button btn_Supprimer;
        internal System.Windows.Forms.TextBox txt_ca1_5;
        internal System.Windows.Forms.TextBox txt_Desc;
        internal System.Windows.Forms.TextBox txt_ca1_8;
        internal System.Windows.Forms.Label lbl_Desc;
        internal System.Windows.Forms.TextBox txt_ca1_7;
        internal System.Windows.Forms.Label lbl_CA;
        internal System.Windows.Forms.TextBox txt_ca1_L;
        internal System.Windows.Forms.TextBox txt_ca1_6;
        internal System.Windows.Forms.TextBox txt_ca1_4;
        internal System.Windows.Forms.Label lbl_Retour;
        internal System.Windows.Forms.TextBox txt_ca1_3;
        internal System.Windows.Forms.Label lbl_Message;
        internal System.Windows.Forms.TextBox txt_ca1_2;
        internal System.Windows.Forms.Button btn_CopierCP;
        internal System.Windows.Forms.TextBox txt_ca1_1;
        internal System.Windows.Forms.Label lbl_App;
        internal System.Windows.Forms.Button btn_CollerCA1;
        internal System.Windows.Forms.Label lbl_cp4;
        internal System.Windows.Forms.TextBox txt_ca1_0;
        internal System.Windows.Forms.Label lbl_cp2;
        internal System.Windows.Forms.Label lbl_cp0;
        internal System.Windows.Forms.Label lbl_cp3;
        internal System.Windows.Forms.Label lbl_cp1;
        internal System.Windows.Forms.Label lbl_CP;
        internal System.Windows.Forms.Button btn_Fermer;
        internal System.Windows.Forms.Button btn_OK;

        // REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
        // Elle peut être modifiée en utilisant le Concepteur Windows Form.  
        // Ne la modifiez pas en utilisant l'éditeur de code.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(frmCleActivation));
            this.lbl_Partie_2 = new System.Windows.Forms.Label();
            this.txt_ca2_5 = new System.Windows.Forms.TextBox();
            this.txt_ca2_5.TextChanged += new System.EventHandler(this.txt_ca2_5_TextChanged);
            this.txt_ca2_5.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_5.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_5.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_8 = new System.Windows.Forms.TextBox();
            this.txt_ca2_8.TextChanged += new System.EventHandler(this.txt_ca2_8_TextChanged);
            this.txt_ca2_8.Leave += new System.EventHandler(this.txt_ca2_8_Leave);
            this.txt_ca2_8.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_8.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_7 = new System.Windows.Forms.TextBox();
            this.txt_ca2_7.TextChanged += new System.EventHandler(this.txt_ca2_7_TextChanged);
            this.txt_ca2_7.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_7.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_7.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_L = new System.Windows.Forms.TextBox();
            this.txt_ca2_L.TextChanged += new System.EventHandler(this.txt_ca2_L_TextChanged);
            this.txt_ca2_L.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_L.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_6 = new System.Windows.Forms.TextBox();
            this.txt_ca2_6.TextChanged += new System.EventHandler(this.txt_ca2_6_TextChanged);
            this.txt_ca2_6.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_6.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_6.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_4 = new System.Windows.Forms.TextBox();
            this.txt_ca2_4.TextChanged += new System.EventHandler(this.txt_ca2_4_TextChanged);
            this.txt_ca2_4.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_4.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_4.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_3 = new System.Windows.Forms.TextBox();
            this.txt_ca2_3.TextChanged += new System.EventHandler(this.txt_ca2_3_TextChanged);
            this.txt_ca2_3.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_3.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_3.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_2 = new System.Windows.Forms.TextBox();
            this.txt_ca2_2.TextChanged += new System.EventHandler(this.txt_ca2_2_TextChanged);
            this.txt_ca2_2.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_2.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.txt_ca2_1 = new System.Windows.Forms.TextBox();
            this.txt_ca2_1.TextChanged += new System.EventHandler(this.txt_ca2_1_TextChanged);
            this.txt_ca2_1.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.btn_CollerCA2 = new System.Windows.Forms.Button();
            this.btn_CollerCA2.Click += new System.EventHandler(this.btn_CollerCA2_Click);
            this.txt_ca2_0 = new System.Windows.Forms.TextBox();
            this.txt_ca2_0.TextChanged += new System.EventHandler(this.txt_ca2_0_TextChanged);
            this.txt_ca2_0.Leave += new System.EventHandler(this.txt_ca2_x_Leave);
            this.txt_ca2_0.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca2_KeyPress);
            this.txt_ca2_0.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca2_KeyDown);
            this.lbl_Partie_1 = new System.Windows.Forms.Label();
            this.btn_Supprimer = new System.Windows.Forms.Button();
            this.btn_Supprimer.Click += new System.EventHandler(this.btn_Supprimer_Click);
            this.txt_ca1_5 = new System.Windows.Forms.TextBox();
            this.txt_ca1_5.TextChanged += new System.EventHandler(this.txt_ca1_5_TextChanged);
            this.txt_ca1_5.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_5.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_5.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.txt_Desc = new System.Windows.Forms.TextBox();
            this.txt_ca1_8 = new System.Windows.Forms.TextBox();
            this.txt_ca1_8.TextChanged += new System.EventHandler(this.txt_ca1_8_TextChanged);
            this.txt_ca1_8.Leave += new System.EventHandler(this.txt_ca1_8_Leave);
            this.txt_ca1_8.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_8.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.lbl_Desc = new System.Windows.Forms.Label();
            this.txt_ca1_7 = new System.Windows.Forms.TextBox();
            this.txt_ca1_7.TextChanged += new System.EventHandler(this.txt_ca1_7_TextChanged);
            this.txt_ca1_7.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_7.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_7.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.lbl_CA = new System.Windows.Forms.Label();
            this.txt_ca1_L = new System.Windows.Forms.TextBox();
            this.txt_ca1_L.TextChanged += new System.EventHandler(this.txt_ca1_L_TextChanged);
            this.txt_ca1_L.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_L.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.txt_ca1_6 = new System.Windows.Forms.TextBox();
            this.txt_ca1_6.TextChanged += new System.EventHandler(this.txt_ca1_6_TextChanged);
            this.txt_ca1_6.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_6.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_6.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.txt_ca1_4 = new System.Windows.Forms.TextBox();
            this.txt_ca1_4.TextChanged += new System.EventHandler(this.txt_ca1_4_TextChanged);
            this.txt_ca1_4.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_4.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_4.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.lbl_Retour = new System.Windows.Forms.Label();
            this.txt_ca1_3 = new System.Windows.Forms.TextBox();
            this.txt_ca1_3.TextChanged += new System.EventHandler(this.txt_ca1_3_TextChanged);
            this.txt_ca1_3.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_3.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_3.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.lbl_Message = new System.Windows.Forms.Label();
            this.txt_ca1_2 = new System.Windows.Forms.TextBox();
            this.txt_ca1_2.TextChanged += new System.EventHandler(this.txt_ca1_2_TextChanged);
            this.txt_ca1_2.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_2.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.btn_CopierCP = new System.Windows.Forms.Button();
            this.btn_CopierCP.Click += new System.EventHandler(this.btn_CopierCP_Click);
            this.txt_ca1_1 = new System.Windows.Forms.TextBox();
            this.txt_ca1_1.TextChanged += new System.EventHandler(this.txt_ca1_1_TextChanged);
            this.txt_ca1_1.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.lbl_App = new System.Windows.Forms.Label();
            this.btn_CollerCA1 = new System.Windows.Forms.Button();
            this.btn_CollerCA1.Click += new System.EventHandler(this.btn_CollerCA1_Click);
            this.lbl_cp4 = new System.Windows.Forms.Label();
            this.txt_ca1_0 = new System.Windows.Forms.TextBox();
            this.txt_ca1_0.TextChanged += new System.EventHandler(this.txt_ca1_0_TextChanged);
            this.txt_ca1_0.Leave += new System.EventHandler(this.txt_ca1_x_Leave);
            this.txt_ca1_0.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txt_ca1_KeyPress);
            this.txt_ca1_0.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txt_ca1_KeyDown);
            this.lbl_cp2 = new System.Windows.Forms.Label();
            this.lbl_cp0 = new System.Windows.Forms.Label();
            this.lbl_cp3 = new System.Windows.Forms.Label();
            this.lbl_cp1 = new System.Windows.Forms.Label();
            this.lbl_CP = new System.Windows.Forms.Label();
            this.btn_Fermer = new System.Windows.Forms.Button();
            this.btn_Fermer.Click += new System.EventHandler(this.btn_Fermer_Click);
            this.btn_OK = new System.Windows.Forms.Button();
            this.btn_OK.Click += new System.EventHandler(this.btn_OK_Click);
            this.SuspendLayout();
            // 
            // lbl_Partie_2
            // 
            this.lbl_Partie_2.AutoSize = true;
            this.lbl_Partie_2.Location = new System.Drawing.Point(231, 143);
            this.lbl_Partie_2.Name = "lbl_Partie_2";
            this.lbl_Partie_2.Size = new System.Drawing.Size(29, 13);
            this.lbl_Partie_2.TabIndex = 135;
            this.lbl_Partie_2.Text = "lbl_2";
            // 
            // txt_ca2_5
            // 
            this.txt_ca2_5.BackColor = SystemColors.Window;
            this.txt_ca2_5.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_5.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_5.Location = new System.Drawing.Point(283, 163);
            this.txt_ca2_5.MaxLength = 4;
            this.txt_ca2_5.Name = "txt_ca2_5";
            this.txt_ca2_5.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_5.TabIndex = 115;
            // 
            // txt_ca2_8
            // 
            this.txt_ca2_8.BackColor = SystemColors.Window;
            this.txt_ca2_8.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_8.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_8.Location = new System.Drawing.Point(430, 163);
            this.txt_ca2_8.MaxLength = 4;
            this.txt_ca2_8.Name = "txt_ca2_8";
            this.txt_ca2_8.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_8.TabIndex = 118;
            // 
            // txt_ca2_7
            // 
            this.txt_ca2_7.BackColor = SystemColors.Window;
            this.txt_ca2_7.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_7.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_7.Location = new System.Drawing.Point(381, 163);
            this.txt_ca2_7.MaxLength = 4;
            this.txt_ca2_7.Name = "txt_ca2_7";
            this.txt_ca2_7.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_7.TabIndex = 117;
            // 
            // txt_ca2_L
            // 
            this.txt_ca2_L.BackColor = SystemColors.Window;
            this.txt_ca2_L.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_L.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_L.Location = new System.Drawing.Point(15, 163);
            this.txt_ca2_L.MaxLength = 1;
            this.txt_ca2_L.Name = "txt_ca2_L";
            this.txt_ca2_L.Size = new System.Drawing.Size(16, 22);
            this.txt_ca2_L.TabIndex = 109;
            // 
            // txt_ca2_6
            // 
            this.txt_ca2_6.BackColor = SystemColors.Window;
            this.txt_ca2_6.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_6.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_6.Location = new System.Drawing.Point(332, 163);
            this.txt_ca2_6.MaxLength = 4;
            this.txt_ca2_6.Name = "txt_ca2_6";
            this.txt_ca2_6.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_6.TabIndex = 116;
            // 
            // txt_ca2_4
            // 
            this.txt_ca2_4.BackColor = SystemColors.Window;
            this.txt_ca2_4.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_4.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_4.Location = new System.Drawing.Point(234, 163);
            this.txt_ca2_4.MaxLength = 4;
            this.txt_ca2_4.Name = "txt_ca2_4";
            this.txt_ca2_4.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_4.TabIndex = 114;
            // 
            // txt_ca2_3
            // 
            this.txt_ca2_3.BackColor = SystemColors.Window;
            this.txt_ca2_3.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_3.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_3.Location = new System.Drawing.Point(185, 163);
            this.txt_ca2_3.MaxLength = 4;
            this.txt_ca2_3.Name = "txt_ca2_3";
            this.txt_ca2_3.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_3.TabIndex = 113;
            // 
            // txt_ca2_2
            // 
            this.txt_ca2_2.BackColor = SystemColors.Window;
            this.txt_ca2_2.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_2.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_2.Location = new System.Drawing.Point(136, 163);
            this.txt_ca2_2.MaxLength = 4;
            this.txt_ca2_2.Name = "txt_ca2_2";
            this.txt_ca2_2.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_2.TabIndex = 112;
            // 
            // txt_ca2_1
            // 
            this.txt_ca2_1.BackColor = SystemColors.Window;
            this.txt_ca2_1.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_1.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_1.Location = new System.Drawing.Point(87, 163);
            this.txt_ca2_1.MaxLength = 4;
            this.txt_ca2_1.Name = "txt_ca2_1";
            this.txt_ca2_1.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_1.TabIndex = 111;
            // 
            // btn_CollerCA2
            // 
            this.btn_CollerCA2.Image = (System.Drawing.Image)resources.GetObject("btn_CollerCA2.Image");
            this.btn_CollerCA2.ImeMode = ImeMode.NoControl;
            this.btn_CollerCA2.Location = new System.Drawing.Point(479, 160);
            this.btn_CollerCA2.Name = "btn_CollerCA2";
            this.btn_CollerCA2.Size = new System.Drawing.Size(26, 26);
            this.btn_CollerCA2.TabIndex = 119;
            // 
            // txt_ca2_0
            // 
            this.txt_ca2_0.BackColor = SystemColors.Window;
            this.txt_ca2_0.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca2_0.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca2_0.Location = new System.Drawing.Point(37, 163);
            this.txt_ca2_0.MaxLength = 4;
            this.txt_ca2_0.Name = "txt_ca2_0";
            this.txt_ca2_0.Size = new System.Drawing.Size(43, 22);
            this.txt_ca2_0.TabIndex = 110;
            // 
            // lbl_Partie_1
            // 
            this.lbl_Partie_1.AutoSize = true;
            this.lbl_Partie_1.Location = new System.Drawing.Point(231, 92);
            this.lbl_Partie_1.Name = "lbl_Partie_1";
            this.lbl_Partie_1.Size = new System.Drawing.Size(29, 13);
            this.lbl_Partie_1.TabIndex = 134;
            this.lbl_Partie_1.Text = "lbl_1";
            // 
            // btn_Supprimer
            // 
            this.btn_Supprimer.Anchor = (System.Windows.Forms.AnchorStyles)((int)AnchorStyles.Bottom | (int)AnchorStyles.Left);
            this.btn_Supprimer.FlatStyle = FlatStyle.System;
            this.btn_Supprimer.ImeMode = ImeMode.NoControl;
            this.btn_Supprimer.Location = new System.Drawing.Point(10, 333);
            this.btn_Supprimer.Name = "btn_Supprimer";
            this.btn_Supprimer.Size = new System.Drawing.Size(112, 24);
            this.btn_Supprimer.TabIndex = 121;
            this.btn_Supprimer.Text = "Supprimer";
            // 
            // txt_ca1_5
            // 
            this.txt_ca1_5.BackColor = SystemColors.Window;
            this.txt_ca1_5.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_5.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_5.Location = new System.Drawing.Point(283, 112);
            this.txt_ca1_5.MaxLength = 4;
            this.txt_ca1_5.Name = "txt_ca1_5";
            this.txt_ca1_5.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_5.TabIndex = 103;
            // 
            // txt_Desc
            // 
            this.txt_Desc.BackColor = SystemColors.Window;
            this.txt_Desc.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.txt_Desc.Location = new System.Drawing.Point(136, 213);
            this.txt_Desc.Name = "txt_Desc";
            this.txt_Desc.Size = new System.Drawing.Size(369, 20);
            this.txt_Desc.TabIndex = 120;
            // 
            // txt_ca1_8
            // 
            this.txt_ca1_8.BackColor = SystemColors.Window;
            this.txt_ca1_8.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_8.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_8.Location = new System.Drawing.Point(430, 112);
            this.txt_ca1_8.MaxLength = 4;
            this.txt_ca1_8.Name = "txt_ca1_8";
            this.txt_ca1_8.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_8.TabIndex = 107;
            // 
            // lbl_Desc
            // 
            this.lbl_Desc.ImeMode = ImeMode.NoControl;
            this.lbl_Desc.Location = new System.Drawing.Point(14, 212);
            this.lbl_Desc.Name = "lbl_Desc";
            this.lbl_Desc.Size = new System.Drawing.Size(224, 18);
            this.lbl_Desc.TabIndex = 104;
            this.lbl_Desc.Text = "Description :";
            this.lbl_Desc.TextAlign = ContentAlignment.BottomLeft;
            // 
            // txt_ca1_7
            // 
            this.txt_ca1_7.BackColor = SystemColors.Window;
            this.txt_ca1_7.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_7.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_7.Location = new System.Drawing.Point(381, 112);
            this.txt_ca1_7.MaxLength = 4;
            this.txt_ca1_7.Name = "txt_ca1_7";
            this.txt_ca1_7.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_7.TabIndex = 106;
            // 
            // lbl_CA
            // 
            this.lbl_CA.AutoSize = true;
            this.lbl_CA.Location = new System.Drawing.Point(14, 92);
            this.lbl_CA.Name = "lbl_CA";
            this.lbl_CA.Size = new System.Drawing.Size(37, 13);
            this.lbl_CA.TabIndex = 102;
            this.lbl_CA.Text = "lbl_CA";
            // 
            // txt_ca1_L
            // 
            this.txt_ca1_L.BackColor = SystemColors.Window;
            this.txt_ca1_L.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_L.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_L.Location = new System.Drawing.Point(15, 112);
            this.txt_ca1_L.MaxLength = 1;
            this.txt_ca1_L.Name = "txt_ca1_L";
            this.txt_ca1_L.Size = new System.Drawing.Size(16, 22);
            this.txt_ca1_L.TabIndex = 96;
            // 
            // txt_ca1_6
            // 
            this.txt_ca1_6.BackColor = SystemColors.Window;
            this.txt_ca1_6.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_6.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_6.Location = new System.Drawing.Point(332, 112);
            this.txt_ca1_6.MaxLength = 4;
            this.txt_ca1_6.Name = "txt_ca1_6";
            this.txt_ca1_6.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_6.TabIndex = 105;
            // 
            // txt_ca1_4
            // 
            this.txt_ca1_4.BackColor = SystemColors.Window;
            this.txt_ca1_4.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_4.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_4.Location = new System.Drawing.Point(234, 112);
            this.txt_ca1_4.MaxLength = 4;
            this.txt_ca1_4.Name = "txt_ca1_4";
            this.txt_ca1_4.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_4.TabIndex = 101;
            // 
            // lbl_Retour
            // 
            this.lbl_Retour.BorderStyle = BorderStyle.Fixed3D;
            this.lbl_Retour.ImeMode = ImeMode.NoControl;
            this.lbl_Retour.Location = new System.Drawing.Point(136, 259);
            this.lbl_Retour.Name = "lbl_Retour";
            this.lbl_Retour.Size = new System.Drawing.Size(369, 56);
            this.lbl_Retour.TabIndex = 133;
            this.lbl_Retour.Text = "Licence MonoPoste ...";
            // 
            // txt_ca1_3
            // 
            this.txt_ca1_3.BackColor = SystemColors.Window;
            this.txt_ca1_3.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_3.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_3.Location = new System.Drawing.Point(185, 112);
            this.txt_ca1_3.MaxLength = 4;
            this.txt_ca1_3.Name = "txt_ca1_3";
            this.txt_ca1_3.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_3.TabIndex = 100;
            // 
            // lbl_Message
            // 
            this.lbl_Message.ImeMode = ImeMode.NoControl;
            this.lbl_Message.Location = new System.Drawing.Point(15, 260);
            this.lbl_Message.Name = "lbl_Message";
            this.lbl_Message.Size = new System.Drawing.Size(88, 16);
            this.lbl_Message.TabIndex = 132;
            this.lbl_Message.Text = "Message :";
            // 
            // txt_ca1_2
            // 
            this.txt_ca1_2.BackColor = SystemColors.Window;
            this.txt_ca1_2.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_2.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_2.Location = new System.Drawing.Point(136, 112);
            this.txt_ca1_2.MaxLength = 4;
            this.txt_ca1_2.Name = "txt_ca1_2";
            this.txt_ca1_2.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_2.TabIndex = 99;
            // 
            // btn_CopierCP
            // 
            this.btn_CopierCP.Image = (System.Drawing.Image)resources.GetObject("btn_CopierCP.Image");
            this.btn_CopierCP.ImeMode = ImeMode.NoControl;
            this.btn_CopierCP.Location = new System.Drawing.Point(479, 43);
            this.btn_CopierCP.Name = "btn_CopierCP";
            this.btn_CopierCP.Size = new System.Drawing.Size(26, 26);
            this.btn_CopierCP.TabIndex = 124;
            // 
            // txt_ca1_1
            // 
            this.txt_ca1_1.BackColor = SystemColors.Window;
            this.txt_ca1_1.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_1.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_1.Location = new System.Drawing.Point(87, 112);
            this.txt_ca1_1.MaxLength = 4;
            this.txt_ca1_1.Name = "txt_ca1_1";
            this.txt_ca1_1.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_1.TabIndex = 98;
            // 
            // lbl_App
            // 
            this.lbl_App.BackColor = SystemColors.ActiveCaption;
            this.lbl_App.FlatStyle = FlatStyle.System;
            this.lbl_App.Font = new System.Drawing.Font("Verdana", 9.75f, FontStyle.Bold);
            this.lbl_App.ForeColor = SystemColors.ActiveCaptionText;
            this.lbl_App.ImeMode = ImeMode.NoControl;
            this.lbl_App.Location = new System.Drawing.Point(7, 8);
            this.lbl_App.Name = "lbl_App";
            this.lbl_App.Size = new System.Drawing.Size(505, 16);
            this.lbl_App.TabIndex = 125;
            this.lbl_App.Text = "AppliXxxxx";
            this.lbl_App.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // btn_CollerCA1
            // 
            this.btn_CollerCA1.Image = (System.Drawing.Image)resources.GetObject("btn_CollerCA1.Image");
            this.btn_CollerCA1.ImeMode = ImeMode.NoControl;
            this.btn_CollerCA1.Location = new System.Drawing.Point(479, 109);
            this.btn_CollerCA1.Name = "btn_CollerCA1";
            this.btn_CollerCA1.Size = new System.Drawing.Size(26, 26);
            this.btn_CollerCA1.TabIndex = 108;
            // 
            // lbl_cp4
            // 
            this.lbl_cp4.BackColor = SystemColors.Control;
            this.lbl_cp4.BorderStyle = BorderStyle.Fixed3D;
            this.lbl_cp4.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.lbl_cp4.ImeMode = ImeMode.NoControl;
            this.lbl_cp4.Location = new System.Drawing.Point(332, 46);
            this.lbl_cp4.Name = "lbl_cp4";
            this.lbl_cp4.Size = new System.Drawing.Size(43, 22);
            this.lbl_cp4.TabIndex = 131;
            this.lbl_cp4.Text = "4758";
            this.lbl_cp4.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // txt_ca1_0
            // 
            this.txt_ca1_0.BackColor = SystemColors.Window;
            this.txt_ca1_0.CharacterCasing = CharacterCasing.Upper;
            this.txt_ca1_0.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.txt_ca1_0.Location = new System.Drawing.Point(37, 112);
            this.txt_ca1_0.MaxLength = 4;
            this.txt_ca1_0.Name = "txt_ca1_0";
            this.txt_ca1_0.Size = new System.Drawing.Size(43, 22);
            this.txt_ca1_0.TabIndex = 97;
            // 
            // lbl_cp2
            // 
            this.lbl_cp2.BackColor = SystemColors.Control;
            this.lbl_cp2.BorderStyle = BorderStyle.Fixed3D;
            this.lbl_cp2.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.lbl_cp2.ImeMode = ImeMode.NoControl;
            this.lbl_cp2.Location = new System.Drawing.Point(234, 46);
            this.lbl_cp2.Name = "lbl_cp2";
            this.lbl_cp2.Size = new System.Drawing.Size(43, 22);
            this.lbl_cp2.TabIndex = 129;
            this.lbl_cp2.Text = "4758";
            this.lbl_cp2.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp0
            // 
            this.lbl_cp0.BackColor = SystemColors.Control;
            this.lbl_cp0.BorderStyle = BorderStyle.Fixed3D;
            this.lbl_cp0.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.lbl_cp0.ImeMode = ImeMode.NoControl;
            this.lbl_cp0.Location = new System.Drawing.Point(136, 46);
            this.lbl_cp0.Name = "lbl_cp0";
            this.lbl_cp0.Size = new System.Drawing.Size(43, 22);
            this.lbl_cp0.TabIndex = 127;
            this.lbl_cp0.Text = "4758";
            this.lbl_cp0.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp3
            // 
            this.lbl_cp3.BackColor = SystemColors.Control;
            this.lbl_cp3.BorderStyle = BorderStyle.Fixed3D;
            this.lbl_cp3.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.lbl_cp3.ImeMode = ImeMode.NoControl;
            this.lbl_cp3.Location = new System.Drawing.Point(283, 46);
            this.lbl_cp3.Name = "lbl_cp3";
            this.lbl_cp3.Size = new System.Drawing.Size(43, 22);
            this.lbl_cp3.TabIndex = 130;
            this.lbl_cp3.Text = "4758";
            this.lbl_cp3.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_cp1
            // 
            this.lbl_cp1.BackColor = SystemColors.Control;
            this.lbl_cp1.BorderStyle = BorderStyle.Fixed3D;
            this.lbl_cp1.Font = new System.Drawing.Font("Courier New", 9.75f);
            this.lbl_cp1.ImeMode = ImeMode.NoControl;
            this.lbl_cp1.Location = new System.Drawing.Point(185, 46);
            this.lbl_cp1.Name = "lbl_cp1";
            this.lbl_cp1.Size = new System.Drawing.Size(43, 22);
            this.lbl_cp1.TabIndex = 128;
            this.lbl_cp1.Text = "4758";
            this.lbl_cp1.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // lbl_CP
            // 
            this.lbl_CP.ImeMode = ImeMode.NoControl;
            this.lbl_CP.Location = new System.Drawing.Point(14, 50);
            this.lbl_CP.Name = "lbl_CP";
            this.lbl_CP.Size = new System.Drawing.Size(118, 18);
            this.lbl_CP.TabIndex = 126;
            this.lbl_CP.Text = "Clé Poste :";
            // 
            // btn_Fermer
            // 
            this.btn_Fermer.Anchor = (System.Windows.Forms.AnchorStyles)((int)AnchorStyles.Bottom | (int)AnchorStyles.Left);
            this.btn_Fermer.DialogResult = DialogResult.Cancel;
            this.btn_Fermer.FlatStyle = FlatStyle.System;
            this.btn_Fermer.ImeMode = ImeMode.NoControl;
            this.btn_Fermer.Location = new System.Drawing.Point(400, 333);
            this.btn_Fermer.Name = "btn_Fermer";
            this.btn_Fermer.Size = new System.Drawing.Size(112, 24);
            this.btn_Fermer.TabIndex = 123;
            this.btn_Fermer.Text = "Fermer";
            // 
            // btn_OK
            // 
            this.btn_OK.Anchor = (System.Windows.Forms.AnchorStyles)((int)AnchorStyles.Bottom | (int)AnchorStyles.Left);
            this.btn_OK.FlatStyle = FlatStyle.System;
            this.btn_OK.ImeMode = ImeMode.NoControl;
            this.btn_OK.Location = new System.Drawing.Point(263, 333);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(112, 24);
            this.btn_OK.TabIndex = 122;
            this.btn_OK.Text = "Enregistrer";
            // 
            // frmCleActivation
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(522, 368);
            this.Controls.Add(this.lbl_Partie_2);
            this.Controls.Add(this.txt_ca2_5);
            this.Controls.Add(this.txt_ca2_8);
            this.Controls.Add(this.txt_ca2_7);
            this.Controls.Add(this.txt_ca2_L);
            this.Controls.Add(this.txt_ca2_6);
            this.Controls.Add(this.txt_ca2_4);
            this.Controls.Add(this.txt_ca2_3);
            this.Controls.Add(this.txt_ca2_2);
            this.Controls.Add(this.txt_ca2_1);
            this.Controls.Add(this.btn_CollerCA2);
            this.Controls.Add(this.txt_ca2_0);
            this.Controls.Add(this.lbl_Partie_1);
            this.Controls.Add(this.btn_Supprimer);
            this.Controls.Add(this.txt_ca1_5);
            this.Controls.Add(this.txt_Desc);
            this.Controls.Add(this.txt_ca1_8);
            this.Controls.Add(this.lbl_Desc);
            this.Controls.Add(this.txt_ca1_7);
            this.Controls.Add(this.lbl_CA);
            this.Controls.Add(this.txt_ca1_L);
            this.Controls.Add(this.txt_ca1_6);
            this.Controls.Add(this.txt_ca1_4);
            this.Controls.Add(this.lbl_Retour);
            this.Controls.Add(this.txt_ca1_3);
            this.Controls.Add(this.lbl_Message);
            this.Controls.Add(this.txt_ca1_2);
            this.Controls.Add(this.btn_CopierCP);
            this.Controls.Add(this.txt_ca1_1);
            this.Controls.Add(this.lbl_App);
            this.Controls.Add(this.btn_CollerCA1);
            this.Controls.Add(this.lbl_cp4);
            this.Controls.Add(this.txt_ca1_0);
            this.Controls.Add(this.lbl_cp2);
            this.Controls.Add(this.lbl_cp0);
            this.Controls.Add(this.lbl_cp3);
            this.Controls.Add(this.lbl_cp1);
            this.Controls.Add(this.lbl_CP);
            this.Controls.Add(this.btn_Fermer);
            this.Controls.Add(this.btn_OK);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmCleActivation";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "frmCleActivation";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmMain_KeyDown);
            this.Load += new System.EventHandler(this.frmLicenceClient_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
