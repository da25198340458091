/*
 * Static helpers for French-language text handling: turning rich text (RTF) into plain text and
 * back, building short previews, appending to strings passed by ref, normalising and checking
 * codes, grouping digits, formatting error codes, comparing dotted versions, counting substrings
 * and checking email and web address formats. Get_1stLine and Get_StartOfText first pass their
 * input through ConvertRTF_ToText, so their line and length rules apply to the visible text rather
 * than to RTF markup. ConvertRTF_ToText reuses one RichTextBox held in a static field, while
 * ConvertText_ToRTF creates and disposes its own control on each call. The Concat family changes
 * the caller's variable in place and adds a separator or newline only when that variable already
 * holds text.
 */
using System;
using Microsoft.VisualBasic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Regroupe des fonctions de gestion et de manipulation des chaines
    /// </summary>
    public class StringTools
    {
        /// <summary>
        /// Created on the first RTF-to-text conversion and then reused, so every later conversion
        /// in the process sets Rtf on this same shared instance.
        /// </summary>
        private static System.Windows.Forms.RichTextBox _RichTextBox;

        /// <summary>
        /// Transform en Majuscule la premiere lettre d'un mot
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <returns></returns>
        public static string FirstLetterToUpper(string p_chaine)
        {
            // Null, empty or whitespace-only input comes back unchanged, so null stays null.
            if (string.IsNullOrWhiteSpace(p_chaine))
            {
                return p_chaine;
            }

            if (p_chaine.Length == 1)
            {
                return p_chaine.ToUpper();
            }
            // The rest of the word is lowercased, so "jEAN" becomes "Jean"; ToUpper and ToLower
            // follow the current culture.
            return p_chaine.Substring(0, 1).ToUpper() + p_chaine.Substring(1).ToLower();
        }

        /// <summary>
        /// Extrait la première ligne d'une chaine de caractère
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <param name="p_avec_point_suspension"></param>
        /// <returns></returns>
        public static string Get_1stLine(string p_chaine, bool p_avec_point_suspension = true)
        {
            // RTF is reduced to plain text first, so the line breaks searched for are those of the
            // displayed text.
            p_chaine = ConvertRTF_ToText(p_chaine);

            // Either CR or LF ends the first line, so "a\r\nb" and "a\nb" both give inl = 1.
            int inl = p_chaine.IndexOfAny(new char[] { Convert.ToChar(Constants.vbCr), Convert.ToChar(Constants.vbLf) });
            if (inl == -1)
            {
                return p_chaine;
            }

            // Text that begins with a line break yields an empty string, even if later lines hold
            // content.
            if (inl == 0)
            {
                return "";
            }

            if (p_avec_point_suspension == false)
            {
                return p_chaine.Substring(0, inl);
            }
            else if (inl < p_chaine.TrimEnd(new char[] { ' ', Convert.ToChar(Constants.vbCr), Convert.ToChar(Constants.vbLf) }).Length)
            {
                // The marker is added only when something other than trailing spaces, CR or LF
                // follows the first line: "abc\r\n" trims to length 3, inl = 3 is not smaller, so
                // the result is "abc"; "abc\r\ndef" gives "abc (...)".
                return p_chaine.Substring(0, inl) + " (...)";
            }

            return p_chaine.Substring(0, inl);
        }

        /// <summary>
        /// Extrait les n premiers caractères d'un texte
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <param name="p_Nb_chars"></param>
        /// <param name="p_Nb_chars_suite"></param>
        /// <returns></returns>
        public static string Get_StartOfText(string p_chaine, int p_Nb_chars, int p_Nb_chars_suite)
        {
            // The marker is decided here from the raw input length, before RTF stripping: with
            // p_Nb_chars_suite = 100, a 150-character input gets " (...)" even if the visible text
            // ends up short; zero or less disables this test.
            bool fin_de_texte = (p_Nb_chars_suite > 0 && p_chaine.Length >= p_Nb_chars_suite);

            // retirer tout contenu non text
            int l_pos_ouverture = p_chaine.LastIndexOf("{");
            int l_pos_fermeture = p_chaine.LastIndexOf("}");
            // When the last "{" comes after the last "}", everything from that "{" onward is cut
            // before conversion, e.g. "abc {def" becomes "abc ".
            if (l_pos_ouverture > l_pos_fermeture)
            {
                p_chaine = p_chaine.Substring(0, l_pos_ouverture);
            }
            p_chaine = ConvertRTF_ToText(p_chaine);

            // Spaces are collapsed first; RemoveMultipleSpaces splits only on spaces, so line
            // breaks survive to the next step.
            p_chaine = RemoveMultipleSpaces(p_chaine.Trim());
            // Each line break becomes " | " and empty lines are dropped, so "a\r\n\r\nb" gives "a
            // | b".
            p_chaine = string.Join(" | ", p_chaine.Trim().Split(new string[] { System.Environment.NewLine, "\n", "\r" }, StringSplitOptions.RemoveEmptyEntries));

            // The cut counts the inserted " | " separators and may fall in the middle of one; it
            // also forces the marker on.
            if (p_chaine.Length > p_Nb_chars)
            {
                p_chaine = p_chaine.Substring(0, p_Nb_chars);
                fin_de_texte = true;
            }

            // The marker is appended after the cut, so the result can reach p_Nb_chars + 6
            // characters.
            if (fin_de_texte == true)
            {
                p_chaine = p_chaine + " (...)";
            }

            return p_chaine;
        }

        /// <summary>
        /// Concatène deux chaines séparées par un espace
        /// </summary>
        /// <param name="p_chaine1"></param>
        /// <param name="p_chaine2"></param>
        public static void Concat(ref string p_chaine1, string p_chaine2)
        {
            // A null or whitespace-only second string is skipped entirely, leaving no dangling
            // space.
            if (string.IsNullOrWhiteSpace(p_chaine2))
            {
                return;
            }

            // The space goes in only when the target already has text: "" with "a" gives "a", "x"
            // with "a" gives "x a".
            if (!string.IsNullOrEmpty(p_chaine1))
            {
                p_chaine1 += " ";
            }
            p_chaine1 += p_chaine2;
        }

        /// <summary>
        /// Unlike the two-argument overload, p_chaine2 is appended even when empty, so "x" with ","
        /// and "" gives "x,".
        /// </summary>
        public static void Concat(ref string p_chaine1, string p_sep, string p_chaine2)
        {
            if (!string.IsNullOrEmpty(p_chaine1))
            {
                p_chaine1 += p_sep;
            }
            p_chaine1 += p_chaine2;
        }

        /// <summary>
        /// Adds only a newline, and nothing at all when the target is null or empty.
        /// </summary>
        public static void ConcatNewLine(ref string p_chaine1)
        {
            if (!string.IsNullOrEmpty(p_chaine1))
            {
                p_chaine1 += Environment.NewLine;
            }
        }

        public static void ConcatNewLine(ref string p_chaine1, string p_chaine2)
        {
            if (!string.IsNullOrEmpty(p_chaine1))
            {
                p_chaine1 += Environment.NewLine;
            }
            p_chaine1 += p_chaine2;
        }

        /// <summary>
        /// Indentation is four spaces per level after the newline, e.g. p_NbTabs = 2 adds 8 spaces;
        /// it is added even when the target was empty.
        /// </summary>
        public static void ConcatNewLine(ref string p_chaine1, string p_chaine2, int p_NbTabs)
        {
            if (!string.IsNullOrEmpty(p_chaine1))
            {
                p_chaine1 += Environment.NewLine;
            }
            if (p_NbTabs > 0)
            {
                p_chaine1 += Strings.Space(4 * p_NbTabs);
            }
            p_chaine1 += p_chaine2;
        }

        /// <summary>
        /// Default rule line: 80 dashes on a new line.
        /// </summary>
        public static void ConcatNewSep(ref string p_chaine1)
        {
            ConcatNewSep(ref p_chaine1, "-", 80);
        }

        /// <summary>
        /// Strings.StrDup repeats only the first character of p_strSep, p_nbSeps times.
        /// </summary>
        public static void ConcatNewSep(ref string p_chaine1, string p_strSep, int p_nbSeps)
        {
            if (!string.IsNullOrEmpty(p_chaine1))
            {
                p_chaine1 += Environment.NewLine;
            }
            if (p_nbSeps > 0)
            {
                p_chaine1 += Strings.StrDup(p_nbSeps, p_strSep);
            }
        }

        /// <summary>
        /// Retire un élément d'une chaine de caractère séparée par un séparateur
        /// </summary>
        /// <param name="p_chaine1"></param>
        /// <param name="p_sep"></param>
        /// <param name="p_chaine2"></param>
        public static void Remove(ref string p_chaine1, string p_sep, string p_chaine2)
        {
            // Convert.ToChar on a string requires exactly one character, so p_sep must be a single
            // character or this throws.
            string[] strTabDonnees = p_chaine1.Split(Convert.ToChar(p_sep));
            // The list is rebuilt through the three-argument Concat, so separators appear only
            // between kept items: removing "a" from "a;b;a;c" gives "b;c", with every matching
            // item removed.
            p_chaine1 = string.Empty;
            for (int i = 0, loopTo = strTabDonnees.GetUpperBound(0); i <= loopTo; i++)
            {
                if ((strTabDonnees[i] ?? "") != (p_chaine2 ?? ""))
                {
                    Concat(ref p_chaine1, p_sep, strTabDonnees[i]);
                }
            }
        }

        /// <summary>
        /// Retire les espaces multiples d'une chaine
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <returns></returns>
        public static string RemoveMultipleSpaces(string p_chaine)
        {
            // Splits on the space character only, so tabs and line breaks are kept: "  a   b "
            // becomes "a b".
            return string.Join(" ", p_chaine.Trim().Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries));
        }

        /// <summary>
        /// Remplace les caractères accentués
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <returns></returns>
        public static string Remplacer_Caracteres_Accentues(string p_chaine)
        {
            // Maps accented Latin letters to their unaccented ASCII letter and the ligatures æ, œ,
            // Æ, Œ to two letters; everything else is copied as is.
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            foreach (char l_char in p_chaine.ToCharArray())
            {
                // ASCII letters and digits are tested first and copied; the non-short-circuit & on
                // bools gives the same result as &&.
                if (l_char >= 'a' & l_char <= 'z'
                    || l_char >= 'A' & l_char <= 'Z'
                    || l_char >= '0' & l_char <= '9')
                {
                    sb.Append(l_char);
                }
                else if (l_char == 'é' | l_char == 'è' | l_char == 'ê' | l_char == 'ë')
                {
                    sb.Append("e");
                }
                else if (l_char == 'É' | l_char == 'È' | l_char == 'Ê' | l_char == 'Ë')
                {
                    sb.Append("E");
                }
                else if (l_char == 'ä' | l_char == 'á' | l_char == 'à' | l_char == 'â' | l_char == 'ã' | l_char == 'å')
                {
                    sb.Append("a");
                }
                else if (l_char == 'Ä' | l_char == 'Á' | l_char == 'À' | l_char == 'Â' | l_char == 'Ã' | l_char == 'Å')
                {
                    sb.Append("A");
                }
                else if (l_char == 'ì' | l_char == 'í' | l_char == 'ï' | l_char == 'î')
                {
                    sb.Append("i");
                }
                else if (l_char == 'Ì' | l_char == 'Í' | l_char == 'Ï' | l_char == 'Î')
                {
                    sb.Append("I");
                }
                else if (l_char == 'ò' | l_char == 'ó' | l_char == 'ô' | l_char == 'ö' | l_char == 'õ')
                {
                    sb.Append("o");
                }
                else if (l_char == 'Ò' | l_char == 'Ó' | l_char == 'Ô' | l_char == 'Ö' | l_char == 'Õ')
                {
                    sb.Append("O");
                }
                else if (l_char == 'ù' | l_char == 'ú' | l_char == 'ü' | l_char == 'û')
                {
                    sb.Append("u");
                }
                else if (l_char == 'Ù' | l_char == 'Ú' | l_char == 'Ü' | l_char == 'Û')
                {
                    sb.Append("U");
                }
                else if (l_char == 'ÿ' | l_char == 'ý')
                {
                    sb.Append("y");
                }
                else if (l_char == 'Ÿ' | l_char == 'Ý')
                {
                    sb.Append("Y");
                }
                else if (l_char == 'ç')
                {
                    sb.Append("c");
                }
                else if (l_char == 'Ç')
                {
                    sb.Append("C");
                }
                else if (l_char == 'ñ')
                {
                    sb.Append("n");
                }
                else if (l_char == 'Ñ')
                {
                    sb.Append("N");
                }
                else if (l_char == 'æ')
                {
                    sb.Append("ae");
                }
                else if (l_char == 'œ')
                {
                    sb.Append("oe");
                }
                else if (l_char == 'Æ')
                {
                    sb.Append("AE");
                }
                else if (l_char == 'Œ')
                {
                    sb.Append("OE");
                }
                else
                {
                    // Characters not listed, such as punctuation, spaces or other scripts, pass
                    // through, so "Noël à Zoé!" becomes "Noel a Zoe!".
                    sb.Append(l_char);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Déterminer si un code est valide
        /// </summary>
        /// <param name="p_code"></param>
        /// <returns></returns>
        public static bool Valider_Format_Code(string p_code)
        {
            // The code is trimmed and uppercased before the test, so surrounding spaces and case
            // do not matter.
            p_code = p_code.Trim().ToUpper();

            if (p_code.Length == 0)
            {
                return false;
            }

            // Permet les caractères suivants: _ . / -
            Regex reg = new Regex("^[A-Z0-9][A-Z0-9_./-]*[A-Z0-9]$", RegexOptions.IgnoreCase);
            // First and last characters must be letters or digits, with _ . / - allowed only
            // inside; the two anchored classes need at least two characters, so "A" fails, "AB"
            // and "A-B" pass, "A-" fails.
            return reg.IsMatch(p_code);
        }

        /// <summary>
        /// Conversion d'une chaine en code
        /// </summary>
        /// <param name="p_Chaine"></param>
        /// <returns></returns>
        public static string Transformer_en_Code(string p_Chaine)
        {
            string l_Code = "";
            char[] c;
            string l_Caracteres = "_./-";

            // Each Replace halves runs of double spaces, so runs of up to four spaces end as one;
            // each space left later becomes "_".
            p_Chaine = p_Chaine.Trim().ToUpper().Replace("  ", " ").Replace("  ", " ");
            if (p_Chaine.Length == 0)
            {
                return "";
            }


            c = p_Chaine.ToCharArray();
            for (int i = 0; i <= c.GetUpperBound(0); i++)
            {
                char ch = c[i];
                // char.IsLetterOrDigit accepts any Unicode letter, so accented letters are kept:
                // "élan" gives "ÉLAN".
                if (char.IsLetterOrDigit(ch))
                {
                    l_Code += ch;
                }
                else if (char.IsWhiteSpace(ch))
                {
                    // Inner whitespace becomes an underscore, so "ab cd" gives "AB_CD"; after Trim
                    // none sits at either end.
                    l_Code += "_";
                }
                else if (l_Caracteres.IndexOf(ch) > -1 && i > 0 && i < c.GetUpperBound(0))
                {
                    // The characters _ . / - are kept only when neither first nor last, and any
                    // other character is dropped: "-a.b-" gives "A.B".
                    l_Code += ch;
                }
            }

            return l_Code;
        }

        /// <summary>
        /// Transformer une chaine de chiffre en chaine groupée avec les séparateurs
        /// </summary>
        /// <param name="p_Chaine"></param>
        /// <param name="p_Nombre"></param>
        /// <param name="p_Separateur"></param>
        public static string Grouper(string p_Chaine, short p_Nombre = 4, string p_Separateur = "-")
        {
            short nb_chars;
            string chaine;
            string chaine_finale;
            chaine_finale = "";
            // Existing separators and spaces are stripped so the regrouping starts from bare
            // characters.
            chaine = p_Chaine.Replace(p_Separateur, "").Replace(" ", "");
            // The length test uses the original string, separators included, and p_Nombre below 1
            // also returns the stripped text ungrouped.
            if (p_Chaine.Length <= p_Nombre || p_Nombre < 1)
            {
                return chaine;
            }
            // Groups are cut from the right and prepended, so only the leftmost group can be
            // short: "1234567" with 3 gives "567", then "234-567", then nb_chars = -2 takes
            // Substring(0, 1) for "1-234-567".
            nb_chars = (short)chaine.Length;
            while (nb_chars > 0)
            {
                nb_chars -= p_Nombre;
                if (nb_chars >= 0)
                {
                    p_Chaine = chaine.Substring(nb_chars, p_Nombre);
                }
                else
                {
                    p_Chaine = chaine.Substring(0, p_Nombre + nb_chars);
                }
                if (string.IsNullOrEmpty(chaine_finale))
                {
                    chaine_finale = p_Chaine;
                }
                else
                {
                    chaine_finale = p_Chaine + p_Separateur + chaine_finale;
                }
            }

            return chaine_finale;
        }

        /// <summary>
        /// Formate de manière standardisée le code erreur
        /// </summary>
        /// <param name="p_IL"></param>
        /// <param name="p_Domaine"></param>
        /// <param name="p_Code_Erreur"></param>
        /// <returns></returns>
        public static string Format_Error(int p_IL, int p_Domaine, string p_Code_Erreur)
        {
            // An optional "E#" prefix is removed, and codes shorter than 4 are left-padded with
            // zeros; longer ones stay as they are.
            if (p_Code_Erreur.StartsWith("E#"))
            {
                p_Code_Erreur = p_Code_Erreur.Substring(2);
            }
            if (p_Code_Erreur.Length < 4)
            {
                p_Code_Erreur = p_Code_Erreur.PadLeft(4, '0');
            }
            // Both numbers get two digits: (1, 5, "E#12") gives "0105-0012".
            return p_IL.ToString("00") + p_Domaine.ToString("00") + "-" + p_Code_Erreur;
        }

        /// <summary>
        /// Splits on Environment.NewLine, trims each line, drops lines starting with p_Symbole and
        /// joins the rest with spaces into one line: "a", "# x", " b" give "a b".
        /// </summary>
        public static string Retirer_Lignes_Commentaire(string p_Chaine, string p_Symbole = "#")
        {
            if (p_Chaine.Length == 0)
            {
                return p_Chaine;
            }
            string l_Chaine1 = "";
            foreach (string l_Chaine in Regex.Split(p_Chaine, Environment.NewLine))
            {
                string l_Ligne = l_Chaine.Trim();
                if (!l_Ligne.StartsWith(p_Symbole))
                {
                    l_Chaine1 += l_Ligne + " ";
                }
            }
            return l_Chaine1.TrimEnd();
        }

        /// <summary>
        /// Compare les deux versions p_version_1 et p_version_2 en tenant compte du nombre de niveaux
        /// </summary>
        /// <param name="p_version_1"></param>
        /// <param name="p_version_2"></param>
        /// <param name="p_nombre_niveaux"></param>
        /// <returns>-1 si version_1 > version_2, 0 si version_1 = version_2 et 1 si version_2 > version_1</returns>
        public static sbyte Comparer_Versions(string p_version_1, string p_version_2, int p_nombre_niveaux = 0)
        {
            // If either version is empty, they are reported as equal.
            if (p_version_1.Length == 0 | p_version_2.Length == 0)
            {
                return 0;
            }
            // Each dotted part is read with Conversion.Val and rounded, so a leading number is
            // kept ("2b" gives 2) and non-numeric parts count as 0.
            string[] l_ver_1 = p_version_1.Split('.');
            string[] l_ver_2 = p_version_2.Split('.');
            // The sign is inverted from the usual comparer: -1 means the first version is higher.
            int i1 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_1[0])));
            int i2 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_2[0])));
            if (i1 > i2)
            {
                return -1;
            }
            else if (i1 < i2)
            {
                return 1;
            }
            // p_nombre_niveaux of 1, 2 or 3 stops after that many levels; 0 or any other value
            // compares up to four levels.
            if (p_nombre_niveaux == 1)
            {
                return 0;
            }
            // A missing level counts as 0, so "1.2" and "1.2.0" compare equal, while "1.10"
            // against "1.9" gives -1 because 10 > 9.
            if (l_ver_1.Length > 1)
            {
                i1 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_1[1])));
            }
            else
            {
                i1 = 0;
            }
            if (l_ver_2.Length > 1)
            {
                i2 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_2[1])));
            }
            else
            {
                i2 = 0;
            }
            if (i1 > i2)
            {
                return -1;
            }
            else if (i1 < i2)
            {
                return 1;
            }
            if (p_nombre_niveaux == 2)
            {
                return 0;
            }
            if (l_ver_1.Length > 2)
            {
                i1 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_1[2])));
            }
            else
            {
                i1 = 0;
            }
            if (l_ver_2.Length > 2)
            {
                i2 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_2[2])));
            }
            else
            {
                i2 = 0;
            }
            if (i1 > i2)
            {
                return -1;
            }
            else if (i1 < i2)
            {
                return 1;
            }
            if (p_nombre_niveaux == 3)
            {
                return 0;
            }
            if (l_ver_1.Length > 3)
            {
                i1 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_1[3])));
            }
            else
            {
                i1 = 0;
            }
            if (l_ver_2.Length > 3)
            {
                i2 = Convert.ToInt32(Math.Round(Conversion.Val(l_ver_2[3])));
            }
            else
            {
                i2 = 0;
            }
            if (i1 > i2)
            {
                return -1;
            }
            else if (i1 < i2)
            {
                return 1;
            }
            // Levels beyond the fourth are never read, so "1.2.3.4.5" equals "1.2.3.4.9".
            return 0;
        }

        /// <summary>
        /// Compte le nombre d'occurence d'une sous chaine dans une chaine de caractère
        /// </summary>
        /// <param name="p_Chaine"></param>
        /// <param name="p_Sous_Chaine"></param>
        /// <returns></returns>
        public static int Compter_Occurences(string p_Chaine, string p_Sous_Chaine)
        {
            int l_Occurence = 0;

            // An empty substring counts zero occurrences instead of matching at every position.
            int li_Pos = p_Sous_Chaine.Length == 0 ? -1 : p_Chaine.IndexOf(p_Sous_Chaine);
            while (li_Pos > -1)
            {
                l_Occurence += 1;

                // Searching resumes after the end of each match, so counts do not overlap: "aaaa"
                // with "aa" gives 2; a match that ends the string stops the loop.
                if (li_Pos + p_Sous_Chaine.Length < p_Chaine.Length)
                {
                    li_Pos = p_Chaine.IndexOf(p_Sous_Chaine, li_Pos + p_Sous_Chaine.Length);
                }
                else
                {
                    li_Pos = -1;
                }
            }

            return l_Occurence;
        }

        /// <summary>
        /// Détecte si le format du texte est riche
        /// </summary>
        /// <param name="p_text"></param>
        /// <returns></returns>
        public static bool IsRTF(string p_text)
        {
            if (string.IsNullOrEmpty(p_text))
            {
                return false;
            }
            // Only the case-sensitive "{\rtf" prefix is checked, so leading whitespace makes the
            // text count as plain.
            if (p_text.StartsWith(@"{\rtf"))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Convertit du texte riche en texte non formaté
        /// </summary>
        /// <param name="p_RTFText"></param>
        /// <returns></returns>
        public static string ConvertRTF_ToText(string p_RTFText)
        {
            // Null, empty and non-RTF input is returned unchanged.
            if (string.IsNullOrEmpty(p_RTFText))
            {
                return p_RTFText;
            }
            if (IsRTF(p_RTFText))
            {
                string l_text = string.Empty;
                if (_RichTextBox == null)
                {
                    _RichTextBox = new System.Windows.Forms.RichTextBox();
                }
                // If the control rejects the RTF, the raw input is returned as is.
                try
                {
                    _RichTextBox.Rtf = p_RTFText;
                    l_text = _RichTextBox.Text;
                }
                catch
                {
                    l_text = p_RTFText;
                }
                return l_text;
            }
            return p_RTFText;
        }

        /// <summary>
        /// Conversion d'une chaine non formatée en chaine riche
        /// </summary>
        /// <param name="p_PlainText"></param>
        /// <returns></returns>
        public static string ConvertText_ToRTF(string p_PlainText)
        {
            if (string.IsNullOrEmpty(p_PlainText))
            {
                return p_PlainText;
            }
            if (IsRTF(p_PlainText))
            {
                return p_PlainText;
            }
            string l_RTF_Text;
            try
            {
                // A temporary control renders the plain text to RTF and is disposed after Rtf is
                // read; any exception returns the plain text.
                System.Windows.Forms.RichTextBox l_rtb = new System.Windows.Forms.RichTextBox()
                {
                    Text = p_PlainText
                };
                l_RTF_Text = l_rtb.Rtf;
                l_rtb.Dispose();
            }
            catch
            {
                l_RTF_Text = p_PlainText;
            }
            return l_RTF_Text;
        }

        /// <summary>
        /// Extrait le corps du texte d'une chaine riche
        /// </summary>
        /// <param name="p_PlainText"></param>
        /// <returns></returns>
        public static string ConvertText_ToRTFbody(string p_PlainText)
        {
            if (string.IsNullOrEmpty(p_PlainText))
            {
                return "";
            }
            string l_RTF_Text = ConvertText_ToRTF(p_PlainText);
            // The body starts after the 8-character "\f0\fs17" marker; a missing marker (IndexOf
            // -1 gives 7) or one at position 0 (gives 8) both fall under the <= 8 test and return
            // "".
            int l_Position_Debut = l_RTF_Text.IndexOf(@"\f0\fs17") + 8;
            if (l_Position_Debut <= 8)
            {
                return "";
            }
            // The body ends at the last "\par", and the text between the two markers is trimmed;
            // if the end comes before the start, "" is returned.
            int l_Position_Fin = l_RTF_Text.LastIndexOf(@"\par");
            if (l_Position_Fin == -1 || l_Position_Fin < l_Position_Debut)
            {
                return "";
            }
            return l_RTF_Text.Substring(l_Position_Debut, l_Position_Fin - l_Position_Debut).Trim();
        }
        #region Email et Url

        /// <summary>
        /// Déterminer la validité d'une adresse email
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <returns></returns>
        public static bool Est_Adresse_Email(string p_chaine)
        {
            if (string.IsNullOrEmpty(p_chaine))
            {
                return false;
            }
            // One or more letters, digits, _ . or - before "@", then at least two characters
            // before a final dot and at least two letters after it; case is ignored, so a
            // one-character domain name before the final dot fails.
            string l_modele = @"^[a-z0-9_.-]+@[a-z0-9.-]{2,}\.[a-z]{2,}$";

            Regex l_regex = new Regex(l_modele, RegexOptions.IgnoreCase);
            return l_regex.IsMatch(p_chaine);
        }

        /// <summary>
        /// Déterminer la validité d'une URL de site Web
        /// </summary>
        /// <param name="p_chaine"></param>
        /// <param name="p_siteWebUniquement"></param>
        /// <returns></returns>
        public static bool Est_URL(string p_chaine, bool p_siteWebUniquement = false)
        {
            if (string.IsNullOrEmpty(p_chaine))
            {
                return false;
            }
            string l_modele;
            if (p_siteWebUniquement)
            {
                // Only http and https are accepted here, while the other pattern also accepts ftp;
                // in both, the last character may not be a period, comma, parenthesis or
                // whitespace.
                l_modele = @"^(http|https)\://[a-zA-Z0-9\-\.//]+/?([a-zA-Z0-9\-\._\?\,\'/\\\+&amp;%\$#\=~@\*])*[^\.\,\)\(\s]$";
            }
            else
            {
                l_modele = @"^(http|https|ftp)\://[a-zA-Z0-9\-\.//]+/?([a-zA-Z0-9\-\._\?\,\'/\\\+&amp;%\$#\=~@\*])*[^\.\,\)\(\s]$";
            }

            Regex l_regex = new Regex(l_modele, RegexOptions.IgnoreCase);
            return l_regex.IsMatch(p_chaine);
        }
        #endregion
    }
}
