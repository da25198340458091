/*
 * Exercises kernel network classes against loopback listeners only: ClaTcpServeur with
 * ClaTcpClient, claClientVMCTableur and claClientVMC with VmcListener, and claWebClient with
 * UpdateListener. Each server is started before its client and stopped in finally. Server calls
 * that block while waiting for a client run on a Task, so the test thread can act as the client
 * and check the task's result afterwards. PortLibre finds an unused port, and EnDeuxFois splits a
 * write so that reads which must gather partial data are exercised.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using CalreVo.Kernel;
using Stubs.UpdateServer;
using Stubs.VmcServer;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>Kernel jobs that talk over the network, on loopback only, with the stand-ins of stubs/.</summary>
    public class KernelNetworkTests
    {
        /// <summary>
        /// Binding port 0 makes the system choose an unused port, which is read back and released,
        /// so the caller can bind it or use it as a port where nothing listens.
        /// </summary>
        internal static int PortLibre()
        {
            var l_Ecoute = new TcpListener(IPAddress.Loopback, 0);
            l_Ecoute.Start();
            int l_Port = ((IPEndPoint)l_Ecoute.LocalEndpoint).Port;
            l_Ecoute.Stop();
            return l_Port;
        }

        /// <summary>
        /// Sends the first four bytes, waits 20 ms, then sends the rest, so the reader is likely to
        /// get the text in two reads; the text must encode to at least four bytes, and the accented
        /// test strings rely on the reader decoding Windows-1252.
        /// </summary>
        private static void EnDeuxFois(TcpClient p_Client, string p_Texte)
        {
            byte[] l_Octets = Encoding.GetEncoding("Windows-1252").GetBytes(p_Texte);
            p_Client.GetStream().Write(l_Octets, 0, 4);
            Thread.Sleep(20);
            p_Client.GetStream().Write(l_Octets, 4, l_Octets.Length - 4);
        }

        [Fact]
        public void TcpClientAndServer_ExchangeARequestAndItsAnswer()
        {
            int l_Port = PortLibre();
            var oServeur = new ClaTcpServeur { Numero_Port = l_Port.ToString(), ReceiveTimeout = 5 };
            oServeur.Start_listener();
            try
            {
                // Attente_Demande_Client blocks until a client connects, so the server side runs
                // on a Task and returns the request it read for checking after the reply.
                Task<string> l_Tache = Task.Run(() =>
                {
                    oServeur.Attente_Demande_Client();
                    string l_Demande = "";
                    oServeur.Lire_Demande_Client(ref l_Demande);
                    oServeur.Envoi_Reponse_Serveur("réponse à " + l_Demande);
                    return l_Demande;
                });
                var oClient = new ClaTcpClient { Nom_serveur = "127.0.0.1", Numero_Port = l_Port.ToString(), ReceiveTimeout = 5 };
                Assert.True(oClient.Connexion_Serveur(), oClient.Message_Erreur);
                // Accented text in both directions checks that characters survive the round trip.
                Assert.True(oClient.Envoi_Demande_Client("demande été"));
                string l_Reponse = "";
                Assert.True(oClient.Lire_Reponse_Serveur(ref l_Reponse), oClient.Message_Erreur);
                Assert.Equal("réponse à demande été", l_Reponse);
                // The 5000 ms bound keeps a stuck server task from hanging the test.
                Assert.True(l_Tache.Wait(5000));
                Assert.Equal("demande été", l_Tache.Result);
                Assert.StartsWith("127.0.0.1:", oServeur.Point_Distant);
                oClient.Deconnexion_Serveur();
            }
            finally
            {
                oServeur.Stop_listener();
            }

            // A request, then an answer, that come in two pieces a moment apart are read whole.
            oServeur.Start_listener();
            // A plain TcpListener plays the server for the reply half, since only ClaTcpClient's
            // reading is under test there.
            var l_Ecoute = new TcpListener(IPAddress.Loopback, 0);
            l_Ecoute.Start();
            try
            {
                Task<string> l_Lecture = Task.Run(() =>
                {
                    oServeur.Attente_Demande_Client();
                    string l_Demande = "";
                    oServeur.Lire_Demande_Client(ref l_Demande);
                    return l_Demande;
                });
                // A raw TcpClient sends the request so EnDeuxFois controls the split; disposing it
                // closes the connection after the second piece.
                using (var l_Brut = new TcpClient("127.0.0.1", l_Port))
                    EnDeuxFois(l_Brut, "demande en deux");
                Assert.Equal("demande en deux", l_Lecture.Result);

                // Accepting runs on a Task because AcceptTcpClient blocks until ClaTcpClient
                // connects just below.
                Task l_Envoi = Task.Run(() => { using (var l_Brut = l_Ecoute.AcceptTcpClient()) EnDeuxFois(l_Brut, "réponse en deux"); });
                var oClient = new ClaTcpClient { Nom_serveur = "127.0.0.1", Numero_Port = ((IPEndPoint)l_Ecoute.LocalEndpoint).Port.ToString(), ReceiveTimeout = 5 };
                Assert.True(oClient.Connexion_Serveur(), oClient.Message_Erreur);
                string l_Reponse = "";
                Assert.True(oClient.Lire_Reponse_Serveur(ref l_Reponse), oClient.Message_Erreur);
                Assert.Equal("réponse en deux", l_Reponse);
                Assert.True(l_Envoi.Wait(5000));
                oClient.Deconnexion_Serveur();
            }
            finally
            {
                oServeur.Stop_listener();
                l_Ecoute.Stop();
            }

            // No server: the connection fails with the reason.
            var oSansServeur = new ClaTcpClient { Nom_serveur = "127.0.0.1", Numero_Port = PortLibre().ToString() };
            // PortLibre released that port, so nothing answers and the message must begin with the
            // connect-method prefix.
            Assert.False(oSansServeur.Connexion_Serveur());
            Assert.StartsWith("TCP Client Exception (Connect Method)", oSansServeur.Message_Erreur);

            // In a remote session the port is shifted by the session number.
            Environment.SetEnvironmentVariable("SESSIONNAME", "RDP-Tcp#3");
            try
            {
                // With SESSIONNAME "RDP-Tcp#3" and base 8000, the expected port is 8000 + 3 =
                // 8003.
                oServeur.Set_Numero_Port_TSE_From_SESSIONNAME(8000);
                Assert.Equal("8003", oServeur.Numero_Port);
            }
            finally
            {
                // Setting the variable to null removes it, so later tests see no remote session.
                Environment.SetEnvironmentVariable("SESSIONNAME", null);
            }
        }

        [Fact]
        public void ClientVMCTableur_BuildsASpreadsheetThroughTheService()
        {
            // Port 0 gives VmcListener a system-chosen loopback port, which its Port property
            // reads back from the listener's endpoint.
            var oService = new VmcListener(0);
            oService.Start();
            try
            {
                string l_Fichier = Path.Combine(Path.GetTempPath(), "kernjobs-" + Guid.NewGuid().ToString("N") + ".xlsx");
                var oClient = new claClientVMCTableur("4");
                Assert.True(oClient.Connexion_Serveur("127.0.0.1", oService.Port), oClient.Message_Erreur);
                // VmcListener answers command 001 with its VERSION prefixed by its two-digit
                // length, "05", and the client is expected to expose just "2.0.5".
                Assert.Equal("2.0.5", oClient.Version_VMC);
                Assert.True(oClient.Version_VMC_Compatible);
                // The listener keeps headers and rows across requests until command 100 clears
                // them, and writes them only when command 195 arrives.
                Assert.True(oClient.Initialiser_Nouveau_Document());
                Assert.True(oClient.Ajouter_Entete_Colonne("Nom", "@"));
                Assert.True(oClient.Ajouter_Entete_Colonne("Remarque", "@"));
                Assert.True(oClient.Ajouter_Type_Ligne_Detail());
                // Each item ends with a slash and may carry a colour; the expected file has "Lyon"
                // alone because the listener skips the colour part of each item.
                Assert.True(oClient.Ajouter_Donnees_Detail(new List<string> { "Léa/", "Lyon/R255000000" }));
                // A row longer than 240 characters goes out in several requests.
                string l_Long = new string('x', 300);
                // 300 characters exceed 240, so the row must go out in several requests, which the
                // listener joins through its CON continuation type.
                Assert.True(oClient.Ajouter_Donnees_Detail(new List<string> { "Marc/", l_Long + "/" }));
                Assert.True(oClient.Ajouter_Sortie_Fichier(l_Fichier, "XLSX"));
                Assert.True(oClient.Finaliser_Document());
                // The listener writes the headers joined by semicolons, then one semicolon-joined
                // line per row, whatever the file extension, giving exactly these three lines.
                Assert.Equal(new[] { "Nom;Remarque", "Léa;Lyon", "Marc;" + l_Long }, File.ReadAllLines(l_Fichier));

                // An error answer keeps the connection and gives "[code] message".
                string l_Reponse = "";
                // Command 999 is unknown to the listener, which answers 0ERROR_722; the client is
                // expected to turn that into "[E#722]" plus the text.
                Assert.False(oClient.Envoi_Demande_Client("0340999", ref l_Reponse));
                Assert.Equal("[E#722] Commande inconnue 999", oClient.Message_Erreur);
                oClient.Deconnexion_Serveur();
            }
            finally
            {
                oService.Stop();
            }

            var oSansService = new claClientVMC("4");
            // With nothing listening, the test fails and Version_VMC is left at "?".
            Assert.False(oSansService.Tester_Connexion("127.0.0.1", PortLibre()));
            Assert.Equal("?", oSansService.Version_VMC);
        }

        [Fact]
        public void WebClient_DownloadsFromTheUpdateSiteStandIn()
        {
            string l_Site = Path.Combine(Path.GetTempPath(), "kernjobs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(l_Site, "download", "produit"));
            // The list content is arbitrary; the test only checks that it comes back unchanged.
            File.WriteAllText(Path.Combine(l_Site, "download", "produit", "produit_update.xml"), "<sections />");
            var oSite = new UpdateListener(0, l_Site);
            oSite.Start();
            IWebProxy l_Proxy = WebRequest.DefaultWebProxy;
            // The setting that points www.vendor.example at this machine: the HTTP proxy.
            WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + oSite.Port);
            try
            {
                var oWeb = new claWebClient();
                // The default base address is checked because the relative paths below are
                // resolved against it and then routed through the proxy.
                Assert.Equal("http://www.vendor.example", oWeb.BaseAddress);
                Assert.True(oWeb.CheckInternet(), oWeb.Message);
                string l_Local = Path.Combine(l_Site, "recu.xml");
                Assert.True(oWeb.DownloadFile("download/produit/produit_update.xml", l_Local), oWeb.Message);
                Assert.Equal("<sections />", File.ReadAllText(l_Local));
                // A missing file must fail with 404 in Message, and the file downloaded just
                // before to the same local path must be gone as well.
                Assert.False(oWeb.DownloadFile("download/produit/absent.exe", l_Local));
                Assert.Contains("404", oWeb.Message);
                Assert.False(File.Exists(l_Local));
            }
            finally
            {
                WebRequest.DefaultWebProxy = l_Proxy;
                oSite.Stop();
            }
        }
    }
}
