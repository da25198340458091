using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Small notice at the bottom right of the working area (claAutoUpdate). It is created just
    /// below the working area; MovePopup, called by the owner's timer, slides it up, holds it, slides
    /// it down and then hides it, so the owner's timer sees it no longer visible and stops. MoveUp
    /// and MoveDown put it in view and out of view at once (download notice).
    /// </summary>
    public class frmPopUp : Form
    {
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

        private System.ComponentModel.IContainer components;

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.pic_Icone = new System.Windows.Forms.PictureBox();
            this.lbl_Titre = new System.Windows.Forms.Label();
            this.lbl_Texte = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pic_Icone)).BeginInit();
            this.SuspendLayout();
            // 
            // pic_Icone
            // 
            this.pic_Icone.Location = new System.Drawing.Point(8, 8);
            this.pic_Icone.Name = "pic_Icone";
            this.pic_Icone.Size = new System.Drawing.Size(32, 32);
            this.pic_Icone.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pic_Icone.TabIndex = 0;
            this.pic_Icone.TabStop = false;
            // 
            // lbl_Titre
            // 
            this.lbl_Titre.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.lbl_Titre.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold);
            this.lbl_Titre.Location = new System.Drawing.Point(48, 8);
            this.lbl_Titre.Name = "lbl_Titre";
            this.lbl_Titre.Size = new System.Drawing.Size(194, 16);
            this.lbl_Titre.TabIndex = 1;
            // 
            // lbl_Texte
            // 
            this.lbl_Texte.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.lbl_Texte.Location = new System.Drawing.Point(48, 26);
            this.lbl_Texte.Name = "lbl_Texte";
            this.lbl_Texte.Size = new System.Drawing.Size(194, 56);
            this.lbl_Texte.TabIndex = 2;
            // 
            // frmPopUp
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Info;
            this.ClientSize = new System.Drawing.Size(250, 90);
            this.Controls.Add(this.pic_Icone);
            this.Controls.Add(this.lbl_Titre);
            this.Controls.Add(this.lbl_Texte);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmPopUp";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.TopMost = true;
            ((System.ComponentModel.ISupportInitialize)(this.pic_Icone)).EndInit();
            this.ResumeLayout(false);
        }

        internal System.Windows.Forms.PictureBox pic_Icone;
        internal System.Windows.Forms.Label lbl_Titre;
        internal System.Windows.Forms.Label lbl_Texte;

        // Pas de déplacement par tic et durée d'affichage en tics (30 ms par tic chez claAutoUpdate : 3 s)
        private const int PAS_DEPLACEMENT = 10;
        private const int NB_TICS_AFFICHAGE = 100;

        private bool _Descente = false;
        private int _NbTics = 0;

        public frmPopUp() : base()
        {
            InitializeComponent();
            pic_Icone.Image = SystemIcons.Information.ToBitmap();
            Rectangle l_Zone = Screen.PrimaryScreen.WorkingArea;
            Location = new Point(l_Zone.Right - Width - 8, l_Zone.Bottom);
        }

        public string Titre
        {
            set { lbl_Titre.Text = value; }
        }

        public string Texte
        {
            set { lbl_Texte.Text = value; }
        }

        public void SetIconWarning()
        {
            pic_Icone.Image = SystemIcons.Warning.ToBitmap();
        }

        /// <summary>
        /// No internet picture is to be had without art of its own: the application icon stands
        /// for it.
        /// </summary>
        public void SetIconInternet()
        {
            pic_Icone.Image = SystemIcons.Application.ToBitmap();
        }

        public void SetHeight(int p_Hauteur)
        {
            Height = p_Hauteur;
        }

        /// <summary>
        /// Met la fenêtre en vue d'un coup.
        /// </summary>
        public void MoveUp()
        {
            Top = Screen.PrimaryScreen.WorkingArea.Bottom - Height;
            Refresh();
        }

        /// <summary>
        /// Sort la fenêtre de la vue d'un coup et la cache.
        /// </summary>
        public void MoveDown()
        {
            Top = Screen.PrimaryScreen.WorkingArea.Bottom;
            Hide();
        }

        /// <summary>
        /// One step of the run: up until fully in view, NB_TICS_AFFICHAGE steps in place, down until
        /// out of view, then hidden.
        /// </summary>
        public void MovePopup()
        {
            int l_Bas = Screen.PrimaryScreen.WorkingArea.Bottom;
            if (!_Descente)
            {
                if (Top > l_Bas - Height)
                {
                    Top = Math.Max(Top - PAS_DEPLACEMENT, l_Bas - Height);
                }
                else
                {
                    _NbTics += 1;
                    if (_NbTics >= NB_TICS_AFFICHAGE)
                        _Descente = true;
                }
            }
            else if (Top < l_Bas)
            {
                Top = Math.Min(Top + PAS_DEPLACEMENT, l_Bas);
            }
            else
            {
                Hide();
            }
        }
    }
}
