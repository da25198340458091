/*
 * Builds an error report with claEnvInfos from a thrown exception and checks that InfosText holds
 * the titled report with the software name, the message, the given source name, the machine name
 * and the version, ending with a dashed rule and two CRLF pairs.
 */
using System;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>Environment report.</summary>
    public class EnvInfosTests
    {
        [Fact]
        public void EnvInfos_ReportsAnErrorWithTheMachineAndTheApplication()
        {
            Exception l_Erreur;
            // Throwing and catching gives the exception a real stack trace, unlike one that is
            // only constructed.
            try { throw new InvalidOperationException("boum"); }
            catch (Exception ex) { l_Erreur = ex; }
            var oInfos = new claEnvInfos();
            oInfos.Construire_Infos_Erreur("VAS", "1.0", l_Erreur, "f_Test");
            string l_Texte = oInfos.InfosText;
            Assert.Contains("Rapport d'erreur VAS", l_Texte);
            Assert.Contains("Message : boum", l_Texte);
            Assert.Contains("Source exception : f_Test", l_Texte);
            Assert.Contains("Nom machine        : " + Environment.MachineName, l_Texte);
            Assert.Contains("Version            : 1.0", l_Texte);
            Assert.Contains("Instance Northwind non installée", l_Texte);
            Assert.EndsWith("------------------------------------------------------------------\r\n\r\n", l_Texte);
        }
    }
}
