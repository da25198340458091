/*
 * Hatch-pattern picker dialog: it draws a "no pattern" bar above a 7-row by 6-column grid of hatch
 * swatches, lets the user pick one by clicking, and previews the current and chosen patterns side
 * by side. The caller must call Formulaire_Configurer before showing the form, because it fills
 * the matrix, sets the starting pattern and computes the grid origin that both painting and
 * hit-testing read. Painting and click detection use the same origin, square size and spacing, so
 * a click always maps to the swatch drawn under it. The value -1 stands for "no pattern"
 * throughout, and the pick is read from MotifChoisi once the dialog closes.
 */
using Microsoft.VisualBasic.CompilerServices;

using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace CalreVo.Kernel
{
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public class frmHatchPicker : Form
    {
		private System.ComponentModel.IContainer components;
		
		// Remplace la méthode Dispose pour nettoyer la liste des composants.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && ((object)components != null))
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		
        internal PictureBox pic_Dessin;
        internal Button btn_OK;
        internal Button btn_Annuler;
        internal PictureBox pic_Ancien;
        internal PictureBox pic_Nouveau;
        internal Label lbl_Ancienne;
        internal Label lbl_Nouvelle;
		[System.Diagnostics.DebuggerStepThrough()]
		
        private void InitializeComponent()
		{
			this.pic_Dessin = new System.Windows.Forms.PictureBox();
			this.pic_Dessin.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PicDessin_MouseDown);
			this.pic_Dessin.Paint += new System.Windows.Forms.PaintEventHandler(this.Pic_Dessin_Paint);
			this.btn_OK = new System.Windows.Forms.Button();
			this.btn_OK.Click += new System.EventHandler(this.btn_OK_Click);
			this.btn_Annuler = new System.Windows.Forms.Button();
			this.btn_Annuler.Click += new System.EventHandler(this.btn_Annuler_Click);
			this.pic_Ancien = new System.Windows.Forms.PictureBox();
			this.pic_Ancien.Paint += new System.Windows.Forms.PaintEventHandler(this.pic_ancien_Paint);
			this.pic_Nouveau = new System.Windows.Forms.PictureBox();
			this.pic_Nouveau.Paint += new System.Windows.Forms.PaintEventHandler(this.pic_nouveau_Paint);
			this.lbl_Ancienne = new System.Windows.Forms.Label();
			this.lbl_Nouvelle = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.pic_Dessin)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pic_Ancien)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pic_Nouveau)).BeginInit();
			this.SuspendLayout();
			//
			//pic_Dessin
			//
			this.pic_Dessin.BackColor = System.Drawing.Color.White;
			this.pic_Dessin.Location = new System.Drawing.Point(12, 12);
			this.pic_Dessin.Name = "pic_Dessin";
			this.pic_Dessin.Size = new System.Drawing.Size(181, 225);
			this.pic_Dessin.TabIndex = 0;
			this.pic_Dessin.TabStop = false;
			//
			//btn_OK
			//
			this.btn_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btn_OK.BackColor = System.Drawing.SystemColors.Control;
			this.btn_OK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btn_OK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btn_OK.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn_OK.ForeColor = System.Drawing.SystemColors.ControlText;
			this.btn_OK.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btn_OK.Location = new System.Drawing.Point(219, 214);
			this.btn_OK.Name = "btn_OK";
			this.btn_OK.Size = new System.Drawing.Size(75, 23);
			this.btn_OK.TabIndex = 7;
			this.btn_OK.Text = "OK";
			this.btn_OK.UseVisualStyleBackColor = false;
			//
			//btn_Annuler
			//
			this.btn_Annuler.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.btn_Annuler.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btn_Annuler.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btn_Annuler.Location = new System.Drawing.Point(309, 214);
			this.btn_Annuler.Name = "btn_Annuler";
			this.btn_Annuler.Size = new System.Drawing.Size(75, 23);
			this.btn_Annuler.TabIndex = 8;
			this.btn_Annuler.Text = "Annuler";
			//
			//pic_Ancien
			//
			this.pic_Ancien.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pic_Ancien.Location = new System.Drawing.Point(304, 82);
			this.pic_Ancien.Name = "pic_Ancien";
			this.pic_Ancien.Size = new System.Drawing.Size(75, 28);
			this.pic_Ancien.TabIndex = 9;
			this.pic_Ancien.TabStop = false;
			//
			//pic_Nouveau
			//
			this.pic_Nouveau.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pic_Nouveau.Location = new System.Drawing.Point(304, 118);
			this.pic_Nouveau.Name = "pic_Nouveau";
			this.pic_Nouveau.Size = new System.Drawing.Size(75, 28);
			this.pic_Nouveau.TabIndex = 10;
			this.pic_Nouveau.TabStop = false;
			//
			//lbl_Ancienne
			//
			this.lbl_Ancienne.AutoSize = true;
			this.lbl_Ancienne.Location = new System.Drawing.Point(211, 90);
			this.lbl_Ancienne.Name = "lbl_Ancienne";
			this.lbl_Ancienne.Size = new System.Drawing.Size(22, 13);
			this.lbl_Ancienne.TabIndex = 11;
			this.lbl_Ancienne.Text = "xxx";
			//
			//lbl_Nouvelle
			//
			this.lbl_Nouvelle.AutoSize = true;
			this.lbl_Nouvelle.Location = new System.Drawing.Point(211, 126);
			this.lbl_Nouvelle.Name = "lbl_Nouvelle";
			this.lbl_Nouvelle.Size = new System.Drawing.Size(22, 13);
			this.lbl_Nouvelle.TabIndex = 12;
			this.lbl_Nouvelle.Text = "xxx";
			//
			//frmHatchPicker
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(395, 249);
			this.Controls.Add(this.pic_Nouveau);
			this.Controls.Add(this.pic_Ancien);
			this.Controls.Add(this.btn_OK);
			this.Controls.Add(this.btn_Annuler);
			this.Controls.Add(this.pic_Dessin);
			this.Controls.Add(this.lbl_Ancienne);
			this.Controls.Add(this.lbl_Nouvelle);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.KeyPreview = true;
			this.Name = "frmHatchPicker";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			((System.ComponentModel.ISupportInitialize)(this.pic_Dessin)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pic_Ancien)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pic_Nouveau)).EndInit();
			this.Activated += new System.EventHandler(this.frmColorPicker_Activated);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		
		/// <summary>
		/// Text lookup object created in Formulaire_Initialiser; Formulaire_Localiser uses it to
		/// fill every visible caption.
		/// </summary>
		private ClaLocalisation _Local;
		
		/// <summary>
		/// Chosen and original pattern as HatchStyle integers, with -1 for "no pattern"; the grid,
		/// the previews and the highlight colours all read these two fields.
		/// </summary>
		private int _MotifChoisi;
		private int _MotifAncien;
		/// <summary>
		/// Square size and gap in pixels, and the top-left corner of the whole layout inside
		/// pic_Dessin, all set by Formulaire_Configurer.
		/// </summary>
		private int _LargeurCarre;
		private int _EspacementCarres;
		private int _X_Depart;
		private int _Y_Depart;
		private string _Text_Sans_Motif;
		/// <summary>
		/// Centres the "no pattern" caption on one line and cuts it with an ellipsis when it is too
		/// long for the bar.
		/// </summary>
		private StringFormat _TextFormat;
		private const int MAX_MOTIF = 52;

		/// <summary>
		/// Swatch grid indexed [row, column], 7 rows of 6 HatchStyle values, filled by
		/// f_Remplir_Matrice.
		/// </summary>
		private int[,] _MatriceMotif = new int[7, 6];
		
        /// <summary>
        /// When "no pattern" is chosen this returns -1 cast to HatchStyle, so callers must test for
        /// that value before building a brush from it.
        /// </summary>
        public HatchStyle MotifChoisi
		{
			get
			{
				return (HatchStyle)_MotifChoisi;
			}
		}

		public frmHatchPicker()
		{
			
            // Controls must exist before Formulaire_Initialiser runs, because localisation writes
            // their captions.
            InitializeComponent();
            Formulaire_Initialiser();
		}

        protected override void OnKeyDown(KeyEventArgs e)
        {
            // KeyPreview is on, so Escape reaches this handler even while a button has focus; it
            // closes with Abort, the same result as Annuler.
            if (e.KeyCode == Keys.Escape)
            {
                DialogResult = System.Windows.Forms.DialogResult.Abort;
            }
        }

		private void frmColorPicker_Activated(object sender, EventArgs e)
		{
			// Keeps the dialog inside the working area of the screen that holds its top-centre
			// point. Right and bottom are clamped first, so when the form is larger than the
			// working area the later left and top checks win and its top-left corner stays
			// visible.
			Point Position = this.Location;
			Position.X = (int)Math.Round(Position.X + this.Width / 2.0);
			
			var Ecran = Screen.FromPoint(Position);
			if (Ecran == null)
			{
				Ecran = Screen.PrimaryScreen;
			}

			if (this.Left + this.Width > Ecran.WorkingArea.Right)
			{
				this.Left = Ecran.WorkingArea.Right - this.Width;
			}
			
			if (this.Top + this.Height > Ecran.WorkingArea.Bottom)
			{
				this.Top = Ecran.WorkingArea.Bottom - this.Height;
			}
			
			if (this.Left < Ecran.WorkingArea.Left)
			{
				this.Left = Ecran.WorkingArea.Left;
			}

			if (this.Top < Ecran.WorkingArea.Top)
			{
				this.Top = Ecran.WorkingArea.Top;
			}
		}
		
		private void Formulaire_Initialiser()
		{
			_Local = new ClaLocalisation("calrevo.kernel.renbetec");
			Formulaire_Localiser();
			
			_TextFormat = new StringFormat();
			_TextFormat.Alignment = StringAlignment.Center;
			_TextFormat.LineAlignment = StringAlignment.Center;
			_TextFormat.Trimming = StringTrimming.EllipsisCharacter;
			_TextFormat.FormatFlags = StringFormatFlags.NoWrap;
		}
		
		private void Formulaire_Localiser()
		{
			// Each GetText call passes a key and a French default caption.
			Text = _Local.GetText(0, "_#0018", "Choix d'un motif de hachurage");
			btn_OK.Text = _Local.GetText(0, "_#0160", "OK");
			btn_Annuler.Text = _Local.GetText(0, "_#0161", "Annuler");
			lbl_Nouvelle.Text = _Local.GetText(0, "_#0019", "Motif choisi") + " :";
			lbl_Ancienne.Text = _Local.GetText(0, "_#0020", "Motif courant") + " :";
			_Text_Sans_Motif = _Local.GetText(0, "_#0021", "Sans motif");
		}
		
		public void Formulaire_Configurer(HatchStyle p_Motif)
		{
			// The matrix has to be filled before the lookup below, because that lookup searches
			// it.
			f_Remplir_Matrice();
			
			// A pattern missing from the grid is treated as "no pattern", so the dialog never
			// starts on a swatch it cannot show.
			if (f_Existe_dans_Matrice((int)p_Motif))
			{
				_MotifAncien = (int)p_Motif;
			}
			else
			{
				_MotifAncien = -1;
			}

			_MotifChoisi = _MotifAncien;
			pic_Ancien.Refresh();
			pic_Nouveau.Refresh();
			_LargeurCarre = 20;
			_EspacementCarres = 6;
			// With pic_Dessin at 181 by 225, the grid is 20*6+6*5 = 150 wide, so X = (181-150)/2 =
			// 15. Eight rows tall (the "no pattern" bar plus seven swatch rows) gives 20*8+6*7 =
			// 202, so Y = (225-202)/2 = 11.
			_X_Depart = (pic_Dessin.Width - (_LargeurCarre * 6 + _EspacementCarres * 5)) / 2;
			_Y_Depart = (pic_Dessin.Height - (_LargeurCarre * 8 + _EspacementCarres * 7)) / 2;
		}
		
		private void f_Remplir_Matrice()
		{
			_MatriceMotif[0, 0] = (int)HatchStyle.Percent05;
			_MatriceMotif[0, 1] = (int)HatchStyle.Percent10;
			_MatriceMotif[0, 2] = (int)HatchStyle.Percent20;
			_MatriceMotif[0, 3] = (int)HatchStyle.Percent25;
			_MatriceMotif[0, 4] = (int)HatchStyle.Percent30;
			_MatriceMotif[0, 5] = (int)HatchStyle.Percent40;

			_MatriceMotif[1, 0] = (int)HatchStyle.SmallConfetti;
			_MatriceMotif[1, 1] = (int)HatchStyle.LargeConfetti;
			_MatriceMotif[1, 2] = (int)HatchStyle.DashedHorizontal;
			_MatriceMotif[1, 3] = (int)HatchStyle.DashedVertical;
			_MatriceMotif[1, 4] = (int)HatchStyle.DashedUpwardDiagonal;
			_MatriceMotif[1, 5] = (int)HatchStyle.DashedDownwardDiagonal;
			
			_MatriceMotif[2, 0] = (int)HatchStyle.Horizontal;
			_MatriceMotif[2, 1] = (int)HatchStyle.LightHorizontal;
			_MatriceMotif[2, 2] = (int)HatchStyle.DarkHorizontal;
			_MatriceMotif[2, 3] = (int)HatchStyle.Vertical;
			_MatriceMotif[2, 4] = (int)HatchStyle.LightVertical;
			_MatriceMotif[2, 5] = (int)HatchStyle.DarkVertical;
			
			_MatriceMotif[3, 0] = (int)HatchStyle.LightUpwardDiagonal;
			_MatriceMotif[3, 1] = (int)HatchStyle.BackwardDiagonal;
			_MatriceMotif[3, 2] = (int)HatchStyle.WideUpwardDiagonal;
			_MatriceMotif[3, 3] = (int)HatchStyle.LightDownwardDiagonal;
			_MatriceMotif[3, 4] = (int)HatchStyle.ForwardDiagonal;
			_MatriceMotif[3, 5] = (int)HatchStyle.WideDownwardDiagonal;
			
			_MatriceMotif[4, 0] = (int)HatchStyle.DottedGrid;
			_MatriceMotif[4, 1] = (int)HatchStyle.Cross;
			_MatriceMotif[4, 2] = (int)HatchStyle.SmallGrid;
			_MatriceMotif[4, 3] = (int)HatchStyle.SmallCheckerBoard;
			_MatriceMotif[4, 4] = (int)HatchStyle.LargeCheckerBoard;
			_MatriceMotif[4, 5] = (int)HatchStyle.Plaid;
			
			_MatriceMotif[5, 0] = (int)HatchStyle.DottedDiamond;
			_MatriceMotif[5, 1] = (int)HatchStyle.OutlinedDiamond;
			_MatriceMotif[5, 2] = (int)HatchStyle.DiagonalCross;
			// This cell holds the constant rather than a named member; the HatchBrush cast in
			// f_Dessiner_Un_Motif turns it into a HatchStyle like every other cell.
			_MatriceMotif[5, 3] = MAX_MOTIF;
			_MatriceMotif[5, 4] = (int)HatchStyle.Divot;
			_MatriceMotif[5, 5] = (int)HatchStyle.Sphere;
			
			_MatriceMotif[6, 0] = (int)HatchStyle.HorizontalBrick;
			_MatriceMotif[6, 1] = (int)HatchStyle.DiagonalBrick;
			_MatriceMotif[6, 2] = (int)HatchStyle.Shingle;
			_MatriceMotif[6, 3] = (int)HatchStyle.Weave;
			_MatriceMotif[6, 4] = (int)HatchStyle.Wave;
			_MatriceMotif[6, 5] = (int)HatchStyle.ZigZag;
		}
		
		private bool f_Existe_dans_Matrice(int p_Motif)
		{
			bool Reponse = false;
			short i;
			short j;
			
			// -1 ("no pattern") is always accepted. Otherwise it returns true when the value sits
			// in any cell; break leaves only the inner loop, which does not change the result.
			if (p_Motif == -1)
			{
				Reponse = true;
			}
			else
			{
				for (i = 0; i <= _MatriceMotif.GetUpperBound(0); i++)
				{
					for (j = 0; j <= _MatriceMotif.GetUpperBound(1); j++)
					{
						if (_MatriceMotif[i, j] == p_Motif)
						{
							Reponse = true;
							break;
						}
					}
				}
			}
			
			return Reponse;
		}
		
		private void f_Dessiner_Motifs(PaintEventArgs e)
		{
			short i;
			short j;
			
			f_Dessiner_Rectangle_Sans_Motif(e.Graphics);
			
			for (i = 0; i <= _MatriceMotif.GetUpperBound(0); i++)
			{
				for (j = 0; j <= _MatriceMotif.GetUpperBound(1); j++)
				{
					// Arguments go column first and row second, because f_Dessiner_Un_Motif takes
					// the horizontal index first.
					f_Dessiner_Un_Motif(j, i, _MatriceMotif[i, j], e.Graphics);
				}
			}
		}
		
		private void f_Dessiner_Rectangle_Sans_Motif(Graphics g)
		{
			Rectangle Rectangle_Depart = default(Rectangle);
			Rectangle_Depart.X = _X_Depart;
			Rectangle_Depart.Y = _Y_Depart;
			// The bar spans the full grid width (150 px with the default sizes) and one square of
			// height, on the layout's first row.
			Rectangle_Depart.Width = _LargeurCarre * 6 + _EspacementCarres * 5;
			Rectangle_Depart.Height = _LargeurCarre;
			g.DrawRectangle(Pens.Black, Rectangle_Depart);
			
			// The chosen item is drawn dark blue and the original item light blue, with the chosen
			// one taking priority. A 3-pixel pen over the black outline makes the highlight stand
			// out.
			if (_MotifChoisi == -1)
			{
				g.DrawRectangle(new Pen(Color.DarkBlue, 3.0F), Rectangle_Depart);
			}
			else if (_MotifAncien == -1)
			{
				g.DrawRectangle(new Pen(Color.Blue, 3.0F), Rectangle_Depart);
			}
			else
			{
				g.DrawRectangle(Pens.Black, Rectangle_Depart);
			}
			
			g.DrawString(_Text_Sans_Motif, this.Font, Brushes.Black, Rectangle_Depart, _TextFormat);
		}
		
		private void f_Dessiner_Un_Motif(short i, short j, int p_Motif, Graphics g)
		{
			HatchBrush Pinceau;
			Rectangle Rectangle_Motif = default(Rectangle);
			
			Pinceau = new HatchBrush((HatchStyle)p_Motif, Color.Black, Color.White);
			
			// Row j sits one step lower than its index because row 0 of the layout is the "no
			// pattern" bar. With the default layout, column 2 of row 0 gets X = 15+26*2 = 67 and Y
			// = 11+26*1 = 37.
			Rectangle_Motif.X = _X_Depart + (_LargeurCarre + _EspacementCarres) * i;
			Rectangle_Motif.Y = _Y_Depart + (_LargeurCarre + _EspacementCarres) * (j + 1);
			Rectangle_Motif.Width = _LargeurCarre;
			Rectangle_Motif.Height = _LargeurCarre;
			
			g.FillRectangle(Pinceau, Rectangle_Motif);
			
			// Same priority as the "no pattern" bar: chosen is dark blue, then original is light
			// blue, then plain black.
			if (p_Motif == _MotifChoisi)
			{
				g.DrawRectangle(new Pen(Color.DarkBlue, 3.0F), Rectangle_Motif);
			}
			else if (p_Motif == _MotifAncien)
			{
				g.DrawRectangle(new Pen(Color.Blue, 3.0F), Rectangle_Motif);
			}
			else
			{
				g.DrawRectangle(Pens.Black, Rectangle_Motif);
			}
		}
		
		/// <summary>
		/// Returns (row, column) as Point.X and Point.Y, (-1, -1) for the "no pattern" bar, and
		/// (-2, -2) when the click falls in a gap or outside the grid.
		/// </summary>
		private Point f_Chercher_MotifClique(int p_X, int p_Y)
		{
			short i;
			short j;
			
			if (f_Souris_Dans_Sans_Motif(p_X, p_Y))
			{
				return new Point(-1, -1);
			}
			else
			{
				for (i = 0; i <= _MatriceMotif.GetUpperBound(0); i++)
				{
					for (j = 0; j <= _MatriceMotif.GetUpperBound(1); j++)
					{
						// The column goes first here too, matching the parameter order of
						// f_Souris_Dans_Motif.
						if (f_Souris_Dans_Motif(p_X, p_Y, j, i))
						{
							return new Point(i, j);
						}
					}
				}
			}
			
			return new Point(-2, -2);
		}
		
		private bool f_Souris_Dans_Sans_Motif(int p_X, int p_Y)
		{
			Rectangle Rectangle_Depart = default(Rectangle);
			Rectangle_Depart.X = _X_Depart;
			Rectangle_Depart.Y = _Y_Depart;
			Rectangle_Depart.Width = _LargeurCarre * 6 + _EspacementCarres * 5;
			Rectangle_Depart.Height = _LargeurCarre;
			
			if (Rectangle_Depart.Contains(p_X, p_Y))
			{
				return true;
			}
			
			return false;
		}
		
		private bool f_Souris_Dans_Motif(int p_X, int p_Y, short i, short j)
		{
			Rectangle Rectangle_Motif = default(Rectangle);
			// Must use the same formula as f_Dessiner_Un_Motif, otherwise clicks would select a
			// swatch other than the one drawn.
			Rectangle_Motif.X = _X_Depart + (_LargeurCarre + _EspacementCarres) * i;
			Rectangle_Motif.Y = _Y_Depart + (_LargeurCarre + _EspacementCarres) * (j + 1);
			Rectangle_Motif.Width = _LargeurCarre;
			Rectangle_Motif.Height = _LargeurCarre;
			
			if (Rectangle_Motif.Contains(p_X, p_Y))
			{
				return true;
			}
			
			return false;
		}
		
		private void f_Selectionner_Motif(int i, int j)
		{
			// i is the row returned by f_Chercher_MotifClique, and -1 means the "no pattern" bar.
			// After the value is stored, both the preview and the grid repaint so the highlight
			// moves.
			if (i == -1)
			{
				_MotifChoisi = -1;
			}
			else
			{
				_MotifChoisi = _MatriceMotif[i, j];
			}
			
			pic_Nouveau.Refresh();
			pic_Dessin.Refresh();
		}
		
		private void PicDessin_MouseDown(object sender, MouseEventArgs e)
		{
			
			Point Le_Point = f_Chercher_MotifClique(e.X, e.Y);
			short i = (short)Le_Point.X;
			short j = (short)Le_Point.Y;
			
			// -2 means nothing was hit, so the selection is left unchanged.
			if (i > -2)
			{
				f_Selectionner_Motif(i, j);
				
				// The first click of a double click has already made the selection, so the second
				// click confirms it as if OK had been pressed.
				if (e.Clicks == 2)
				{
					btn_OK_Click(sender, e);
				}
			}
		}
		
		private void pic_ancien_Paint(object sender, PaintEventArgs e)
		{
			Brush Pinceau;
			
			// "No pattern" is previewed as plain white; any other value becomes a black-on-white
			// hatch.
			if (_MotifAncien == -1)
			{
				Pinceau = new SolidBrush(Color.White);
			}
			else
			{
				Pinceau = new HatchBrush((HatchStyle)_MotifAncien, Color.Black, Color.White);
			}
			
			e.Graphics.FillRectangle(Pinceau, pic_Ancien.ClientRectangle);
		}
		
		private void pic_nouveau_Paint(object sender, PaintEventArgs e)
		{
			Brush Pinceau;
			
			if (_MotifChoisi == -1)
			{
				Pinceau = new SolidBrush(Color.White);
			}
			else
			{
				Pinceau = new HatchBrush((HatchStyle)_MotifChoisi, Color.Black, Color.White);
			}
			
			e.Graphics.FillRectangle(Pinceau, pic_Nouveau.ClientRectangle);
		}
		
		private void Pic_Dessin_Paint(object sender, PaintEventArgs e)
		{
			f_Dessiner_Motifs(e);
		}

		private void btn_OK_Click(object sender, EventArgs e)
		{
			// Setting DialogResult closes a modal dialog, and the caller then reads MotifChoisi.
			DialogResult = System.Windows.Forms.DialogResult.OK;
			
		}
		
		private void btn_Annuler_Click(object sender, EventArgs e)
		{
			// Cancel reports Abort, the same value as the Escape key.
			DialogResult = System.Windows.Forms.DialogResult.Abort;
			
		}
		
	}
}
