/*
 * Exercises the kernel's text, number, file and stream helpers against known inputs and expected
 * outputs. Facts that need files get a fresh folder under the temp path from f_Dossier, so
 * backups, encodings and CSV exports never meet files from another run; the folders are not
 * deleted. Many facts chain calls whose results feed each other, such as encrypt then decrypt or
 * convert then convert back, so a pass shows that both directions agree. Contact is the plain type
 * that the XML serialiser writes and reads back.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using System.Xml;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// Public, with a parameterless constructor and public read-write properties, the shape
    /// XmlStream_SerialisesToAStringAndBack writes and reads back.
    /// </summary>
    public class Contact
    {
        public string Nom { get; set; }
        public int Age { get; set; }
    }

    /// <summary>Kernel jobs that work on text, numbers, files and streams.</summary>
    public class KernelToolsTests
    {
        /// <summary>
        /// Returns a new, empty folder with a GUID in its name; callers leave it in place.
        /// </summary>
        private static string f_Dossier()
        {
            string l_Dossier = Path.Combine(Path.GetTempPath(), "kernjobs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(l_Dossier);
            return l_Dossier;
        }

        [Fact]
        public void Cryptographie_TripleDesOnStringsStreamsAndXml()
        {
            var oCrypto = new ClaCryptographie(eDomaineCrypto.client_serveur, "A1B2EGKJ");
            string l_Crypte = oCrypto.Get_Chaine_Encryptee("données été");
            Assert.NotEqual("données été", l_Crypte);
            // Another object with the same key reads it: that is how client and server share it.
            Assert.Equal("données été", new ClaCryptographie(eDomaineCrypto.client_serveur, "A1B2EGKJ").Get_Chaine_Decryptee(l_Crypte));
            // A text that is not encrypted comes back unchanged.
            Assert.Equal("pas crypté", oCrypto.Get_Chaine_Decryptee("pas crypté"));
            // A different key does not throw; decryption is reported as failed by the false
            // return.
            Assert.False(new ClaCryptographie(eDomaineCrypto.client_serveur, "C3D4EGKJ").DecrypteChaine(l_Crypte));

            Stream l_Source = new MemoryStream(Encoding.UTF8.GetBytes("contenu du flux"));
            Stream l_Crypte2 = new MemoryStream();
            // The streams are passed by ref, and each result is read back through the same
            // variables after the call.
            oCrypto.EncrypteFlux(ref l_Source, ref l_Crypte2);
            Stream l_Clair = new MemoryStream();
            oCrypto.DecrypteFlux(ref l_Crypte2, ref l_Clair);
            Assert.Equal("contenu du flux", Encoding.UTF8.GetString(((MemoryStream)l_Clair).ToArray()));

            var l_Doc = new XmlDocument();
            l_Doc.LoadXml("<config><licence>CLE-123</licence><nom>x</nom></config>");
            // Only the named element is encrypted; DecrypteXMLDoc takes no element name and is
            // expected to restore the licence text anyway.
            oCrypto.EncrypteXMLElement(ref l_Doc, "licence");
            Assert.DoesNotContain("CLE-123", l_Doc.OuterXml);
            oCrypto.DecrypteXMLDoc(ref l_Doc);
            Assert.Equal("CLE-123", l_Doc.SelectSingleNode("//licence").InnerText);
        }

        [Fact]
        public void NumerationTools_Base32HexCrcXorAndMd5()
        {
            // Five hex digits hold 20 bits, and each base32 digit holds 5, so the result has 4
            // digits and converts back to the same hex.
            string l_Base32 = NumerationTools.Convert_Hexa_To_Base32("3FA9C");
            Assert.Equal(4, l_Base32.Length);
            Assert.Equal("3FA9C", NumerationTools.Convert_Base32_To_Hexa(l_Base32));
            // The width of 4 pads to four base32 digits, enough because 12345 is below 2^20 =
            // 1048576.
            Assert.Equal(12345, NumerationTools.Convert_Base32_To_Integer(NumerationTools.Convert_Integer_To_Base32(12345, 4)));
            Assert.Equal("00FF", NumerationTools.Convert_Integer_To_Hexa(255, 4));
            Assert.Equal(255, NumerationTools.Convert_Hexa_To_Integer("FF"));
            // CRC-16/MODBUS check value of "123456789".
            Assert.Equal("4B37", NumerationTools.Calculer_CRC_16("313233343536373839"));
            // The key is shorter than the data; applying the same key twice restores the input,
            // since XOR is its own inverse.
            string l_Xor = NumerationTools.XorHexa("0123456789ABCDEF", "5A3C");
            Assert.Equal("0123456789ABCDEF", NumerationTools.XorHexa(l_Xor, "5A3C"));
            // The MD5 of "abc" is the standard test vector, written in upper-case hex.
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", NumerationTools.Calculer_Hachage_MD5("abc"));
            Assert.True(NumerationTools.IsHexaString("0A9F"));
            Assert.False(NumerationTools.IsHexaString("1I"));
        }

        [Fact]
        public void StringTools_VersionsGroupsCodesAndLines()
        {
            // The sign is the reverse of CompareTo: 1 when the second version is greater. In the
            // third case 2.1 beats 2.0.5 on its second part (1 > 0), whatever the lengths, so the
            // result is -1.
            Assert.Equal(1, StringTools.Comparer_Versions("1.2.1", "2.0.5"));
            Assert.Equal(0, StringTools.Comparer_Versions("2.0.5", "2.0.5"));
            Assert.Equal(-1, StringTools.Comparer_Versions("2.1", "2.0.5"));
            Assert.Equal("123-4567", StringTools.Grouper("1234567"));
            // 3 and 12 take two digits each, then the number in "E#45" is padded to four:
            // 0312-0045, the same form claException uses for Code_Erreur.
            Assert.Equal("0312-0045", StringTools.Format_Error(3, 12, "E#45"));
            Assert.Equal("Elephant", StringTools.Remplacer_Caracteres_Accentues("Eléphant"));
            Assert.Equal("Bonjour", StringTools.FirstLetterToUpper("bonjour"));
            Assert.Equal(2, StringTools.Compter_Occurences("a-b-c", "-"));
            Assert.True(StringTools.Est_Adresse_Email("nom@vendor.example"));
            Assert.False(StringTools.Est_Adresse_Email("nom.vendor.example"));
        }

        [Fact]
        public void FileTools_NamesBackupsAndEncodings()
        {
            // The outer spaces are trimmed, ':' and '/' become '_', and the inner space is kept.
            Assert.Equal("Rapport_ 2_3", FileTools.Convert_String_to_FileName(" Rapport: 2/3 "));

            string l_Dossier = f_Dossier();
            string l_Fichier = Path.Combine(l_Dossier, "data.xml");
            File.WriteAllText(l_Fichier, "été", new UTF8Encoding(true));
            // The second backup finds data.xml.bak already present and writes data.xml(2).bak
            // instead of overwriting it.
            FileTools.CreateBackup(l_Fichier, false);
            FileTools.CreateBackup(l_Fichier, false);
            Assert.True(File.Exists(l_Fichier + ".bak"));
            Assert.True(File.Exists(Path.Combine(l_Dossier, "data.xml(2).bak")));
            // With true the source is moved, not copied, into the given folder, which the call
            // creates.
            FileTools.CreateBackup(l_Fichier, true, false, Path.Combine(l_Dossier, "sauve"));
            Assert.False(File.Exists(l_Fichier));
            Assert.True(File.Exists(Path.Combine(l_Dossier, "sauve", "data.xml.bak")));

            string l_Utf8 = Path.Combine(l_Dossier, "sauve", "data.xml.bak");
            // The byte order mark written by UTF8Encoding(true) is what lets the detection report
            // UTF-8.
            Assert.Equal(Encoding.UTF8, FileTools.GetFileEncoding(l_Utf8));
            using (StreamReader l_Lecteur = FileTools.OpenEncodedTextFileReader(l_Utf8))
                Assert.Equal("été", l_Lecteur.ReadToEnd());
            // Converting to another file keeps the source.
            Assert.True(FileTools.Convert_UTF8_to_ANSI(l_Utf8, Path.Combine(l_Dossier, "data.ansi.xml")));
            Assert.Equal("été", File.ReadAllText(l_Utf8));
            // CanWrite probes the path without leaving a file behind.
            Assert.True(FileTools.CanWrite(Path.Combine(l_Dossier, "nouveau.txt")));
            Assert.False(File.Exists(Path.Combine(l_Dossier, "nouveau.txt")));
        }

        [Fact]
        public void SqlTools_BuildsAFilterThatADataViewApplies()
        {
            // The rows test each case: the prefix at the start, the prefix after a space, the
            // prefix only in another column, and a prefix that holds an apostrophe.
            var l_Table = new DataTable();
            l_Table.Columns.Add("Nom");
            l_Table.Columns.Add("Ville");
            l_Table.Columns.Add("Actif", typeof(int));
            l_Table.Rows.Add("Dupont", "Lyon", 1);
            l_Table.Rows.Add("Jean Dupond", "Paris", 1);
            l_Table.Rows.Add("Martin", "Dupuy", 0);
            l_Table.Rows.Add("D'Uberti", "Nice", 1);

            string l_Filtre = "";
            SqlTools.addLikeStartFilter(ref l_Filtre, new[] { "dup", "d'u" }, "Nom");
            // Each word gives two LIKE terms, one for the start of the value and one for a later
            // word after a space. Apostrophes are doubled, and * is the DataColumn expression
            // wildcard.
            Assert.Equal("(Nom LIKE 'dup*' OR Nom LIKE '* dup*' OR Nom LIKE 'd''u*' OR Nom LIKE '* d''u*')", l_Filtre);
            string l_Coches = "", l_NonCoches = "";
            // With false and 0 the unchecked filter becomes Actif <> 0, as the StringBuilder
            // comparison below confirms.
            SqlTools.addCheckedFilter(ref l_Coches, ref l_NonCoches, false, "Actif", 0);
            SqlTools.addAnd(ref l_Filtre, l_NonCoches);
            // Rows one and two match the name terms and row four matches the apostrophe term; row
            // three has the prefix only in Ville and Actif 0, so 3 rows.
            Assert.Equal(3, l_Table.Select(l_Filtre).Length);

            // The StringBuilder overloads build the same text.
            var l_Builder = new StringBuilder();
            SqlTools.addLikeStartFilter(l_Builder, new[] { "dup", "d'u" }, "Nom");
            SqlTools.addAnd(l_Builder, "Actif <> 0");
            Assert.Equal(l_Filtre, l_Builder.ToString());
            // A second operand that contains OR is wrapped in parentheses, so AND applies to all
            // of it.
            Assert.Equal("Ville = 'Lyon' AND (Actif <> 0 OR Nom = 'x')", SqlTools.addAndStr("Ville = 'Lyon'", "Actif <> 0 OR Nom = 'x'"));
            // Two groups joined by OR are wrapped as a whole, so AND binds to both.
            Assert.Equal("Ville = 'Lyon' AND ((Actif = 0) OR (Nom = 'x'))", SqlTools.addAndStr("Ville = 'Lyon'", "(Actif = 0) OR (Nom = 'x')"));

            Assert.Equal("'l''eau'", SqlTools.Prepare("l'eau"));
            // The decimal separator is a point whatever the current culture.
            Assert.Equal("12.5", SqlTools.Prepare(12.5));
            // Dates use the #MM/dd/yyyy# literal form of DataColumn expressions.
            Assert.Equal("#03/01/2024#", SqlTools.Prepare(new DateTime(2024, 3, 1)));
            // The ids are joined by commas without spaces, ready to go inside IN (...).
            Assert.Equal("3,7,9", SqlTools.ConvertListIdToInClause(new List<int> { 3, 7, 9 }));
        }

        [Fact]
        public void CsvStreamWriter_WritesRowsWithSeparatorsQuotesAndDecimalComma()
        {
            // The default separator is ';' and the default decimal mark is a comma, as the
            // expected lines show.
            string l_Chemin = Path.Combine(f_Dossier(), "export.csv");
            var oCsv = new claCsvStreamWriter(l_Chemin);
            oCsv.AddValue("Nom");
            // A value that contains the separator is written in double quotes.
            oCsv.AddValue("a;b");
            oCsv.NewLine();
            // A second NewLine on an empty row writes no blank line: the file has only two lines.
            oCsv.NewLine();
            // A double passed as object gets the decimal comma, a DateTime the form yyyy-MM-dd
            // HH:mm:ss, and DBNull an empty field.
            oCsv.AddValue((object)12.5);
            oCsv.AddValue(new DateTime(2024, 3, 1, 14, 5, 0));
            oCsv.AddValue(DBNull.Value);
            oCsv.Close();
            Assert.Equal(new[] { "Nom;\"a;b\"", "12,5;2024-03-01 14:05:00;" }, File.ReadAllLines(l_Chemin));

            // The third argument appends, so the new row is the file's third line.
            // ReplaceSeparatorInValues turns ',' into '_' instead of quoting,
            // ExtraLineEndSeparator adds a trailing separator, and with a ',' separator the
            // decimal point is kept.
            var oCsv2 = new claCsvStreamWriter(l_Chemin, ",", true) { ReplaceSeparatorInValues = true, ExtraLineEndSeparator = true };
            oCsv2.AddValue(1.5m);
            oCsv2.AddValue("x,y");
            oCsv2.Close();
            Assert.Equal("1.5,x_y,", File.ReadAllLines(l_Chemin)[2]);

            // A line break inside a value is quoted, so the record stays whole.
            var oCsv3 = new claCsvStreamWriter(l_Chemin);
            oCsv3.AddValue("1\n2");
            oCsv3.Close();
            Assert.Equal("\"1\n2\"", File.ReadAllText(l_Chemin).TrimEnd());
        }

        [Fact]
        public void OoCalcTools_RangesColumnsAndColours()
        {
            // The arguments are zero-based (row, column, row, column): row 54 becomes 55, and
            // column 26, after A to Z, becomes AA.
            Assert.Equal("A1:AA55", OoCalcTools.GetRangeTextBase0(0, 0, 54, 26));
            // The one-based form: column 52 is 26 + 26, so AZ.
            Assert.Equal("B2:AZ10", OoCalcTools.GetRangeText(2, 2, 10, 52));
            // 256 is the last column, IV; anything past it gives an empty string.
            Assert.Equal("IV", OoCalcTools.ColumnNumber_to_Letter(256));
            Assert.Equal("", OoCalcTools.ColumnNumber_to_Letter(257));
            // Red takes the high byte: 255 × 65536 + 128 × 256 + 0 = 16744448.
            Assert.Equal(16744448, OoCalcTools.RGB_to_Integer(255, 128, 0));
            // The alpha channel is dropped.
            Assert.Equal(0x010203, OoCalcTools.Color_to_Integer(Color.FromArgb(9, 1, 2, 3)));
        }

        [Fact]
        public void Soundex_FindsWordsThatSoundAlike()
        {
            var oSoundex = new claSoundex();
            Assert.Equal("!JOZET:5U92", oSoundex.CalcSpellingSoundex("CHAUSSETTE"));
            // Two spellings that differ only in a final consonant give the same code.
            Assert.Equal(oSoundex.CalcSoundex("Dupont"), oSoundex.CalcSoundex("Dupond"));
            Assert.NotEqual(oSoundex.CalcSoundex("Dupont"), oSoundex.CalcSoundex("Martin"));

            // InitSearchRank keeps the reference text; each CalcSearchRank scores a word against
            // it, ranking an exact word above a sound-alike and a sound-alike above an unrelated
            // word.
            Assert.True(oSoundex.InitSearchRank("Jean Dupont"));
            int l_Exact = oSoundex.CalcSearchRank("Dupont");
            int l_Phonetique = oSoundex.CalcSearchRank("Dupond");
            Assert.True(l_Exact > l_Phonetique, l_Exact + " / " + l_Phonetique);
            Assert.True(l_Phonetique > oSoundex.CalcSearchRank("Martin"));
        }

        [Fact]
        public void XmlStream_SerialisesToAStringAndBack()
        {
            var oXml = new claXmlStream();
            string l_Texte = oXml.Serialiser(new Contact { Nom = "Léa", Age = 31 });
            // The text starts with '<', so nothing such as a byte order mark or whitespace comes
            // before the markup.
            Assert.Equal('<', l_Texte[0]);
            Assert.Contains("<Nom>Léa</Nom>", l_Texte);
            object l_Objet = new Contact();
            // The result comes back through the ref parameter, filled from the text.
            new claXmlStream().Deserialiser(l_Texte, ref l_Objet);
            Assert.Equal("Léa", ((Contact)l_Objet).Nom);
            Assert.Equal(31, ((Contact)l_Objet).Age);

            // The raw form has no declaration and no namespace attributes, on one line.
            Assert.Equal("<Contact><Nom>Léa</Nom><Age>31</Age></Contact>", oXml.Serialiser_brut(new Contact { Nom = "Léa", Age = 31 }));
            Assert.StartsWith("<Contact>", oXml.ToText());
        }

        [Fact]
        public void ChaineOptions_TokensAndBitsInTheirPlaces()
        {
            // Two parts give 48 characters, 24 per part.
            var oOptions = new claChaineOptions(2);
            Assert.Equal(48, oOptions.OPT.Length);
            oOptions.SetOptionJeton(3, 257);
            Assert.Equal("0073", oOptions.GetOptionString(1, 4));
            // The token was set to 257 but reads back 250, so values are capped at 250.
            Assert.Equal(250, oOptions.GetOptionJeton(3));
            // Setting bits 2 and 4 of position 48 gives 2 + 8 = 10, the hex digit A, so bit n
            // weighs 2^(n-1), and the string keeps its length.
            oOptions.SetOptionBool(48, 2, true);
            oOptions.SetOptionBool(48, 4, true);
            Assert.EndsWith("A", oOptions.OPT);
            Assert.True(oOptions.GetOptionBool(48, 4));
            Assert.False(oOptions.GetOptionBool(48, 1));
            Assert.Equal(48, oOptions.OPT.Length);
            // A string of 30 characters needs two parts of up to 24.
            Assert.Equal(2, new claChaineOptions(new string('1', 30)).NbParties);
        }

        [Fact]
        public void Exception_KeepsSeveralMessages()
        {
            var oEx = new claException(3, 12, "E#45", "Premier");
            oEx.addMessage("Second");
            // The messages are joined with CRLF; an index past the last message gives "".
            Assert.Equal("Premier\r\nSecond", oEx.Message);
            Assert.Equal("Second", oEx.getMessage(1));
            Assert.Equal("", oEx.getMessage(2));
            Assert.Equal("0312-0045", oEx.Code_Erreur);

            // A wrapped system exception keeps its message, is flagged as such, and records the
            // function name.
            var oSys = new claException(new InvalidOperationException("interne"), "f_Test");
            Assert.Equal("interne", oSys.Message);
            Assert.Equal(true, oSys.isSystemException);
            Assert.Equal("f_Test", oSys.nomFonction);
        }
    }
}
