/*
 * Turns text into phonetic keys and uses them to score how closely a searched text matches a
 * reference text. Text is split into words, and each word is normalized by f_Preparer_Mot. It is
 * then coded by a spelling method (prefix "!"), by one of four sound methods (prefix ":"), or by
 * both, and the word codes are concatenated. InitSearchRank must run first: it stores the
 * reference words and their keys in instance arrays and sets _Existe_points. CalcSearchRank then
 * matches each searched word against those arrays by prefix and maps the match counts to a rank
 * from 0 to 8.
 */
using System;
using System.Collections;
using System.Diagnostics.CodeAnalysis;

namespace CalreVo.Kernel
{
    public class claSoundex
    {
        /// <summary>
        /// Upper-cased reference words split with dots kept and reduced by f_Selectionner_Mots,
        /// each dotted word followed by its dot-free copy; CalcSearchRank does not read it.
        /// </summary>
        private string[] _Ref_Exactly;
        public string[] Ref_Exactly
        {
            get { return _Ref_Exactly; }
        }

        /// <summary>
        /// Accent-free reference words that CalcSearchRank compares by prefix; the getter returns
        /// the stored array itself, so a caller writing into it changes later ranks.
        /// </summary>
        private string[] _Ref_Clean;
        public string[] Ref_Clean
        {
            get { return _Ref_Clean; }
        }

        /// <summary>
        /// Spelling key of the Ref_Clean word at the same index; empty for a one-letter word,
        /// because both key coders need at least two characters.
        /// </summary>
        private string[] _Ref_Spelling;
        public string[] Ref_Spelling
        {
            get { return _Ref_Spelling; }
        }

        /// <summary>
        /// Sound key (method 4) of the Ref_Clean word at the same index.
        /// </summary>
        private string[] _Ref_Soundex;
        public string[] Ref_Soundex
        {
            get { return _Ref_Soundex; }
        }

        /// <summary>
        /// Only f_Detecter_Points sets this, during InitSearchRank, when a reference word holds a
        /// dot; CalcSearchRank then keeps dots when it splits the searched text.
        /// </summary>
        private bool _Existe_points;

        public claSoundex()
        {
            f_Init_tableaux_ref();
        }

        ~claSoundex()
        {
        }

