/*
 * Holds an option string made of 24-character parts of hexadecimal digits and reads or writes
 * values in it by 1-based character position. The constructors and the Ajouter methods keep its
 * length at 24 times NbParties, padding with '0' or truncating. Callers read and write raw
 * substrings, two-digit encoded values, or single bits of one hex digit. Every setter rebuilds the
 * whole string and ignores out-of-range positions, while the getters then return an empty string,
 * 0 or false.
 */
using System;
using System.Collections.Generic;
using System.Text;

using Microsoft.VisualBasic;

namespace CalreVo.Kernel
{
    public class claChaineOptions
    {
        private string _OPT;
        private int _NbParties;

        public claChaineOptions()
        {
            _OPT = "";
            _NbParties = 0;
        }

        public claChaineOptions(int p_NbParties)
        {
            // For example, 2 parts give 48 '0' characters.
            _OPT = new string('0', 24 * p_NbParties);
            _NbParties = p_NbParties;
        }

        public claChaineOptions(string p_OPT)
        {

            // A 30-character input gives 30/24+1 = 2 parts and is padded to 48 characters; an
            // empty string gives 0 parts and stays empty.
            if (p_OPT.Length % 24 == 0)
            {
                _NbParties = p_OPT.Length / 24;
                _OPT = p_OPT;
                return;
            }

            _NbParties = (p_OPT.Length / 24) + 1;
            _OPT = p_OPT.PadRight(24 * _NbParties, '0');

        }

        ~claChaineOptions()
        {

        }

        public string OPT
        {
            get
            {
                return _OPT;
            }
        }

        public int NbParties
        {
            get
            {
                return _NbParties;
            }
        }

        /// <summary>
        /// Longer input keeps only its first 24 characters; shorter input such as "A1" becomes "A1"
        /// followed by 22 zeros.
        /// </summary>
        public void AjouterPartie(string p_OPT)
        {

            if (p_OPT.Length > 24)
            {
                _OPT += p_OPT.Substring(0, 24);
            }
            else
            {
                _OPT += p_OPT.PadRight(24, '0');
            }
            _NbParties += 1;
        }

        public void AjouterTronconVide()
        {

            _OPT += new string('0', 24);
            _NbParties += 1;
        }

        /// <summary>
        /// Position 3 with length 4 returns characters 3 to 6 of the string.
        /// </summary>
        public string GetOptionString(int p_Position, int p_Longueur)
        {

            //La position +longueur doit être <= longueur de la chaine option

            if (p_Position < 1 | p_Position + p_Longueur - 1 > _OPT.Length)
            {
                return "";
            }

            return _OPT.Substring(p_Position - 1, p_Longueur);

        }

        /// <summary>
        /// p_Valeur should be p_Longueur characters long; any other length shifts everything after
        /// it and moves the part boundaries.
        /// </summary>
        public void SetOptionString(int p_Position, int p_Longueur, string p_Valeur)
        {

            //La position +longueur doit être <= longueur de la chaine option

            if (p_Position < 1 | p_Position + p_Longueur - 1 > _OPT.Length)
            {
                return;
            }

            string v_Nouvelle_OPT;

            if (p_Position == 1)
            {
                v_Nouvelle_OPT = p_Valeur + _OPT.Substring(p_Longueur);
            }
            else if (p_Position + p_Longueur - 1 == _OPT.Length)
            {
                v_Nouvelle_OPT = _OPT.Substring(0, p_Position - 1) + p_Valeur;
            }
            else
            {
                v_Nouvelle_OPT = _OPT.Substring(0, p_Position - 1) + p_Valeur + _OPT.Substring(p_Position + p_Longueur - 1);
            }

            _OPT = v_Nouvelle_OPT;
        }

        /// <summary>
        /// p_Num_Jeton is the position of the first of two hex digits. Stored values above 100,
        /// except 255, stand for steps of ten: hex 6E is 110, read as (110-100)*10+100 = 200.
        /// </summary>
        public int GetOptionJeton(int p_Num_Jeton)
        {
            //Les valeurs sont stockés du jeton 1 au jeton 2.40 par paire
            //La position du jeton doit être <= longueur de la chaine option
            if (p_Num_Jeton < 1 | p_Num_Jeton + 1 > _OPT.Length)
            {
                return 0;
            }

            int v_Valeur = NumerationTools.Convert_Hexa_To_Integer(_OPT.Substring(p_Num_Jeton - 1, 2));
            //Si valeur <= 100 alors on défini tel quel ou 255 alors on coupe
            if (v_Valeur <= 100 | v_Valeur == 255)
            {
                return v_Valeur;
            }
            else
            {
                //On retourne le chiffre stocké*10
                return (v_Valeur - 100) * 10 + 100;
            }
        }

