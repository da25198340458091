using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class frmColorPicker : System.Windows.Forms.Form
    {

        // Form overrides dispose to clean up the component list.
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

        // Required by the Windows Form Designer

        private System.ComponentModel.IContainer components;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            pic_Dessin = new PictureBox();
            pic_Dessin.Paint += new PaintEventHandler(Pic_Dessin_Paint);
            pic_Dessin.MouseDown += new MouseEventHandler(PicDessin_MouseDown);
            btn_OK = new Button();
            btn_OK.Click += new EventHandler(btn_OK_Click);
            btn_Annuler = new Button();
            btn_Annuler.Click += new EventHandler(btn_Annuler_Click);
            pic_Ancienne = new PictureBox();
            pic_Nouvelle = new PictureBox();
            lbl_Ancienne = new Label();
            lbl_Nouvelle = new Label();
            ((System.ComponentModel.ISupportInitialize)pic_Dessin).BeginInit();
            ((System.ComponentModel.ISupportInitialize)pic_Ancienne).BeginInit();
            ((System.ComponentModel.ISupportInitialize)pic_Nouvelle).BeginInit();
            SuspendLayout();
            // 
            // pic_Dessin
            // 
            pic_Dessin.BackColor = System.Drawing.Color.White;
            pic_Dessin.BorderStyle = BorderStyle.FixedSingle;
            pic_Dessin.Location = new System.Drawing.Point(12, 12);
            pic_Dessin.Name = "pic_Dessin";
            pic_Dessin.Size = new System.Drawing.Size(252, 220);
            pic_Dessin.TabIndex = 0;
            pic_Dessin.TabStop = false;
            // 
            // btn_OK
            // 
            btn_OK.Anchor = AnchorStyles.Right;
            btn_OK.BackColor = System.Drawing.SystemColors.Control;
            btn_OK.Cursor = Cursors.Hand;
            btn_OK.FlatStyle = FlatStyle.System;
            btn_OK.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            btn_OK.ForeColor = System.Drawing.SystemColors.ControlText;
            btn_OK.ImageAlign = ContentAlignment.MiddleRight;
            btn_OK.Location = new System.Drawing.Point(275, 208);
            btn_OK.Name = "btn_OK";
            btn_OK.Size = new System.Drawing.Size(75, 23);
            btn_OK.TabIndex = 7;
            btn_OK.Text = "OK";
            btn_OK.UseVisualStyleBackColor = false;
            // 
            // btn_Annuler
            // 
            btn_Annuler.Anchor = AnchorStyles.Right;
            btn_Annuler.DialogResult = DialogResult.Cancel;
            btn_Annuler.FlatStyle = FlatStyle.System;
            btn_Annuler.Location = new System.Drawing.Point(365, 208);
            btn_Annuler.Name = "btn_Annuler";
            btn_Annuler.Size = new System.Drawing.Size(75, 23);
            btn_Annuler.TabIndex = 8;
            btn_Annuler.Text = "Annuler";
            // 
            // pic_Ancienne
            // 
            pic_Ancienne.Anchor = AnchorStyles.Right;
            pic_Ancienne.BorderStyle = BorderStyle.FixedSingle;
            pic_Ancienne.Location = new System.Drawing.Point(365, 82);
            pic_Ancienne.Name = "pic_Ancienne";
            pic_Ancienne.Size = new System.Drawing.Size(75, 28);
            pic_Ancienne.TabIndex = 9;
            pic_Ancienne.TabStop = false;
            // 
            // pic_Nouvelle
            // 
            pic_Nouvelle.Anchor = AnchorStyles.Right;
            pic_Nouvelle.BorderStyle = BorderStyle.FixedSingle;
            pic_Nouvelle.Location = new System.Drawing.Point(365, 118);
            pic_Nouvelle.Name = "pic_Nouvelle";
            pic_Nouvelle.Size = new System.Drawing.Size(75, 28);
            pic_Nouvelle.TabIndex = 10;
            pic_Nouvelle.TabStop = false;
            // 
            // lbl_Ancienne
            // 
            lbl_Ancienne.Anchor = AnchorStyles.Right;
            lbl_Ancienne.AutoSize = true;
            lbl_Ancienne.Location = new System.Drawing.Point(272, 90);
            lbl_Ancienne.Name = "lbl_Ancienne";
            lbl_Ancienne.Size = new System.Drawing.Size(22, 13);
            lbl_Ancienne.TabIndex = 11;
            lbl_Ancienne.Text = "xxx";
            // 
            // lbl_Nouvelle
            // 
            lbl_Nouvelle.Anchor = AnchorStyles.Right;
            lbl_Nouvelle.AutoSize = true;
            lbl_Nouvelle.Location = new System.Drawing.Point(273, 126);
            lbl_Nouvelle.Name = "lbl_Nouvelle";
            lbl_Nouvelle.Size = new System.Drawing.Size(22, 13);
            lbl_Nouvelle.TabIndex = 12;
            lbl_Nouvelle.Text = "xxx";
            // 
            // frmColorPicker
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(452, 243);
            Controls.Add(pic_Nouvelle);
            Controls.Add(pic_Ancienne);
            Controls.Add(btn_OK);
            Controls.Add(btn_Annuler);
            Controls.Add(pic_Dessin);
            Controls.Add(lbl_Ancienne);
            Controls.Add(lbl_Nouvelle);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmColorPicker";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            ((System.ComponentModel.ISupportInitialize)pic_Dessin).EndInit();
            ((System.ComponentModel.ISupportInitialize)pic_Ancienne).EndInit();
            ((System.ComponentModel.ISupportInitialize)pic_Nouvelle).EndInit();
            Activated += new EventHandler(frmColorPicker_Activated);
            ResumeLayout(false);
            PerformLayout();
        }

        internal PictureBox pic_Dessin;
        internal Button btn_OK;
        internal Button btn_Annuler;
        internal PictureBox pic_Ancienne;
        internal PictureBox pic_Nouvelle;
        internal Label lbl_Ancienne;
        internal Label lbl_Nouvelle;
    }
}