        /// <summary>
        /// Codes one word by sound. Spaces are removed. A word shorter than two characters, before
        /// or after f_Preparer_Mot, gives the bare prefix ":", and so does a method number other
        /// than 1 to 4; callers treat that bare prefix as no code.
        /// </summary>
        private string f_Calculer_Soundex_Mot(string p_Mot, int p_Methode)
        {
            string MotTrim = "";
            string MotPrepare = "";
            string w_ok = ":";

            MotTrim = p_Mot.Replace(" ", "");
            if (MotTrim.Length < 2)
            {
                return w_ok;
            }
            // Preparation can shorten a word, e.g. AU becomes O, hence the second length check.
            MotPrepare = f_Preparer_Mot(MotTrim);
            if (MotPrepare.Length < 2)
            {
                return w_ok;
            }

            switch (p_Methode)
            {
                case 1:
                    w_ok = f_Soundex_Methode_1(MotPrepare);
                    break;
                case 2:
                    w_ok = f_Soundex_Methode_2(MotPrepare);
                    break;
                case 3:
                    w_ok = f_Soundex_Methode_3(MotPrepare);
                    break;
                case 4:
                    w_ok = f_Soundex_Methode_4(MotPrepare);
                    break;
            }
            return w_ok;
        }
        /// <summary>
        /// Sound method 1: every letter, the first included, maps to a digit (BFPV 1, CGJKQSXZ 2,
        /// DT 3, L 4, MN 5, R 6), and a digit is not repeated while the group stays the same.
        /// Vowels, H, W and digits leave LettreOut untouched, so they do not break such a run. Sons
        /// starts at 1, so the loop stops after four digits; prepared ROBERT gives :6163 (R 6, B 1,
        /// R 6, T 3).
        /// </summary>
        private string f_Soundex_Methode_1(string p_Mot)
        {
            char[] lCode;
            int x;
            char Lettre;
            char LettreOut = '0';
            Lettre = '0';
            int Sons;
            int lonmax = 4;
            Sons = 1;

            lCode = p_Mot.ToCharArray();
            int lonmot = p_Mot.Length - 1;
            string w_return = ":";

            for (x = 0; x <= lonmot; x++)
            {
                switch (lCode[x])
                {
                    case 'B':
                    case 'F':
                    case 'P':
                    case 'V':
                        LettreOut = '1';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'C':
                    case 'G':
                    case 'J':
                    case 'K':
                    case 'Q':
                    case 'S':
                    case 'X':
                    case 'Z':
                        LettreOut = '2';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'D':
                    case 'T':
                        LettreOut = '3';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'L':
                        LettreOut = '4';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'M':
                    case 'N':
                        LettreOut = '5';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'R':
                        LettreOut = '6';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                }
                Lettre = LettreOut;
                if (Sons > lonmax)
                {
                    break;
                }
            }

            return w_return;
        }
        /// <summary>
        /// Sound method 2 uses the same loop, repeat rule and four-digit cap as method 1, but with
        /// nine finer groups. Prepared JUS gives :2 in method 1, where J and S share group 2 and
        /// collapse, and :78 here.
        /// </summary>
        private string f_Soundex_Methode_2(string p_Mot)
        {
            char[] lCode;
            int x;
            char Lettre;
            char LettreOut = '0';
            Lettre = '0';
            int Sons;
            int lonmax = 4;
            Sons = 1;

            lCode = p_Mot.ToCharArray();
            int lonmot = p_Mot.Length - 1;
            string w_return = ":";

            for (x = 0; x <= lonmot; x++)
            {
                switch (lCode[x])
                {
                    case 'B':
                    case 'P':
                        LettreOut = '1';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'C':
                    case 'K':
                    case 'Q':
                        LettreOut = '2';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'D':
                    case 'T':
                        LettreOut = '3';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'L':
                        LettreOut = '4';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'M':
                    case 'N':
                        LettreOut = '5';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'R':
                        LettreOut = '6';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'G':
                    case 'J':
                        LettreOut = '7';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'S':
                    case 'X':
                    case 'Z':
                        LettreOut = '8';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'F':
                    case 'V':
                        LettreOut = '9';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                }
                Lettre = LettreOut;
                if (Sons > lonmax)
                {
                    break;
                }
            }

            return w_return;
        }
        /// <summary>
        /// Sound method 3: B/D/P/T, G/J and S/X/Z are dropped in last position, and M/N are written
        /// with no repeat check only before a vowel or as first letter, never last. Unlike method
        /// 1, a vowel sets LettreOut to 1, so it separates two letters of the same group: prepared
        /// TATA gives :22. The cap is four codes.
        /// </summary>
        private string f_Soundex_Methode_3(string p_Mot)
        {
            // D'après pseudo-code trouvé sur internet
            string voy = "AEIOU";
            char[] lCode;
            int x, lonmot;
            char Lettre;
            char LettreOut = '0';
            Lettre = '0';
            int Sons;
            int lonmax = 4;
            Sons = 1;

            lCode = p_Mot.ToCharArray();
            lonmot = p_Mot.Length - 1;
            string w_return = ":";

            for (x = 0; x <= lonmot; x++)
            {
                switch (lCode[x])
                {
                    case 'A':
                    case 'E':
                    case 'I':
                    case 'O':
                    case 'U':
                        LettreOut = '1';
                        // Sons == 1 means nothing has been written yet, so only a leading vowel
                        // yields 1; prepared ARBRE gives :1828.
                        if (Sons == 1)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'B':
                    case 'D':
                    case 'P':
                    case 'T':
                        LettreOut = '2';
                        // A final letter of this group still sets LettreOut but writes nothing;
                        // prepared JAT gives :5 in this method.
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'C':
                    case 'K':
                    case 'Q':
                        LettreOut = '3';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'F':
                    case 'V':
                        LettreOut = '4';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'G':
                    case 'J':
                        LettreOut = '5';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'L':
                        LettreOut = '6';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'M':
                    case 'N':
                        LettreOut = '7';
                        if (x < lonmot)
                        {
                            // Prepared MONT gives :7: M counts as the first letter, N is skipped
                            // because T follows, and the final T is dropped.
                            if (x == 0 || (voy.IndexOf(lCode[x + 1]) > -1))
                            {
                                w_return += Convert.ToString(LettreOut);
                                Sons += 1;
                            }
                        }
                        break;
                    case 'R':
                        LettreOut = '8';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'S':
                    case 'X':
                    case 'Z':
                        LettreOut = '9';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                }
                Lettre = LettreOut;
                if (Sons > lonmax)
                {
                    break;
                }
            }

            return w_return;
        }
        private string f_Soundex_Methode_4(string p_Mot)
        {
            // D'après pseudo-code trouvé dans 
            // "Du bon usage de la distance de Damerau-Levenshtein ..."
            string voy = "AEIOU";
            char[] lCode;
            int x, y, lonmot;
            char Lettre;
            char LettreOut = '0';
            Lettre = '0';
            int Sons;
            int lonmax = 5;
            Sons = 1;
            int Voyelle = 1;

            lCode = p_Mot.ToCharArray();
            lonmot = p_Mot.Length - 1;
            string w_return = ":";

            for (x = 0; x <= lonmot; x++)
            {
                switch (lCode[x])
                {
                    case 'A':
                    case 'E':
                        LettreOut = 'A';
                        if (Voyelle == 1 & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                            Voyelle += 1;
                        }
                        break;
                    case 'I':
                        LettreOut = 'I';
                        if (Voyelle == 1 & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                            Voyelle += 1;
                        }
                        break;
                    case 'O':
                    case 'U':
                        LettreOut = 'U';
                        if (Voyelle == 1 & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                            Voyelle += 1;
                        }
                        break;
                    case 'B':
                    case 'D':
                    case 'P':
                    case 'T':
                        LettreOut = '2';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'C':
                    case 'K':
                    case 'Q':
                        LettreOut = '3';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'F':
                    case 'V':
                        LettreOut = '4';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'G':
                    case 'J':
                        LettreOut = '5';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'L':
                        LettreOut = '6';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'M':
                    case 'N':
                        LettreOut = '7';
                        if (x < lonmot)
                        {
                            if (x == 0 || (voy.IndexOf(lCode[x + 1])) > -1)
                            {
                                w_return += Convert.ToString(LettreOut);
                                Sons += 1;
                            }
                        }
                        break;
                    case 'R':
                        LettreOut = '8';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'S':
                    case 'X':
                    case 'Z':
                        LettreOut = '9';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                }
                Lettre = LettreOut;
                if (Sons > lonmax)
                {
                    break;
                }
            }

            return w_return;
        }
        /// <summary>
        /// Spelling counterpart of f_Calculer_Soundex_Mot, with the same trimming and length checks
        /// and the prefix "!"; only method 1 exists, so any other number returns the bare "!".
        /// </summary>
        private string f_Calculer_Spelling_Mot(string p_Mot, int p_Methode)
        {
            string MotTrim = "";
            string MotPrepare = "";
            string w_ok = "!";

            MotTrim = p_Mot.Replace(" ", "");
            if (MotTrim.Length < 2)
            {
                return w_ok;
            }
            MotPrepare = f_Preparer_Mot(MotTrim);
            if (MotPrepare.Length < 2)
            {
                return w_ok;
            }

            switch (p_Methode)
            {
                case 1:
                    w_ok = f_Spelling_Methode_1(MotPrepare);
                    break;
            }
            return w_ok;
        }
        /// <summary>
        /// Spelling method 1 keeps a readable skeleton of up to six characters after "!". Letters
        /// fall into classes (vowels, B/D/P/T, C/K/Q, F/V, G/J, L, M/N, R, S/X/Z, digits), and only
        /// the first of consecutive letters in one class is written. H and W neither write nor
        /// break a run. Vowels, B/D/P/T, F/V and digits write the letter itself; the other classes
        /// write K, J, L, N, R or Z. B/D/P/T and S/X/Z are dropped in last position. Prepared
        /// KARCON gives !KARKON.
        /// </summary>
        private string f_Spelling_Methode_1(string p_Mot)
        {
            char[] lCode;
            int x, lonmot;
            char Lettre;
            char LettreOut = '0';
            Lettre = '0';
            int Sons;
            int lonmax = 6;
            Sons = 1;

            lCode = p_Mot.ToCharArray();
            lonmot = p_Mot.Length - 1;
            string w_return = "!";

            for (x = 0; x <= lonmot; x++)
            {
                switch (lCode[x])
                {
                    case 'A':
                    case 'E':
                    case 'I':
                    case 'O':
                    case 'U':
                        // A vowel right after a vowel is skipped, and so is an E in last position:
                        // prepared PORTE gives !PORT.
                        LettreOut = 'A';
                        // pour traiter le cas COEUR et COEUROMÈTRE
                        if (LettreOut != Lettre & (x < lonmot | Convert.ToString(lCode[x]) != "E"))
                        {
                            w_return += Convert.ToString(lCode[x]);
                            Sons += 1;
                        }
                        break;
                    case 'B':
                    case 'D':
                    case 'P':
                    case 'T':
                        LettreOut = 'B';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(lCode[x]);
                            Sons += 1;
                        }
                        break;
                    case 'C':
                    case 'K':
                    case 'Q':
                        LettreOut = 'K';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'F':
                    case 'V':
                        LettreOut = 'F';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(lCode[x]);
                            Sons += 1;
                        }
                        break;
                    case 'G':
                    case 'J':
                        LettreOut = 'J';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'L':
                        LettreOut = 'L';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'M':
                    case 'N':
                        LettreOut = 'N';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'R':
                        LettreOut = 'R';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case 'S':
                    case 'X':
                    case 'Z':
                        LettreOut = 'Z';
                        if (LettreOut != Lettre & x < lonmot)
                        {
                            w_return += Convert.ToString(LettreOut);
                            Sons += 1;
                        }
                        break;
                    case '0':
                    case '1':
                    case '2':
                    case '3':
                    case '4':
                    case '5':
                    case '6':
                    case '7':
                    case '8':
                    case '9':
                        // All digits share one class, so consecutive digits contribute only the
                        // first: prepared A2024 gives !A2.
                        LettreOut = '9';
                        if (LettreOut != Lettre)
                        {
                            w_return += Convert.ToString(lCode[x]);
                            Sons += 1;
                        }
                        break;
                }
                Lettre = LettreOut;
                if (Sons > lonmax)
                {
                    break;
                }
            }

