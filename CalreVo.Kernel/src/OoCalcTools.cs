/*
 * Static spreadsheet helpers: they turn numeric cell coordinates into A1-style range text and red,
 * green and blue components into one integer colour, and they define integer codes for alignment,
 * font weight and slant. Both range builders go through ColumnNumber_to_Letter. Color_to_Integer
 * passes the colour's red, green and blue channels to RGB_to_Integer and drops alpha.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace CalreVo.Kernel
{
    public class OoCalcTools
    {
        public const int cHAlign_Left = 1;
        public const int cHAlign_Center = 2;
        public const int cHAlign_Right = 3;

        public const int cVAlign_Top = 1;
        public const int cVAlign_Center = 2;
        public const int cVAlign_Bottom = 3;

        public const int cFontWeight_Thin = 50;
        public const int cFontWeight_Normal = 100;
        public const int cFontWeight_Bold = 150;
        public const int cFontWeight_Black = 200;

        public const int cFontSlant_None = 0;
        public const int cFontSlant_Italic = 2;

        private static int _GetFormatId_w_FormatId = 0;
        private static string _GetFormatId_w_Format = "";

        /// <summary>
        /// Renvoie une référence de plage sous la forme d'un texte (Ex : A1:AA55).
        /// </summary>
        public static string GetRangeText(int p_Cell1_Row, int p_Cell1_Column, int p_Cell2_Row, int p_Cell2_Column)
        {
            // Rows are appended as given, so they are 1-based here; a column outside 1..256 gives
            // an empty letter part, e.g. (1, 300, 2, 1) gives "1:A2".
            return ColumnNumber_to_Letter(p_Cell1_Column) + p_Cell1_Row.ToString() + ":" + ColumnNumber_to_Letter(p_Cell2_Column) + p_Cell2_Row.ToString();
        }


        /// <summary>
        /// Renvoie une référence de plage sous la forme d'un texte (Ex : A1:AA55).
        /// Base 0.
        /// </summary>
        public static string GetRangeTextBase0(int p_Cell1_Row, int p_Cell1_Column, int p_Cell2_Row, int p_Cell2_Column)
        {
            // Each coordinate is shifted from 0-based to 1-based before the same formatting, so
            // (0, 0, 1, 27) gives "A1:AB2".
            p_Cell1_Row++;
            p_Cell1_Column++;
            p_Cell2_Row++;
            p_Cell2_Column++;
            return ColumnNumber_to_Letter(p_Cell1_Column) + p_Cell1_Row.ToString() + ":" + ColumnNumber_to_Letter(p_Cell2_Column) + p_Cell2_Row.ToString();
        }



        /// <summary>
        /// Permet d'obtenir la lettre de la colonne sous la forme d'un texte 
        /// à partir du numéro de colonne.
        /// </summary>
        public static string ColumnNumber_to_Letter(int p_ColumnNumber)
        {
            // Only columns 1 through 256 are handled; 256 maps to "IV".
            if (p_ColumnNumber < 1 | p_ColumnNumber > 256)
            {
                return "";
            }
            else if (p_ColumnNumber <= 26)
            {
                return Microsoft.VisualBasic.Strings.Chr(64 + p_ColumnNumber).ToString();
            }
            else
            {
                // The first letter comes from the block of 26 ((n - 1) / 26) and the second from
                // the position inside it ((n - 1) % 26); 28 gives 27 / 26 = 1 → "A" and 27 % 26 =
                // 1 → "B", so "AB".
                return Convert.ToString(Microsoft.VisualBasic.Strings.Chr(64 + (int)((p_ColumnNumber - 1) / (double)26))) + Microsoft.VisualBasic.Strings.Chr(65 + (p_ColumnNumber - 1) % 26);
            }
        }

        #region FUNCTION Color_to_Integer
        public static int Color_to_Integer(System.Drawing.Color Color)
        {
            return RGB_to_Integer(Color.R, Color.G, Color.B);
        }
        #endregion

        #region FUNCTION RGB_to_Integer
        public static int RGB_to_Integer(int R, int G, int B)
        {
            string RStr = Convert.ToString(Microsoft.VisualBasic.Interaction.IIf(R != 0, R.ToString("x"), "00"));
            string GStr = Convert.ToString(Microsoft.VisualBasic.Interaction.IIf(G != 0, G.ToString("x"), "00"));
            string BStr = Convert.ToString(Microsoft.VisualBasic.Interaction.IIf(B != 0, B.ToString("x"), "00"));

            // Each channel becomes lowercase hex padded to two digits, and the three are read as
            // one hexadecimal number with red in the high byte: (255, 128, 0) gives "ff8000",
            // which is 16744448.
            return Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger("&H" + RStr.PadLeft(2, '0') + GStr.PadLeft(2, '0') + BStr.PadLeft(2, '0'));
        }
        #endregion
    }

}
