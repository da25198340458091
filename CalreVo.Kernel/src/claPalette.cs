using System;
using System.Collections.Generic;
using System.Drawing;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Palette of the hexagon colour picker (frmColorPicker): 127 colours keyed by ARGB, one per cell
    /// of its 13 rows of 7..13..7 hexagons (PickerX = row 0..12, PickerY = cell 0..12 in the row).
    /// The grid is a colour wheel: white in the centre cell, the hue turns with the angle around the
    /// centre, and the ring (0 to 6 cells away) darkens it, pure at ring 4 and dark on the edge.
    /// </summary>
    public class claPalette
    {
        private const int NB_LIGNES = 13;
        private const int RAYON = 6;

        private Dictionary<int, claCouleur> _Couleurs = new Dictionary<int, claCouleur>();

        public claPalette()
        {
            for (short i = 0; i < NB_LIGNES; i++)
            {
                // Same shift as frmColorPicker._Decalage: the row holds 13 - shift cells
                int l_Decalage = Math.Abs(i - RAYON);
                for (short j = 0; j < NB_LIGNES - l_Decalage; j++)
                {
                    // Place par rapport au centre : x en demi-largeurs d'hexagone (3 unités), y en lignes (5 unités)
                    int x = l_Decalage + 2 * j - 2 * RAYON;
                    int y = RAYON - i;
                    int l_Anneau = Math.Abs(y) + Math.Max(0, (Math.Abs(x) - Math.Abs(y)) / 2);
                    double l_Teinte = Math.Atan2(5.0 * y, 3.0 * x) * 180.0 / Math.PI;
                    if (l_Teinte < 0)
                        l_Teinte += 360.0;
                    Color l_Color = f_TSL_Vers_RVB(l_Teinte, 1.0 - l_Anneau / 8.0);
                    var oCouleur = new claCouleur(l_Color.R, l_Color.G, l_Color.B, i, j);
                    _Couleurs.Add(oCouleur.ARGB, oCouleur);
                }
            }
        }

        public Dictionary<int, claCouleur> Couleurs
        {
            get { return _Couleurs; }
        }

        /// <summary>
        /// Couleur de la palette la plus proche (distance dans l'espace RVB).
        /// </summary>
        public claCouleur GetCouleurApprochante(Color p_Color)
        {
            claCouleur oProche = null;
            int l_DistanceMin = int.MaxValue;
            foreach (claCouleur oCouleur in _Couleurs.Values)
            {
                int dR = oCouleur.Color.R - p_Color.R;
                int dV = oCouleur.Color.G - p_Color.G;
                int dB = oCouleur.Color.B - p_Color.B;
                int l_Distance = dR * dR + dV * dV + dB * dB;
                if (l_Distance < l_DistanceMin)
                {
                    l_DistanceMin = l_Distance;
                    oProche = oCouleur;
                }
            }
            return oProche;
        }

        /// <summary>
        /// Couleur de la case (ligne, case de la ligne) du sélecteur, comptées à partir de 0.
        /// </summary>
        public claCouleur GetCouleurFromPicker(int p_X, int p_Y)
        {
            foreach (claCouleur oCouleur in _Couleurs.Values)
            {
                if (oCouleur.PickerX == p_X && oCouleur.PickerY == p_Y)
                    return oCouleur;
            }
            return null;
        }

        /// <summary>
        /// Teinte (degrés) et luminosité (0..1) à saturation pleine vers RVB.
        /// </summary>
        private static Color f_TSL_Vers_RVB(double p_Teinte, double p_Luminosite)
        {
            double l_Chroma = 1.0 - Math.Abs(2.0 * p_Luminosite - 1.0);
            double l_Secteur = p_Teinte / 60.0;
            double l_X = l_Chroma * (1.0 - Math.Abs(l_Secteur % 2.0 - 1.0));
            double r = 0, v = 0, b = 0;
            switch ((int)l_Secteur % 6)
            {
                case 0: r = l_Chroma; v = l_X; break;
                case 1: r = l_X; v = l_Chroma; break;
                case 2: v = l_Chroma; b = l_X; break;
                case 3: v = l_X; b = l_Chroma; break;
                case 4: r = l_X; b = l_Chroma; break;
                default: r = l_Chroma; b = l_X; break;
            }
            double m = p_Luminosite - l_Chroma / 2.0;
            return Color.FromArgb((int)Math.Round((r + m) * 255), (int)Math.Round((v + m) * 255), (int)Math.Round((b + m) * 255));
        }
    }
}