            return w_return;
        }
        /// <summary>
        /// Normalizes a word before coding. StringTools replaces accents, the text is upper-cased,
        /// and then fixed replacements run in order. Each Replace works on the output of the
        /// previous one, so longer patterns come before the shorter ones they contain: SCH and CHR
        /// before CH, EAU before AU, IEU before IE. Finally the ending is simplified: for ER the R
        /// is trimmed and an E appended, and for ES the S is trimmed.
        /// </summary>
        private string f_Preparer_Mot(string p_Mot)
        {
            string w_return = "";

            w_return = StringTools.Remplacer_Caracteres_Accentues(p_Mot).ToUpper();
            // Remplacements complémentaires personnels

            // ç --> S
            w_return = w_return.Replace("ç", "S");
            // Y --> I : YOURT --> IOURT
            w_return = w_return.Replace("Y", "I");
            // PH --> F : PHARE --> FARE
            w_return = w_return.Replace("PH", "F");
            // SCH --> S : SCHBRLICK --> SBRLICK
            w_return = w_return.Replace("SCH", "S");
            // CHR --> KR : CHRISTOPHE --> KRISTOFE
            w_return = w_return.Replace("CHR", "KR");
            // CH --> J : CHAUSSETTE --> JOSSETTE
            w_return = w_return.Replace("CH", "J");
            // QU --> Q : QUOCQUE --> QOCQUE
            w_return = w_return.Replace("QU", "Q");
            // GU --> K : GUIDE --> KIDE
            w_return = w_return.Replace("GU", "K");
            // GA GO --> KA KO : GARCON --> KARSON
            w_return = w_return.Replace("GA", "KA");
            w_return = w_return.Replace("GO", "KO");
            w_return = w_return.Replace("GR", "KR");
            // CE CI --> SE SI
            w_return = w_return.Replace("CE", "SE");
            w_return = w_return.Replace("CI", "SI");
            // EAU AU --> O
            w_return = w_return.Replace("EAU", "O");
            w_return = w_return.Replace("AU", "O");
            w_return = w_return.Replace("AI", "E");
            w_return = w_return.Replace("IEU", "E");
            w_return = w_return.Replace("OE", "E");
            // OI --> A : FROID --> FRAD
            w_return = w_return.Replace("OI", "A");
            // OU --> O
            w_return = w_return.Replace("OU", "O");
            // IO --> O
            w_return = w_return.Replace("UI", "I");
            w_return = w_return.Replace("IE", "E");
            w_return = w_return.Replace("IA", "A");
            w_return = w_return.Replace("IO", "O");
            w_return = w_return.Replace("IU", "U");
            // L'IONNAIS --> LE IONNAIS
            w_return = w_return.Replace("L'", "LE");
            // D'ARLY --> DE ARLY
            w_return = w_return.Replace("D'", "DE");
            w_return = w_return.Replace("'", "");
            // -ER -ES
            if (w_return.EndsWith("ER"))
            {
                // From an upper-cased CHANTER: CH gives JANTER, no later pattern applies, and this
                // ending gives JANTEE.
                w_return = w_return.TrimEnd('R') + "E";
            }
            if (w_return.EndsWith("ES"))
            {
                w_return = w_return.TrimEnd('S');
            }

            return w_return;
        }
        /// <summary>
        /// Splits text into words. Letters and digits are kept, an apostrophe stays on its word and
        /// ends it, and other characters become spaces. A dot followed by two letters or digits
        /// separates words (AB.CD gives AB and CD). Any other dot is kept only when p_avec_points
        /// is true, so S.N.C.F stays one word S.N.C.F with it and becomes SNCF without. Text that
        /// is empty after trimming gives one empty word, not an empty array.
        /// </summary>
        private string[] f_Diviser_Mots(string p_Texte, bool p_avec_points)
        {
            char[] lCode;
            int x, xx;
            string Texte = "";
            string Texte2 = "";

            // & becomes ET with spaces around it, so it forms a word of its own.
            lCode = p_Texte.Replace("&", " ET ").ToCharArray();
            xx = lCode.Length - 1;
            for (x = 0; x <= xx; x++)
            {
                if (char.IsLetterOrDigit(lCode[x]))
                {
                    Texte += Convert.ToString(lCode[x]);
                }
                else if (lCode[x] == '\'')
                {
                    Texte += lCode[x].ToString() + " ";
                }
                else if (lCode[x] == '.')
                {
                    if ((x + 2 <= xx) && (char.IsLetterOrDigit(lCode[x + 1]) & char.IsLetterOrDigit(lCode[x + 2])))
                    {
                        Texte += " ";
                    }
                    else
                    {
                        if (p_avec_points)
                        {
                            Texte += Convert.ToString(lCode[x]);
                        }
                    }
                }
                else
                {
                    Texte += " ";
                }
            }
            Texte2 = Texte.Trim(' ').Replace("  ", " ").Replace("  ", " ");
            string[] lMots;
            if (Texte2.Length == 0)
            {
                lMots = new String[] { "" };
            }
            else
            {
                lMots = Texte2.Split();
            }
            return lMots;
        }
        /// <summary>
        /// Drops short words while more than two remain. Pass 1 removes words of one letter, pass 2
        /// words of up to two letters, and pass 3 words of up to three. A pass's result is kept
        /// only if at least two words survive. LE CHAT DE LA MAISON keeps all five after pass 1 and
        /// CHAT MAISON after pass 2, where the loop stops; input of one or two words is returned as
        /// given.
        /// </summary>
        private string[] f_Selectionner_Mots(string[] p_TabIn)
        {
            string[] Tab, Tab2;
            int w_i = 0;
            Tab = p_TabIn;
            Tab2 = p_TabIn;
            while (Tab.GetUpperBound(0) > 1 && w_i < 3)
            {
                w_i += 1;
                Tab = f_Eliminer_Mots(Tab, w_i);
                if (Tab.GetUpperBound(0) > 0)
                {
                    Tab2 = Tab;
                }
            }

            return Tab2;
        }
        /// <summary>
        /// After each word that contains a dot, adds a copy without dots, and resets and then sets
        /// _Existe_points; S.N.C.F gives S.N.C.F and SNCF.
        /// </summary>
        private string[] f_Detecter_Points(string[] p_TabIn)
        {
            ArrayList ArrayTemp = new ArrayList();
            int w_i, w_imax;
            _Existe_points = false;
            w_imax = p_TabIn.GetUpperBound(0);
            {
                int loopTo = w_imax;
                for (w_i = 0; w_i <= loopTo; w_i++)
                {
                    ArrayTemp.Add(p_TabIn[w_i]);
                    if (p_TabIn[w_i].Contains("."))
                    {
                        _Existe_points = true;
                        ArrayTemp.Add(p_TabIn[w_i].Replace(".", ""));
                    }
                }
            }
            return (string[])ArrayTemp.ToArray(Type.GetType("System.String"));
        }
        /// <summary>
        /// Keeps, in order, only words longer than p_NbLettres; the result can be empty.
        /// </summary>
        private string[] f_Eliminer_Mots(string[] p_TabIn, int p_NbLettres)
        {
            ArrayList ArrayTemp = new ArrayList();
            int w_i, w_imax;
            w_imax = p_TabIn.GetUpperBound(0);
            {
                var loopTo = w_imax;
                for (w_i = 0; w_i <= loopTo; w_i++)
                {
                    if (p_TabIn[w_i].Length > p_NbLettres)
                    {
                        ArrayTemp.Add(p_TabIn[w_i]);
                    }
                }
            }
            return (string[])ArrayTemp.ToArray(Type.GetType("System.String"));
        }

        /// <summary>
        /// Resets every reference array to one empty word, the state in which CalcSearchRank
        /// returns 0.
        /// </summary>
        private void f_Init_tableaux_ref()
        {
            _Ref_Exactly = new string[1] { "" };
            _Ref_Clean = new string[1] { "" };
            _Ref_Spelling = new string[1] { "" };
            _Ref_Soundex = new string[1] { "" };
        }

        /// <summary>
        /// CalcSoundex uses sound method 4 alone, CalcSpelling uses spelling method 1 alone, and
        /// CalcSpellingSoundex uses both; without p_LongueurMax the length is unlimited.
        /// </summary>
        public string CalcSoundex(string p_Mot)
        {
            return CalcSpellingSoundex_byMethod(p_Mot, int.MaxValue, 0, 4);
        }

        public string CalcSoundex(string p_Mot, int p_LongueurMax)
        {
            return CalcSpellingSoundex_byMethod(p_Mot, p_LongueurMax, 0, 4);
        }

        public string CalcSpelling(string p_Mot)
        {
            return CalcSpellingSoundex_byMethod(p_Mot, int.MaxValue, 1, 0);
        }

        public string CalcSpelling(string p_Mot, int p_LongueurMax)
        {
            return CalcSpellingSoundex_byMethod(p_Mot, p_LongueurMax, 1, 0);
        }

        public string CalcSpellingSoundex(string p_Mot)
        {
            return CalcSpellingSoundex_byMethod(p_Mot, int.MaxValue, 1, 4);
        }

        public string CalcSpellingSoundex(string p_Mot, int p_LongueurMax)
        {
            return CalcSpellingSoundex_byMethod(p_Mot, p_LongueurMax, 1, 4);
        }

        /// <summary>
        /// Codes each word of p_Texte and appends, per word, its spelling key and then its sound
        /// key. A method of 0 skips that kind of key, and a bare prefix from a too-short word is
        /// dropped. For a word that prepares to JAT, methods 1 and 4 give !JA plus :5A, so !JA:5A.
        /// Empty text gives an empty string, and a null p_Texte throws on Length.
        /// </summary>
        public string CalcSpellingSoundex_byMethod(string p_Texte, int p_LongueurMax, int p_MethodeSpelling, int p_MethodeSoundex)
        {
            string[] tabMots;
            int indexMax;
            string txtSoundex, txtSpelling;
            string w_return = "";

            if (p_Texte.Length == 0)
            {
                return w_return;
            }

            // Dots are dropped here, so a dotted abbreviation is coded as one dot-free word.
            tabMots = f_Diviser_Mots(p_Texte, false);
            indexMax = tabMots.GetUpperBound(0);
            if (indexMax == 0 && tabMots[0].Length == 0)
            {
                return w_return;
            }

            {
                int loopTo = indexMax;
                for (int w_i = 0; w_i <= loopTo; w_i++)
                {
                    if (p_MethodeSpelling > 0)
                    {
                        txtSpelling = f_Calculer_Spelling_Mot(tabMots[w_i], p_MethodeSpelling);
                        if (txtSpelling == "!")
                        {
                            txtSpelling = "";
                        }
                    }
                    else
                    {
                        txtSpelling = "";
                    }
                    if (p_MethodeSoundex > 0)
                    {
                        txtSoundex = f_Calculer_Soundex_Mot(tabMots[w_i], p_MethodeSoundex);
                        if (txtSoundex == ":")
                        {
                            txtSoundex = "";
                        }
                    }
                    else
                    {
                        txtSoundex = "";
                    }
                    // Words are added whole, and the loop stops at the first one that would pass
                    // p_LongueurMax; later, shorter words are not tried. With p_LongueurMax 5, the
                    // example above gives an empty string.
                    if ((w_return.Length + txtSpelling.Length + txtSoundex.Length) > p_LongueurMax)
                    {
                        break;
                    }
                    w_return = w_return + txtSpelling + txtSoundex;
                }
            }

            return w_return;
        }

        /// <summary>
        /// Stores the reference for CalcSearchRank and must be called before it. Ref_Clean holds
        /// the accent-free words after f_Selectionner_Mots, and Ref_Spelling and Ref_Soundex hold
        /// their keys at the same indexes. Returns true when a usable word exists, including a
        /// single one-letter word whose keys stay empty. Blank text resets all arrays and returns
        /// false.
        /// </summary>
        public bool InitSearchRank(string p_RefText)
        {
            bool w_ok = false;
            int indexMax = 0;

            if (p_RefText.Trim().Length > 0)
            {
                _Ref_Exactly = f_Diviser_Mots(p_RefText.ToUpper(), true);
                _Ref_Exactly = f_Selectionner_Mots(_Ref_Exactly);
                _Ref_Exactly = f_Detecter_Points(_Ref_Exactly);

                // Ref_Clean is split again from the accent-free text and gets no dot-free copies,
                // so its indexes need not line up with Ref_Exactly; only Ref_Clean drives the
                // indexes used for ranking.
                p_RefText = StringTools.Remplacer_Caracteres_Accentues(p_RefText);
                _Ref_Clean = f_Diviser_Mots(p_RefText.ToUpper(), true);
                _Ref_Clean = f_Selectionner_Mots(_Ref_Clean);

                indexMax = _Ref_Clean.GetUpperBound(0);
                _Ref_Spelling = new string[indexMax + 1];
                _Ref_Soundex = new string[indexMax + 1];
                if (indexMax > 0)
                {
                    int loopTo = indexMax;
                    // Keys come from the public CalcSpelling and CalcSoundex, which split and
                    // prepare each word again; a one-letter word among several gets empty keys.
                    for (int w_i = 0, loopTo1 = loopTo; w_i <= loopTo1; w_i++)
                    {
                        _Ref_Spelling[w_i] = CalcSpelling(_Ref_Clean[w_i]);
                        _Ref_Soundex[w_i] = CalcSoundex(_Ref_Clean[w_i]);
                    }
                    w_ok = true;
                }
                else if (_Ref_Clean[0].Length > 1)
                {
                    _Ref_Spelling[0] = CalcSpelling(_Ref_Clean[0]);
                    _Ref_Soundex[0] = CalcSoundex(_Ref_Clean[0]);
                    w_ok = true;
                }
                else if (_Ref_Clean[0].Length == 1)
                {
                    _Ref_Spelling[0] = "";
                    _Ref_Soundex[0] = "";
                    w_ok = true;
                }
                else
                {
                    _Ref_Spelling[0] = "";
                    _Ref_Soundex[0] = "";
                }
            }
            else
            {
                f_Init_tableaux_ref();
            }

            return w_ok;
        }

        /// <summary>
        /// Scores p_FindText against the stored reference, from 0 (no reference) to 8. Each
        /// searched word claims at most one unclaimed reference word, in index order. It tries
        /// first whether it starts with that word's accent-free form, then whether its spelling key
        /// starts with the stored one, then the same for its sound key. The counts per level and
        /// compt_enchainement are then mapped to a rank that depends on whether the reference has
        /// one, two or more words.
        /// </summary>
        public int CalcSearchRank(string p_FindText)
        {
            string[] tabMots;
            string motComputed;
            bool[] tabFound;
            int index, indexMax, indexRef;
            int compt_Clean = 0, compt_Spelling = 0, compt_Soundex = 0, compt_enchainement = 0;

            indexMax = _Ref_Clean.GetUpperBound(0);
            // A reference left as one empty word (never initialized, blank, or with no word after
            // splitting) scores 0 for any text.
            if (indexMax == 0)
            {
                if (_Ref_Clean[0].Length == 0)
                {
                    return 0;
                }
            }


            p_FindText = StringTools.Remplacer_Caracteres_Accentues(p_FindText);
            // Dots stay in the searched words only when the reference had dotted words, so a
            // dotted abbreviation can match its dotted reference.
            tabMots = f_Diviser_Mots(p_FindText.ToUpper(), _Existe_points);
            indexRef = tabMots.GetUpperBound(0);

            // One flag per reference word, so each is counted at most once per call.
            tabFound = new bool[indexMax + 1];
            bool w_found, w_words_found;
            int w_i, w_j;
            {
                int loopTo = indexMax;
                for (w_i = 0; w_i <= loopTo; w_i++)
                {
                    tabFound[w_i] = false;
                }
            }
            {
                int loopTo = indexRef;
                for (index = 0; index <= loopTo; index++)
                {
                    w_found = false;
                    w_words_found = false;
                    motComputed = tabMots[index];
                    {
                        int loopTo1 = indexMax;
                        for (w_j = 0; w_j <= loopTo1; w_j++)
                        {
                            if (!tabFound[w_j])
                            {
                                // Prefix match: with reference CHAT, both CHATS and CHATEAU match
                                // at this level.
                                if (motComputed.StartsWith(_Ref_Clean[w_j]))
                                {
                                    tabFound[w_j] = true;
                                    w_found = true;
                                    w_words_found = true;
                                    compt_Clean += 1;
                                    break;
                                }
                            }
                        }
                    }
                    if (!w_found)
                    {
                        // The whole searched word is recoded and compared by prefix with each
                        // unclaimed Ref_Spelling key.
                        motComputed = CalcSpelling(tabMots[index]);
                        {
                            int loopTo2 = indexMax;
                            for (w_j = 0; w_j <= loopTo2; w_j++)
                            {
                                if (!tabFound[w_j])
                                {
                                    if (motComputed.StartsWith(_Ref_Spelling[w_j]))
                                    {
                                        tabFound[w_j] = true;
                                        w_found = true;
                                        w_words_found = true;
                                        compt_Spelling += 1;
                                        break;
                                    }
                                }
                            }
                        }
                        if (!w_found)
                        {
                            // A match at this sound level does not set w_words_found, so it never
                            // starts a chain.
                            motComputed = CalcSoundex(tabMots[index]);
                            {
                                int loopTo3 = indexMax;
                                for (w_j = 0; w_j <= loopTo3; w_j++)
                                {
                                    if (!tabFound[w_j])
                                    {
                                        if (motComputed.StartsWith(_Ref_Soundex[w_j]))
                                        {
                                            tabFound[w_j] = true;
                                            w_found = true;
                                            compt_Soundex += 1;
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // After an accent-free or spelling match, w_j still holds the matched
                    // reference index. A chain counts when the next searched word starts with the
                    // next reference word or its sound key. With reference CHAT NOIR and CHATS
                    // NOIRS, CHATS matches index 0 and NOIRS starts with NOIR, so
                    // compt_enchainement is 1 and the rank is 8.
                    if (w_words_found && index < indexRef && w_j < indexMax)
                    {
                        if (tabMots[index + 1].StartsWith(_Ref_Clean[w_j + 1]) ||
                           tabMots[index + 1].StartsWith(_Ref_Soundex[w_j + 1]))
                        {
                            compt_enchainement += 1;
                        }
                    }
                }
            }
            int w_return = 0;

            // One reference word: an accent-free match gives 8 if the searched text is one word
            // and 6 otherwise, or 4 for a one-letter reference; a spelling match gives 4; a sound
            // match or no match gives 1.
            if (indexMax == 0)
            {
                if (compt_Clean == 1)
                {
                    if (_Ref_Clean[0].Length == 1)
                    {
                        w_return = 4;
                    }
                    else
                    {
                        w_return = Convert.ToInt32(Microsoft.VisualBasic.Interaction.IIf(indexRef == 0, 8, 6));
                    }
                }
                else if (compt_Spelling == 1)
                {
                    w_return = 4;
                }
                else
                {
                    w_return = 1;
                }
            }
            else if (indexMax == 1)
            {
                // Two reference words: a chain gives 8; otherwise the rank falls with weaker
                // matches, from 7 for two accent-free matches down to 2 for one spelling match
                // alone or two sound matches, and 1 below that.
                if (compt_enchainement > 0)
                {
                    w_return = 8;
                }
                else if (compt_Clean > 1)
                {
                    w_return = 7;
                }
                else if (compt_Clean == 1 & compt_Spelling > 0)
                {
                    w_return = 6;
                }
                else if (compt_Clean == 1 & compt_Soundex > 0)
                {
                    w_return = 5;
                }
                else if (compt_Clean == 1)
                {
                    w_return = 4;
                }
                else if (compt_Spelling > 1)
                {
                    w_return = 4;
                }
                else if (compt_Spelling == 1 & compt_Soundex > 0)
                {
                    w_return = 3;
                }
                else if (compt_Spelling == 1)
                {
                    w_return = 2;
                }
                else if (compt_Soundex > 1)
                {
                    w_return = 2;
                }
                else
                {
                    w_return = 1;
                }
            }
            else
            {
                // Three or more reference words: a chain or three accent-free matches give 8. Two
                // accent-free matches give 7 with a spelling match besides and 6 without. One
                // accent-free match gives 6, 5 or 4 as a spelling match, a sound match or neither
                // is added. Then come 4, 3 and 2 for two spelling matches, one spelling match or
                // two sound matches.
                if (compt_enchainement > 0)
                {
                    w_return = 8;
                }
                else if (compt_Clean > 2)
                {
                    w_return = 8;
                }
                else if (compt_Clean == 2)
                {
                    if (compt_Spelling > 0)
                    {
                        w_return = 7;
                    }
                    else
                    {
                        w_return = 6;
                    }
                }
                else if (compt_Clean == 1)
                {
                    if (compt_Spelling > 0)
                    {
                        w_return = 6;
                    }
                    else if (compt_Soundex > 0)
                    {
                        w_return = 5;
                    }
                    else
                    {
                        w_return = 4;
                    }
                }
                else if (compt_Spelling > 1)
                {
                    w_return = 4;
                }
                else if (compt_Spelling == 1)
                {
                    w_return = 3;
                }
                else if (compt_Soundex > 1)
                {
                    w_return = 2;
                }
                else
                {
                    w_return = 1;
                }
            }

            return w_return;
        }
    }
}
