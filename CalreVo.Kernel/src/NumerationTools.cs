using System;
using System.Text;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    public class NumerationTools
    {
        /// <summary>
        /// Alphabet des chaines de caractère usuelles 
        /// </summary>
        static string _Codage32 = "0123456789ABCDEFGHJKLMNPQRTVWXYZ";
        /// <summary>
        /// retourne une chaine hexa au hasard de la longueur demandée.
        /// S'appuie sur un générateur aléatoire cryptographique
        /// </summary>
        /// <param name="p_longueur"> Longueur de la chaine hexadécimale à renvoyer</param>
        /// <returns></returns>
        /// <remarks> ss 32.000 jours 300 minutes 5 heures</remarks>
        public static string Generer_Chaine_Hexa_Aleatoire_Random(ref short p_longueur)
        {
            string Hexa = "";

            using (System.Security.Cryptography.RandomNumberGenerator Rng = System.Security.Cryptography.RandomNumberGenerator.Create())
            {
                byte[] Octet = new byte[1];
                for (short i = 1; i <= p_longueur; i++)
                {
                    Rng.GetBytes(Octet);
                    Hexa = Hexa + Conversion.Hex(Octet[0] % 16);
                }
            }
            return Hexa;
        }

        /// <summary>
        /// retourne une chaine de la table 32 au hasard de la longueur demandée.
        /// S'appuie sur un générateur aléatoire cryptographique
        /// </summary>
        /// <param name="p_longueur"> Longueur de la chaine Base32 à renvoyer</param>
        /// <returns></returns>
        /// <remarks> 
        /// 9223 ans sur 24h / 5 min 
        /// </remarks>
        public static string Generer_Chaine_Base32_Aleatoire_Random(ref short p_longueur)
        {
            string Base32 = "";

            using (System.Security.Cryptography.RandomNumberGenerator Rng = System.Security.Cryptography.RandomNumberGenerator.Create())
            {
                byte[] Octet = new byte[1];
                for (short i = 1; i <= p_longueur; i++)
                {
                    Rng.GetBytes(Octet);
                    Base32 = Base32 + Conversions.ToString(_Codage32[Octet[0] % 32]);
                }
            }
            return Base32;
        }

        /// <summary>
        /// retourne une chaine hexa au hasard de la longueur demandée.
        /// S'appuie sur la méthode Guid
        /// </summary>
        /// <param name="p_Longueur">Longueur de la chaine hexa à renvoyer</param>
        /// <returns></returns>
        public static string Generer_Chaine_Hexa_Aleatoire_Guid(int p_Longueur)
        {
            string Hexa = System.Guid.NewGuid().ToString();
            Hexa = Hexa.ToUpper().Replace("-", "");
            p_Longueur = Math.Min(p_Longueur, Hexa.Length);
            return Hexa.Substring(0, p_Longueur);
        }

        /// <summary>
        /// Calcul le crc16 en méthode ModBus d'une chaine de caractère exprimée en hexa
        /// </summary>
        /// <param name="p_Chaine"> Chaine de caractère exprimée en Hexa unicement </param>
        /// <returns></returns>
        public static string Calculer_CRC_16(string p_Chaine)
        {
            p_Chaine = p_Chaine.Trim();
            if (string.IsNullOrEmpty(p_Chaine))
                return "0000";

            if (p_Chaine.Length % 2 == 1)
                p_Chaine = "0" + p_Chaine;

            int CRC = 0xFFFF;
            const int POLYNOME = 0xA001;
            int Cellule_Hexa, i, j;

            for (i = 0; i <= p_Chaine.Length - 2; i = i + 2)
            {
                Cellule_Hexa = (int)Math.Round(Conversion.Val("&H" + p_Chaine.Substring(i, 2)));
                CRC = CRC ^ Cellule_Hexa;
                for (j = 0; j <= 7; j++)
                {
                    int shift = CRC % 2;
                    CRC = CRC / 2;
                    if (shift == 1)
                        CRC = CRC ^ POLYNOME;
                }
            }
            return CRC.ToString("X").PadLeft(4, '0');
        }

        /// <summary>
        /// On calcule le hachage MD5 de la chaine de caractère en l'exprimant d'abord en UTF8 et ensuite en bytearray
        /// </summary>
        /// <param name="p_Chaine">Chaine à hacher</param>
        /// <returns>La chaine de 32 caractères hexadécimaux créée par le Hachage</returns>
        public static string Calculer_Hachage_MD5(string p_Chaine)
        {
            StringBuilder sbFingerPrint = new StringBuilder();
            using (System.Security.Cryptography.MD5 MD5 = System.Security.Cryptography.MD5.Create())
            {
                byte[] HashValue = MD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(p_Chaine));
                for (int i = 0, loopTo = HashValue.Length - 1; i <= loopTo; i++)
                    sbFingerPrint.Append(HashValue[i].ToString("X2"));
            }

            return sbFingerPrint.ToString();
        }

        public static string XorHexa(string p_Chaine, string p_Cle)
        {
            short j;
            string C = "";
            short L_Chaine = (short)Strings.Len(p_Chaine);
            short L_Clef = (short)Strings.Len(p_Cle);

            string Masque = p_Cle;
            j = L_Clef;
            if (Strings.Len(p_Chaine) == 0 || Strings.Len(p_Cle) == 0)
                return p_Chaine;
            while (j < L_Chaine)
            {
                Masque = Masque + p_Cle;
                j = (short)(j + L_Clef);
            }

            var loopTo = (short)(L_Chaine - 1);
            for (short i = 0; i <= loopTo; i++)
            {
                j = (short)((long)Math.Round(Conversion.Val("&H" + p_Chaine[i].ToString())) ^ (long)Math.Round(Conversion.Val("&H" + Masque[i].ToString())));
                C = C + Conversion.Hex(j);
            }
            return C;
        }
        /// <summary>
        /// Détecte si la chaine passée en paramatre est composée uniquement de caractères hexadécimaux
        /// pour lesquels la valeur ascii est:
        ///     * de 48 pour le caractère "0" à 57 pour le caractère "9"
        ///     * de 65  pour le caractère "A" à 70  pour le caractère "F"
        ///  Exemple: IsHexaString("0A").  return true, IsHexaString("1I") return false
        /// </summary>
        /// <param name="p_Hexa">Chaine à tester</param>
        /// <returns> Vrai si la chaine est une chaine exprimée exclusitement en hexa</returns>
        public static bool IsHexaString(string p_Hexa)
        {
            for (int i = 0, loopTo = p_Hexa.Length - 1; i <= loopTo; i++)
            {
                char c = p_Hexa[i];
                if ('0' <= c && c <= '9')
                {
                }
                else
                {
                    char c1 = c;
                    if ('A' <= c1 && c1 <= 'F')
                    {
                    }
                    else
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Détecte si le caratère  passé en paramatre est un caractère hexadécimal
        /// pour lesquels la valeur ascii est:
        ///     * de 48 pour le caractère "0" à 57 pour le caractère "9"
        ///     * de 65  pour le caractère "A" à 70  pour le caractère "F"
        /// </summary>
        /// <param name="p_Hexa">Caractère à tester</param>
        /// <returns> Vrai si le caractère est un caractère hexa</returns>
        public static bool IsHexaChar(char p_Hexa)
        {
            char c = p_Hexa;
            if ('0' <= c && c <= '9')
            {
            }
            else
            {
                char c1 = c;
                if ('A' <= c1 && c1 <= 'F')
                {
                }
                else
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Converssion d'une longueur en hexa
        /// </summary>
        /// <param name="p_UInteger"></param>
        /// <param name="p_Longueur">Longueur de la chaine hexa à renvoyer</param>
        /// <returns></returns>
        public static string Convert_Integer_To_Hexa(uint p_UInteger, byte p_Longueur)
        {
            if (p_UInteger >= Math.Pow(16, p_Longueur))
                throw new Exception("Convert_Integer_To_Hexa Fatal Error : Too high value (" + p_UInteger.ToString() + ")");
            return p_UInteger.ToString("X").PadLeft(p_Longueur, '0');
        }

        /// <summary>
        /// Transformation d'une longueur en hexa en chiffre
        /// </summary>
        /// <param name="p_Hexa"></param>
        /// <returns></returns>
        public static int Convert_Hexa_To_Integer(string p_Hexa)
        {
            return (int)Math.Round(Conversion.Val("&H" + p_Hexa + "&"));
        }

        /// <summary>
        /// Convertit une chaine hexa en chaine base 32
        /// </summary>
        /// <param name="p_hexa">chaine hexadécimale à convertir</param>
        /// <returns></returns>
        public static string Convert_Hexa_To_Base32(string p_hexa)
        {
            int Coupe16;
            string Cle1 = "";
            p_hexa = p_hexa.Trim();
            if (string.IsNullOrEmpty(p_hexa))
                return "00000";

            int Reste = p_hexa.Length % 5;
            if (Reste > 0)
                p_hexa = Strings.StrDup(5 - Reste, '0') + p_hexa;

            var loopTo = p_hexa.Length - 5;
            for (int Tranche = 0; Tranche <= loopTo; Tranche = Tranche + 5)
            {
                Coupe16 = (int)Math.Round(Conversion.Val("&H" + p_hexa.Substring(Tranche, 5) + "&"));
                Cle1 = Cle1 + Convert_Integer_To_Base32((uint)Coupe16, 4);
            }
            return Cle1;
        }

        /// <summary>
        /// Convertit une chaine base 32 en chaine hexadécimale
        /// </summary>
        /// <param name="p_base32">chaine en base 32 à convertir</param>
        /// <returns></returns>
        public static string Convert_Base32_To_Hexa(string p_base32)
        {
            int Coupe16;
            string Cle16 = "";
            p_base32 = p_base32.Trim();
            if (string.IsNullOrEmpty(p_base32))
                return "0000";

            int Reste = p_base32.Length % 4;
            if (Reste > 0)
                p_base32 = Strings.StrDup(4 - Reste, '0') + p_base32;

            var loopTo = p_base32.Length - 4;
            for (int Tranche = 0; Tranche <= loopTo; Tranche = Tranche + 4)
            {
                Coupe16 = Convert_Base32_To_Integer(p_base32.Substring(Tranche, 4));
                Cle16 = Cle16 + Coupe16.ToString("X").PadLeft(5, '0');
            }
            return Cle16;
        }
        /// <summary>
        /// Convertit une chaîne composée d'un seul caractère en une chaîne de 2 caractères  
        /// base hexadécimale
        /// </summary>
        /// <param name="p_base32x1">Chaine à convertir de longueur unitaire en base base32</param>
        /// <returns></returns>
        public static string Convert_Base32x1_To_Hexa2(string p_base32x1)
        {
            if (p_base32x1.Length > 1) { throw new Exception("ConvertBase_32x1_To_Hexa2 Fatal Error : '" + p_base32x1 + "' is too long"); }
            return Convert_Base32_To_Hexa(p_base32x1.PadLeft(1, '0')).Substring(3);  // Chaine de 5 -> 2 derniers caractère
        }
        /// <summary>
        /// Convertit une chaîne composée de 2 caractères en une chaîne de 3 caractères hexadécimaux
        /// </summary>
        /// <param name="p_base32x2"></param>
        /// <returns></returns>
        public static string Convert_Base32x2_To_Hexa3(string p_base32x2)
        {
            if (p_base32x2.Length > 2) { throw new Exception("ConvertBase_32x2_To_Hexa3 Fatal Error : '" + p_base32x2 + "' is too long"); }
            return Convert_Base32_To_Hexa(p_base32x2.PadLeft(2, '0')).Substring(2);  // Chaine de 5 -> 3 derniers caractère
        }
        /// <summary>
        /// Convertit une chaîne composée de 3 caractère en une chaîne de 4 caractères
        /// hexadécimaux
        /// </summary>
        /// <param name="p_base32x3"></param>
        /// <returns></returns>
        public static string Convert_Base32x3_To_Hexa4(string p_base32x3)
        {
            if (p_base32x3.Length > 3) { throw new Exception("ConvertBase_32x3_To_Hexa4 Fatal Error : '" + p_base32x3 + "' is too long"); }
            return Convert_Base32_To_Hexa(p_base32x3.PadLeft(3, '0')).Substring(1);  // Chaine de 5 -> 4 derniers caractère
        }

        /// <summary>
        /// Converssion d'une longueur en chaîne exprimée base 32
        /// </summary>
        /// <param name="p_UInteger"></param>
        /// <param name="p_Longueur"></param>
        /// <returns></returns>
        public static string Convert_Integer_To_Base32(uint p_UInteger, byte p_Longueur)
        {
            int i;
            int Cellule_Base32;
            string Base32 = "";

            if (p_UInteger >= Math.Pow(32, p_Longueur))
                throw new Exception("Convert_Integer_To_Base32 Fatal Error : Too high value (" + p_UInteger.ToString() + ")");

            for (i = p_Longueur - 1; i >= 0; i -= 1)
            {
                Cellule_Base32 = (int)Math.Round(Conversion.Int(p_UInteger / Math.Pow(32, i)));
                Base32 = Base32 + Conversions.ToString(_Codage32[Cellule_Base32]);
                p_UInteger = (uint)Math.Round(p_UInteger - Cellule_Base32 * Math.Pow(32, i));
            }
            return Base32;
        }

        /// <summary>
        /// Transformation d'une chaîne en base 32 en chiffre
        /// </summary>
        /// <param name="p_Base32"></param>
        /// <returns></returns>
        public static int Convert_Base32_To_Integer(string p_Base32)
        {
            int j;
            int Longueur_moins_un = -1;
            int A = 0;
            int Valeur_Alphabet = 0;
            if (string.IsNullOrEmpty(p_Base32))
                return 0;

            p_Base32 = p_Base32.ToUpper();
            for (j = p_Base32.Length - 1; j >= 0; j -= 1)
            {
                Valeur_Alphabet = _Codage32.IndexOf(p_Base32[j]);
                if (Valeur_Alphabet == -1)
                    throw new Exception("Convert_Base32_To_Integer Fatal Error : '" + p_Base32 + "' is not a valid base32 string");

                Longueur_moins_un++;
                A = (int)Math.Round(A + Valeur_Alphabet * Math.Pow(32, Longueur_moins_un));
            }
            return A;
        }
        /// <summary>
        /// Vérifier que chaque caractère de la chaine d'entrée, appartient bien à l'alphabet base 32
        /// </summary>
        /// <param name="p_Base32">Chaine à vérifier</param>
        /// <returns></returns>
        public static bool IsBase32String(string p_Base32)
        {
            for (int i = 0, loopTo = p_Base32.Length - 1; i <= loopTo; i++)
            {
                if (_Codage32.IndexOf(p_Base32[i]) == -1)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Vérifier que le caractère d'entrée appartient bien à l'alphabet base 32
        /// </summary>
        /// <param name="p_Base32">Caractère à vérifier</param>
        /// <returns></returns>
        public static bool IsBase32Char(char p_Base32)
        {
            return _Codage32.IndexOf(p_Base32) > -1;
        }

        /// <summary>
        /// Corrige les erreurs de caractères lors de la saisie de la Clé d'Activation
        /// ( I / O ... )
        /// </summary>
        /// <param name="p_Chaine_brute">Chaine de caractère brute sans caractère de ponctuation</param>
        /// <returns></returns>
        public static string CleanUp_Base32String(string p_Chaine_brute)
        {
            char c;
            string Chaine_Netoyee = string.Empty;
            for (int i = 0, loopTo = p_Chaine_brute.Length - 1; i <= loopTo; i++)
            {
                c = char.ToUpper(p_Chaine_brute[i]);
                switch (c)
                {
                    case 'S':
                        {
                            Chaine_Netoyee = Chaine_Netoyee + "5";
                            break;
                        }
                    case 'I':
                        {
                            Chaine_Netoyee = Chaine_Netoyee + "1";
                            break;
                        }
                    case 'O':
                        {
                            Chaine_Netoyee = Chaine_Netoyee + "0";
                            break;
                        }
                    case 'U':
                        {
                            Chaine_Netoyee = Chaine_Netoyee + "V";
                            break;
                        }
                    default:
                        {
                            if (_Codage32.IndexOf(c) > -1)
                                Chaine_Netoyee = Chaine_Netoyee + Conversions.ToString(c);

                            break;
                        }
                }
            }
            return Chaine_Netoyee;
        }
    }
}
