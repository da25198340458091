/*
 * Checks the kernel's settings and log classes on real files in temporary folders:
 * claXmlIniManager saving, reloading, importing INI text, rejecting broken documents and
 * encrypting a section; claJournal writing, purging and timing; ClaRegistryManager writing and
 * deleting a value; ClaIniFile reading a section line by line; and claTableurSettings setting
 * defaults by language and keeping the user's choice across reloads. Each file-based test gets its
 * own GUID-named folder from f_Dossier, so no two tests share files. Most reread what they wrote
 * through a second instance to prove it reached storage.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Threading;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>Kernel jobs that keep settings and logs: XML settings, log file, registry, INI files, spreadsheet settings.</summary>
    public class KernelSettingsTests
    {
        /// <summary>
        /// Each call makes a new GUID-named folder under the temp path and creates it before
        /// returning its path.
        /// </summary>
        private static string f_Dossier()
        {
            string l_Dossier = Path.Combine(Path.GetTempPath(), "kernjobs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(l_Dossier);
            return l_Dossier;
        }

        [Fact]
        public void XmlIniManager_SavesAFileAndReadsItBack()
        {
            string l_Chemin = Path.Combine(f_Dossier(), "essai.settings.xml");
            var oXml = new claXmlIniManager();
            oXml.Init_ThisPath(l_Chemin);
            Assert.True(oXml.SetValue("Connexion", "Port", "9100"));
            oXml.SetTriplet("Connexion", "Serveur", "localhost", "secours");
            oXml.Save();

            // A second instance loads the saved file, so the reads below prove the values reached
            // disk; the lowercase names show lookups ignore case, and Sections lists the section
            // lowercased.
            var oRelu = new claXmlIniManager(l_Chemin, eXmlIniLocation.ThisPath);
            Assert.Equal("9100", oRelu.GetValue("connexion", "port"));
            Assert.Equal(new[] { "localhost", "secours" }, oRelu.GetTriplet("Connexion", "Serveur"));
            // A missing key yields the supplied default.
            Assert.Equal("absent", oRelu.GetValue("Connexion", "Autre", "absent"));
            Assert.Contains("connexion", oRelu.Sections.ToArray());

            // An INI file imported twice: the key before the first header is dropped both times.
            string l_Ini = Path.Combine(f_Dossier(), "essai.ini");
            File.WriteAllLines(l_Ini, new[] { "perdu=1", "[Connexion]", "Port=9200" });
            oRelu.ImportIniFile(l_Ini);
            oRelu.ImportIniFile(l_Ini);
            // After the imports, the INI value 9200 has replaced the 9100 saved earlier.
            Assert.Equal("9200", oRelu.GetValue("connexion", "port"));

            // A settings document that no longer parses is not replaced: the error comes back.
            File.WriteAllText(l_Chemin, "<?xml version=\"1.0\"?><sections><section");
            Assert.ThrowsAny<Exception>(() => new claXmlIniManager().Load_ThisPath(l_Chemin));
            // Anything else is replaced by an empty structure, reported with false.
            File.WriteAllText(l_Chemin, "plain text");
            Assert.False(new claXmlIniManager().Load_ThisPath(l_Chemin));
            // A null path with ThisPath leaves the manager uninitialized, so the first read throws
            // the dedicated exception.
            Assert.Throws<XmlIniManagerNotInitializedException>(() => new claXmlIniManager(null, eXmlIniLocation.ThisPath).GetValue("a", "b"));
        }

        [Fact]
        public void XmlIniManager_EncryptsASectionAndDecryptsIt()
        {
            var oXml = new claXmlIniManager();
            oXml.SetValue("secret", "motdepasse", "abc123");
            oXml.SetValue("public", "nom", "visible");
            // A new TripleDES provider generates its own key and IV; the same object must be used
            // to decrypt.
            using var l_TDES = new TripleDESCryptoServiceProvider();
            oXml.EncrypteSection("secret", l_TDES);
            // ToString gives the document text, from which the plain value must be gone, and a
            // read of the encrypted section returns empty.
            Assert.DoesNotContain("abc123", oXml.ToString());
            Assert.Equal("", oXml.GetValue("secret", "motdepasse"));

            // Decrypting restores the secret value and leaves the public section as it was.
            oXml.DecrypteDoc(l_TDES);
            Assert.Equal("abc123", oXml.GetValue("secret", "motdepasse"));
            Assert.Equal("visible", oXml.GetValue("public", "nom"));
        }

        [Fact]
        public void Journal_WritesPurgesAndTimes()
        {
            string l_Chemin = Path.Combine(f_Dossier(), "journal.txt");
            var oJournal = new claJournal(l_Chemin, true);
            for (int i = 1; i <= 5; i++)
                oJournal.AjouterInfo("ligne " + i);
            oJournal.AjouterWarning("attention");
            Assert.True(oJournal.Warning);
            // PurgerJournal(2) keeps the last two of the six lines, "ligne 5" and "attention",
            // each written as a prefix, " : " and the text.
            oJournal.PurgerJournal(2);
            string[] l_Lignes = File.ReadAllLines(l_Chemin);
            Assert.Equal(2, l_Lignes.Length);
            Assert.EndsWith(" : ligne 5", l_Lignes[0]);
            Assert.EndsWith(" : attention", l_Lignes[1]);

            // Timing marks are kept while the chrono runs and written with StopChrono.
            string l_Chrono = Path.Combine(f_Dossier(), "chrono.txt");
            using (var oChrono = new claJournal(l_Chrono))
            {
                oChrono.StartChrono("début");
                Thread.Sleep(20);
                oChrono.AjouterChrono("étape");
                oChrono.StopChrono("fin");
            }
            string[] l_Marques = File.ReadAllLines(l_Chrono);
            Assert.Equal(3, l_Marques.Length);
            // Each mark is a clock time, then the elapsed time in brackets, then its label; the
            // three lines are the start, step and stop marks.
            Assert.Matches(@"^\d\d:\d\d:\d\d\.\d{3} \(\d\d:\d\d:\d\d\.\d{3}\) étape$", l_Marques[1]);
            Assert.EndsWith(") fin", l_Marques[2]);
        }

        [Fact]
        public void RegistryManager_WritesReadsAndDeletesAValue()
        {
            var oRegistre = new ClaRegistryManager();
            string l_Cle = "kernjobs", l_Nom = "Port", l_Valeur = "9100", l_Defaut = "aucun";
            // The same ref variables serve every call: the default comes back once the value is
            // deleted.
            Assert.True(oRegistre.Write(ref l_Cle, ref l_Nom, ref l_Valeur));
            Assert.Equal("9100", oRegistre.Read(ref l_Cle, ref l_Nom, ref l_Defaut));
            // ReadKey returns one row per value, with the name in column 0 and the value in column
            // 1.
            string[,] l_Valeurs = oRegistre.ReadKey(ref l_Cle);
            Assert.Equal("Port", l_Valeurs[0, 0]);
            Assert.Equal("9100", l_Valeurs[0, 1]);

            oRegistre.Delete(ref l_Cle, ref l_Nom);
            Assert.Equal("aucun", oRegistre.Read(ref l_Cle, ref l_Nom, ref l_Defaut));
            oRegistre.DeleteKey(ref l_Cle);
            // After DeleteKey, ReadKey gives an empty array, whose upper bound is -1.
            Assert.Equal(-1, oRegistre.ReadKey(ref l_Cle).GetUpperBound(0));
        }

        [Fact]
        public void IniFile_ReadsASectionLineByLine_KeysNeedKernel32()
        {
            string l_Chemin = Path.Combine(f_Dossier(), "essai.ini");
            // Zones are split on '|' and counted from 0; in section zones the empty line is
            // skipped, so SectionCount is 2, and "d||f" has an empty zone 1.
            File.WriteAllLines(l_Chemin, new[] { "[autre]", "x|y", "[zones]", "a|b|c", "", "d||f", "[fin]", "z" });
            var oIni = new ClaIniFile();
            oIni.SetFilePath(ref l_Chemin);
            string l_Section = "zones";
            // Only the lines between [zones] and the next header are loaded.
            Assert.True(oIni.LoadSection(ref l_Section));
            Assert.Equal(2, oIni.SectionCount);
            Assert.True(oIni.GetFirstSectionLine());
            Assert.Equal("b", oIni.get_Zone(1));
            Assert.True(oIni.GetNextSectionLine());
            Assert.Equal("", oIni.get_Zone(1));
            Assert.Equal("f", oIni.get_Zone(2));
            Assert.False(oIni.GetNextSectionLine());

            string l_Ligne = "première ligne";
            // A single line, accents included, goes out and comes back unchanged.
            oIni.WriteOneShot(ref l_Ligne);
            Assert.Equal("première ligne", oIni.ReadOneShot());

            // ReadKey/WriteKey go through the kernel32 profile calls, which exist on Windows only.
            string l_Cle = "a";
            // On Windows the branch is skipped, so the test makes no claim there.
            if (Environment.OSVersion.Platform != PlatformID.Win32NT)
                Assert.ThrowsAny<Exception>(() => oIni.ReadKey(ref l_Section, ref l_Cle));
        }

        [Fact]
        public void TableurSettings_ResetsByLanguageAndKeepsTheChoice()
        {
            string l_Chemin = Path.Combine(f_Dossier(), "tableur.settings.xml");
            var oXml = new claXmlIniManager();
            oXml.Init_ThisPath(l_Chemin);
            // claTableurSettings works through the given manager, so saving oXml stores its
            // changes.
            var oTableur = new claTableurSettings(oXml);
            oTableur.OpenOffice_Enabled = true;
            // Loading into an empty manager fills the French defaults and must create the file,
            // with the port at its default and the date format JJ/MM/AAAA.
            oTableur.Load("fr");
            Assert.True(File.Exists(l_Chemin));
            Assert.Equal(oTableur.Numero_Port_DEFAUT, oTableur.Numero_Port);
            Assert.Equal("JJ/MM/AAAA", oTableur.OpenOffice_Format_DateDefaut);

            // NomLogiciel follows Logiciel as soon as it is set.
            oTableur.Logiciel = eVSLogicielTableur.Excel;
            Assert.Equal("Excel", oTableur.NomLogiciel);
            oTableur.Logiciel = eVSLogicielTableur.OpenOfficeCalc;
            oTableur.Numero_Port = 15123;
            // Update pushes the properties into the manager, and Save then writes it to disk.
            oTableur.Update();
            oXml.Save();

            var oRelu = new claTableurSettings(new claXmlIniManager(l_Chemin, eXmlIniLocation.ThisPath));
            // Loading with "en" keeps the software choice and port saved earlier.
            oRelu.Load("en");
            Assert.Equal(eVSLogicielTableur.OpenOfficeCalc, oRelu.Logiciel);
            Assert.Equal("OpenOffice", oRelu.NomLogiciel);
            Assert.Equal(15123, oRelu.Numero_Port);
            // Sections already saved are read, not reset for the new language.
            Assert.Equal("JJ/MM/AAAA", oRelu.Format_DateDefaut);
            Assert.Equal(oTableur.Excel_Format_DateDefaut, oRelu.Excel_Format_DateDefaut);
        }
    }
}