        public void SetOptionJeton(int p_Num_Jeton, int p_Valeur)
        {

            if (p_Num_Jeton < 1 | p_Num_Jeton + 1 > _OPT.Length)
            {
                return;
            }

            //Si valeur <= 100 alors on défini tel quel
            string v_Nouvelle_OPT;
            int v_Hexa_Valeur;
            // Reverses GetOptionJeton: 205 gives 100 + floor(105/10) = 110, stored as 6E and read
            // back as 200, so values between steps round down to the lower ten, and 101 to 109
            // store as 100.
            if (p_Valeur <= 100 | p_Valeur == 255)
            {
                v_Hexa_Valeur = p_Valeur;
            }
            else
            {
                //On défini égale à 100 + au nombre arrondi à la dizaine inférieure /10
                v_Hexa_Valeur = (int)Math.Round((100 + Math.Floor((p_Valeur - 100d) / 10)));
            }

            string v_Valeur = NumerationTools.Convert_Integer_To_Hexa((uint)v_Hexa_Valeur, 2);

            if (p_Num_Jeton == 1)
            {
                v_Nouvelle_OPT = v_Valeur + _OPT.Substring(2);
            }
            else if (p_Num_Jeton + 1 == _OPT.Length)
            {
                v_Nouvelle_OPT = _OPT.Substring(0, p_Num_Jeton - 1) + v_Valeur;
            }
            else
            {
                v_Nouvelle_OPT = _OPT.Substring(0, p_Num_Jeton - 1) + v_Valeur + _OPT.Substring(p_Num_Jeton + 1);
            }

            _OPT = v_Nouvelle_OPT;

        }

        /// <summary>
        /// p_Bit 1 to 4 selects weight 1, 2, 4 or 8 within the single hex digit at p_Position; for
        /// digit 'A' (10), bits 2 and 4 read true.
        /// </summary>
        public bool GetOptionBool(int p_Position, int p_Bit)
        {
            //La position doit être >0 et <= longueur de la chaine option
            if (p_Position < 1 | p_Position > _OPT.Length)
            {
                return false;
            }

            //Le bit doit être >0 et <5
            if (p_Bit < 1 | p_Bit > 4)
            {
                return false;
            }

            // The "&H" prefix makes Conversion.Val parse the character as hexadecimal.
            int v_Valeur = (int)Math.Round(Conversion.Val("&H" + _OPT[(p_Position - 1)].ToString()));
            int v_Puissance = (int)Math.Round(Math.Pow(2, (p_Bit - 1)));

            if ((v_Valeur & v_Puissance) == v_Puissance)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public void SetOptionBool(int p_Position, int p_Bit, bool p_Valeur)
        {

            //La position doit être >0 et <= longueur de la chaine option
            if (p_Position < 1 | p_Position > _OPT.Length)
            {
                return;
            }

            //Le bit doit être >0 et <5
            if (p_Bit < 1 | p_Bit > 4)
            {
                return;
            }

            string v_Nouvelle_OPT;
            int v_Val_Int = (int)Math.Round(Conversion.Val("&H" + _OPT[(p_Position - 1)].ToString()));
            int v_Puissance = (int)Math.Round(Math.Pow(2, (p_Bit - 1)));

            // The current bit is read first, so setting a set bit or clearing a clear one leaves
            // the digit alone; digit '5' with bit 2 set becomes 7, written back as '7'.
            if (p_Valeur)
            {
                if (!GetOptionBool(p_Position, p_Bit))
                {
                    v_Val_Int += v_Puissance;
                }
            }
            else
            {
                if (GetOptionBool(p_Position, p_Bit))
                {
                    v_Val_Int -= v_Puissance;
                }
            }

            if (p_Position == 1)
            {
                // The new value stays between 0 and 15, so Conversion.Hex writes exactly one
                // uppercase digit and the length is kept.
                v_Nouvelle_OPT = Conversion.Hex(v_Val_Int) + _OPT.Substring(p_Position);
            }
            else if (p_Position == _OPT.Length)
            {
                v_Nouvelle_OPT = _OPT.Substring(0, p_Position - 1) + Conversion.Hex(v_Val_Int);
            }
            else
            {
                v_Nouvelle_OPT = _OPT.Substring(0, p_Position - 1) + Conversion.Hex(v_Val_Int) + _OPT.Substring(p_Position);
            }

            _OPT = v_Nouvelle_OPT;

        }

        /// <summary>
        /// Lists each two-character pair in steps of two from position 1 and draws a separator
        /// before position 25, where the second part starts. After each pair it appends the
        /// dictionary label whose key is that position as text, such as "3".
        /// </summary>
        public string Build_Debug_String(Dictionary<string, string> p_Dic_Option)
        {
            StringBuilder oSB = new StringBuilder();
            oSB.AppendLine("jeton : contenu");
            oSB.AppendLine();
            for (int i = 1, loopTo = _OPT.Length; i <= loopTo; i += 2)
            {
                if (i == 25)
                    oSB.AppendLine("----------------------");

                oSB.Append(string.Format("{0:00} : {1} ", i, _OPT.Substring(i - 1, 2)));
                if (p_Dic_Option.ContainsKey(i.ToString()))
                {
                    oSB.Append(" " + p_Dic_Option[i.ToString()]);
                }

                oSB.AppendLine();
            }

            return oSB.ToString();
        }
    }
}
