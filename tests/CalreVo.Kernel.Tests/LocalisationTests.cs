/*
 * Checks argument substitution in localised text, and that reading the language from a corrupt
 * settings file falls back to French and leaves the file readable.
 */
using System;
using System.IO;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    public class LocalisationTests
    {
        [Fact]
        public void GetText_ReplacesArgumentsInAnyOrderAndLineBreaks()
        {
            var oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
            // %2 and %1 are replaced by argument position, not order of appearance, and %/ becomes
            // Environment.NewLine.
            string texte = oLocal.GetText(0, "_#0000", "%2 avant %1%/fin", "un", "deux");
            Assert.Equal("deux avant un" + Environment.NewLine + "fin", texte);
        }

        [Fact]
        public void ReadLanguage_RecreatesACorruptFileAndSaysSo()
        {
            var oXml = new claXmlIniManager();
            oXml.Init_UserFolderGlobal();
            string chemin = oXml.FilePath;
            File.WriteAllText(chemin, "not a settings file");
            var oLocal = new ClaLocalisation();
            // The first read fails on the corrupt file and falls back to "fr"; the second
            // succeeds, which shows the first rewrote the file.
            Assert.False(oLocal.ReadLanguage());
            Assert.Equal("fr", oLocal.Language);
            Assert.True(oLocal.ReadLanguage());
        }
    }
}
