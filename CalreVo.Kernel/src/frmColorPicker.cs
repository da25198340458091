/*
 * Shows a modal colour picker: a honeycomb of 127 hexagons, 13 rows of 7 to 13 cells, painted from
 * a palette, with previews of the current and the chosen colour. Formulaire_Configurer must run
 * before the form is shown, because it stores the palette and fills the colour matrix that
 * painting and clicking both read. Painting fills every cell, then outlines the cells holding the
 * two preview colours. A mouse press is hit-tested against each hexagon's centre, stores the
 * palette colour of that cell in CouleurChoisie and repaints; a double press also confirms. OK
 * sets DialogResult.OK, while Escape and Annuler set Abort.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    partial class frmColorPicker : Form
    {
        /// <summary>
        /// Supplies the form's texts, falling back to the French defaults passed to GetText.
        /// </summary>
        ClaLocalisation _Local;

        /// <summary>
        /// Starts as the palette colour nearest the caller's colour; changes on each cell click and
        /// is read by the caller once the dialog closes.
        /// </summary>
        Color _CouleurChoisie;
        public Color CouleurChoisie
        {
            get
            {
                return _CouleurChoisie;
            }
        }
        /// <summary>
        /// Row-major colour grid, [row, column], both 0-based. Cells the palette does not fill stay
        /// white.
        /// </summary>
        Color[,] _MatriceCouleurs = new Color[13, 13];
        /// <summary>
        /// Per-row indent in half-hexagon steps; row i holds 13 - _Decalage[i-1] cells, so row 1
        /// has 7, row 7 has 13 and row 13 has 7.
        /// </summary>
        int[] _Decalage = {6, 5, 4, 3, 2, 1, 0, 1, 2, 3, 4, 5, 6};
        float _XScaleFactor = 1;
        float _YScaleFactor = 1;

        claPalette _oPalette;

        /// <summary>
        /// Hexagon size unit in pixels: 3 by default, 4 on scaled displays. Every cell coordinate
        /// is a multiple of it.
        /// </summary>
        int _UniteCalcul;

        public frmColorPicker()
        {
            InitializeComponent();
            // Must follow InitializeComponent, because localisation writes to the buttons and
            // labels created there.
            Formulaire_Initialiser();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            // KeyPreview is set in the designer, so Escape reaches the form even when a button has
            // focus.
            if (e.KeyCode == Keys.Escape)
            {
                this.DialogResult = DialogResult.Abort;
            }
        }

        private void frmColorPicker_Activated(object sender, EventArgs e)
        {
            Screen Ecran;
            // Uses the middle of the top edge to choose the screen, then keeps the whole form
            // inside that screen's working area.
            System.Drawing.Point p = this.Location;
            p.X = (int)Math.Round(p.X + this.Width / 2.0);
            Ecran = Screen.FromPoint(p);
            if (Ecran is null)
                Ecran = Screen.PrimaryScreen;
            if (this.Left + this.Width > Ecran.WorkingArea.Right)
                this.Left = Ecran.WorkingArea.Right - this.Width;
            if (this.Top + this.Height > Ecran.WorkingArea.Bottom)
                this.Top = Ecran.WorkingArea.Bottom - this.Height;
            // Left and top are clamped after right and bottom, so a form larger than the working
            // area keeps its top-left corner visible.
            if (this.Left < Ecran.WorkingArea.Left)
                this.Left = Ecran.WorkingArea.Left;
            if (this.Top < Ecran.WorkingArea.Top)
                this.Top = Ecran.WorkingArea.Top;
        }

        #region "Formulaire"

        /// <summary>
        /// Initialisation du formulaire
        /// </summary>
        private void Formulaire_Initialiser()
        {
            _Local = new ClaLocalisation("calrevo.kernel.renbetec");
            // On charge les textes du formulaire
            Formulaire_Localiser();
        }

        /// <summary>
        /// Localisation du formulaire
        /// </summary>
        private void Formulaire_Localiser()
        {
            Text = _Local.GetText(0, "_#0015", "Choix d'une couleur");
            btn_OK.Text = _Local.GetText(0, "_#0160", "OK");
            btn_Annuler.Text = _Local.GetText(0, "_#0161", "Annuler");
            lbl_Nouvelle.Text = _Local.GetText(0, "_#0016", "Couleur choisie") + " :";
            lbl_Ancienne.Text = _Local.GetText(0, "_#0017", "Couleur courante") + " :";
        }

        /// <summary>
        /// Configure le formulaire
        /// </summary>
        /// <param name="p_Palette"></param>
        /// <param name="p_Color"></param>
        public void Formulaire_Configurer(claPalette p_Palette, Color p_Color)
        {
            _oPalette = p_Palette;
            f_Remplir_Matrice();
            // The palette is keyed by ARGB value, so a colour that differs only in alpha is not
            // found here.
            if (p_Palette.Couleurs.ContainsKey(p_Color.ToArgb()))
            {
                // Si la couleur fait partie de la palette alors les 2 pictures box sont égaux
                _CouleurChoisie = p_Color;
            }
            else
            {
                // Sinon on prend la couleur approximative
                _CouleurChoisie = _oPalette.GetCouleurApprochante(p_Color).Color;
            }
            // Both previews start equal, so the first paint outlines a single cell.
            pic_Ancienne.BackColor = _CouleurChoisie;
            pic_Nouvelle.BackColor = _CouleurChoisie;

            _UniteCalcul = 3;
            Form formulaire = this;
            SystemTools.SetScaleFactor(ref formulaire, ref _XScaleFactor, ref _YScaleFactor);
            // Example: a factor of 1.25 gives a unit of 4 and a growth of round(16.25) = 16 pixels
            // for the form and the drawing box.
            if (_XScaleFactor > 1)
            {
                _UniteCalcul = 4;
                int newWith = (int)Math.Round(13 * _XScaleFactor);
                this.Width += newWith;
                this.Height += newWith;
                pic_Dessin.Width += newWith;
                pic_Dessin.Height += newWith;
            }
        }
        #endregion


        #region "Gestion dessin"

        private void Pic_Dessin_Paint(object sender, PaintEventArgs e)
        {
            f_Dessiner_Hexagones(e);
        }

        private void f_Dessiner_Hexagones(PaintEventArgs e)
        {
            int lig_Temp = 0;
            int col_Temp = 0;
            int lig_Temp2 = 0;
            int col_Temp2 = 0;
            // Rows are walked top-down and cells left to right. When several cells hold the same
            // colour, the last one found is outlined.
            for (int i = 1, loopTo = 13; i <= loopTo; i++)
            {
                var c = 13 - _Decalage[i - 1];
                for (int j = 1, loopTo1 = c; j <= loopTo1; j++)
                {
                    // Génération d'un hexagone
                    f_Dessiner_Un_Hexagone((short)i, (short)j, e);
                    // Controle d'une éventuelle couleur anciennement choisie
                    if (_MatriceCouleurs[i - 1, j - 1] == pic_Ancienne.BackColor)
                    {
                        lig_Temp = i;
                        col_Temp = j;
                    }

                    // Controle d'une éventuelle couleur nouvellement choisie
                    else if (_MatriceCouleurs[i - 1, j - 1] == pic_Nouvelle.BackColor)
                    {
                        lig_Temp2 = i;
                        col_Temp2 = j;
                    }
                }
            }
            // S'il y a une couleur choisie alors il y a une sélection à redessiner
            if (lig_Temp2 > 0)
                f_Dessiner_Un_Contour((short)lig_Temp2, (short)col_Temp2, e);
            // S'il y a une couleur courante alors il y en a une à redessiner
            if (lig_Temp > 0)
                f_Dessiner_Un_Contour((short)lig_Temp, (short)col_Temp, e);
        }

        private void f_Dessiner_Un_Hexagone(short i, short j, PaintEventArgs e)
        {
            // Each call rebuilds the geometry from the row, column and unit, so drawing and
            // hit-testing always agree.
            var ohex = new ClaHexagone(i, j, _UniteCalcul, _Decalage);
            var oPt = new System.Drawing.Point[] { ohex.P1, ohex.P2, ohex.P3, ohex.P4, ohex.P5, ohex.P6 };
            var oBrush = new SolidBrush(_MatriceCouleurs[i - 1, j - 1]);
            e.Graphics.FillPolygon(oBrush, oPt);
        }

        private void f_Dessiner_Un_Contour(short i, short j, PaintEventArgs e)
        {
            var ohex = new ClaHexagone(i, j, _UniteCalcul, _Decalage);
            var oPt = new System.Drawing.Point[] { ohex.P1, ohex.P2, ohex.P3, ohex.P4, ohex.P5, ohex.P6 };
            var oPen = new Pen(Color.Black);
            e.Graphics.DrawPolygon(oPen, oPt);
        }

        private void PicDessin_MouseDown(object sender, MouseEventArgs e)
        {
            var coord = f_Chercher_HexagoneClique(e.X, e.Y);
            // X holds the row and Y the column, both 1-based; a miss returns -1.
            var lig = (short)coord.X;
            var col = (short)coord.Y;
            if (lig > -1)
            {
                f_Selectionner_Couleur(lig, col);
                pic_Dessin.Refresh();
                // The first press of a double click has already selected this cell, so the second
                // only confirms it.
                if (e.Clicks == 2)
                    btn_OK_Click(sender, e);
            }
        }

        /// <summary>
        /// The first cell whose circle contains the point wins. Neighbours on adjacent rows lie
        /// about 5.83 units apart, less than twice the 3-unit radius, so in their overlap the upper
        /// row is chosen.
        /// </summary>
        private Point f_Chercher_HexagoneClique(int p_X, int p_Y)
        {
            for (short i = 1; i <= 13; i++)
            {
                short c = Convert.ToInt16(13 - _Decalage[i - 1]);
                for (short j = 1, loopTo = c; j <= loopTo; j++)
                {
                    if (f_Souris_DansHexagone(p_X, p_Y, i, j) == true)
                        return new Point(i, j);
                }
            }
            return new Point(-1, -1);
        }

        private int f_Distance_Souris_Centre(int p_x, int p_y, short p_i, short p_j)
        {
            var oHex = new ClaHexagone(p_i, p_j, _UniteCalcul, _Decalage);
            var delta_x = p_x - oHex.Centre.X;
            var delta_y = p_y - oHex.Centre.Y;
            // Squares and root are each rounded. Example: dx = 6, dy = 6 gives sqrt(72) = 8.49,
            // rounded to 8, which is under the radius of 9 at unit 3.
            int delta_X2 = (int)Math.Round(Math.Pow(delta_x, 2.0));
            int delta_Y2 = (int)Math.Round(Math.Pow(delta_y, 2.0));
            return (int)Math.Round(Math.Sqrt(delta_X2 + delta_Y2));
        }

        private bool f_Souris_DansHexagone(int p_X, int p_Y, short p_i, short p_j)
        {
            // Strict comparison: a point exactly midway between two side-by-side centres, 3 units
            // from each, belongs to neither, so the press does nothing.
            if (f_Distance_Souris_Centre(p_X, p_Y, p_i, p_j) < 3 * _UniteCalcul)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        private void f_Selectionner_Couleur(short p_i, short p_j)
        {
            // The cell indices are 1-based, while the palette lookup takes the 0-based PickerX and
            // PickerY.
            _CouleurChoisie = _oPalette.GetCouleurFromPicker(p_i - 1, p_j - 1).Color;
            pic_Nouvelle.BackColor = _CouleurChoisie;
        }
        #endregion

        #region "Fonctions"

        /// <summary>
        /// Remplit la matrice utilisé par le contrôle des couleurs
        /// </summary>
        private void f_Remplir_Matrice()
        {
            for (short i = 0; i <= 12; i++)
            {
                for (short j = 0; j <= 12; j++)
                {
                    // Reset first, so cells left over from an earlier call, or missing from the
                    // palette, show white.
                    _MatriceCouleurs[i, j] = Color.White;
                }
            }
            foreach (claCouleur Couleur in _oPalette.Couleurs.Values)
            {
                // When two palette entries share a picker position, the one enumerated last wins.
                _MatriceCouleurs[Couleur.PickerX, Couleur.PickerY] = Couleur.Color;
            }
        }
        #endregion

        #region "Zone boutons"

        /// <summary>
        /// Valide la couleur choisie et ferme le formulaire
        /// </summary>
        private void btn_OK_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Description d'un hexagone (Classe utilitaire)
        /// </summary>
        internal class ClaHexagone
        {
            /// <summary>
            /// Top-left of the hexagon's 6u by 7u bounding box, where u is the unit.
            /// </summary>
            public Point Origine;
            public Point P1;
            public Point P2;
            public Point P3;
            public Point P4;
            public Point P5;
            public Point P6;
            public Point Centre;

            /// <summary>
            /// Builds a pointy-top hexagon: P1 is the top vertex, and the points run clockwise to
            /// P6 on the upper left.
            /// </summary>
            public ClaHexagone(short i, short j, int p_UniteCalcul, int[] p_Decalage)
            {
                // Origine de l'hexagone :
                var x = Origine.X;
                var y = Origine.Y;
                f_GetOrigine(ref x, ref y, (short)p_UniteCalcul, p_Decalage, i, j);
                Origine.X = x;
                Origine.Y = y;
                // Centre de l'hexagone :
                var xArg = Centre.X;
                var yArg = Centre.Y;
                f_getCentre(ref xArg, ref yArg, (short)p_UniteCalcul, p_Decalage, Origine);
                Centre.X = xArg;
                Centre.Y = yArg;
                // 6 points de coordonnées :
                P1.X = Origine.X + 3 * p_UniteCalcul;
                P1.Y = Origine.Y;
                P2.X = Origine.X + 6 * p_UniteCalcul;
                P2.Y = Origine.Y + 2 * p_UniteCalcul;
                P3.X = Origine.X + 6 * p_UniteCalcul;
                P3.Y = Origine.Y + 5 * p_UniteCalcul;
                P4.X = Origine.X + 3 * p_UniteCalcul;
                P4.Y = Origine.Y + 7 * p_UniteCalcul;
                P5.X = Origine.X;
                P5.Y = Origine.Y + 5 * p_UniteCalcul;
                P6.X = Origine.X;
                P6.Y = Origine.Y + 2 * p_UniteCalcul;
            }

            private void f_GetOrigine(ref int X, ref int Y, short p_UniteCalcul, int[] p_Decalage, short i, short j)
            {
                // Columns are 6u apart, rows 5u apart, and each indent step is 3u (half a cell),
                // so the rows interlock. Example at u = 3: row 1, column 1 gives X = 9 + 54 = 63,
                // Y = 9; row 7, column 1 gives X = 9, Y = 99.
                X = 3 * p_UniteCalcul + p_Decalage[i - 1] * 3 * p_UniteCalcul + 6 * p_UniteCalcul * (j - 1);
                Y = 3 * p_UniteCalcul + 5 * p_UniteCalcul * (i - 1);
            }

            private void f_getCentre(ref int X, ref int Y, short p_UniteCalcul, int[] p_Decalage, Point p_Origine)
            {
                X = p_Origine.X + 3 * p_UniteCalcul;
                // Vertical middle of the 7u height, rounded: at u = 3 and origin Y = 9 this gives
                // round(19.5) = 20.
                Y = (int)Math.Round(p_Origine.Y + 7 * p_UniteCalcul / 2.0);
            }
        }

        private void btn_Annuler_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Abort;
        }
        #endregion
    }
}
