using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Timer = System.Windows.Forms.Timer;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// The error report mail as frmErreur.f_EnvoiMailSmtp builds it.
    /// </summary>
    [Collection("Formulaires")]
    public class MailServiceTests
    {
        private static claMailService f_Email(int p_Port)
        {
            var oEmail = new claMailService();
            oEmail.SmtpServer = "127.0.0.1";
            oEmail.SmtpPort = p_Port;
            oEmail.From = "support@example.test";
            oEmail.To = "support@example.test";
            oEmail.Cc = "admin@example.test";
            oEmail.Cc += ";";
            oEmail.Cc += "user@example.test";
            oEmail.Bcc = "";
            oEmail.Subject = "Anomalie App 1.0 user";
            oEmail.Body = "Description\r\n\r\nRapport";
            return oEmail;
        }

        /// <summary>
        /// Answers one SMTP dialogue and keeps what the client sent.
        /// </summary>
        private static Thread f_Serveur(TcpListener p_Ecoute, StringBuilder p_Recu)
        {
            var oThread = new Thread(() =>
            {
                try
                {
                    using var oClient = p_Ecoute.AcceptTcpClient();
                    oClient.ReceiveTimeout = 5000;
                    var oLecteur = new StreamReader(oClient.GetStream(), Encoding.ASCII);
                    var oEcrivain = new StreamWriter(oClient.GetStream(), Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" };
                    oEcrivain.WriteLine("220 localhost");
                    bool l_Donnees = false;
                    string l_Ligne;
                    while ((l_Ligne = oLecteur.ReadLine()) != null)
                    {
                        lock (p_Recu) p_Recu.AppendLine(l_Ligne);
                        if (l_Donnees)
                        {
                            if (l_Ligne == ".") { l_Donnees = false; oEcrivain.WriteLine("250 OK"); }
                        }
                        else if (l_Ligne.StartsWith("DATA")) { l_Donnees = true; oEcrivain.WriteLine("354 Suite"); }
                        else if (l_Ligne.StartsWith("QUIT")) { oEcrivain.WriteLine("221 Fin"); break; }
                        else oEcrivain.WriteLine("250 OK");
                    }
                }
                catch (Exception) { }
            }) { IsBackground = true };
            oThread.Start();
            return oThread;
        }

        /// <summary>
        /// Answers the preview once it is open: Annuler, or OK with a comment.
        /// </summary>
        private static Timer f_Repondre(string p_Commentaire, bool p_OK)
        {
            var oTimer = new Timer { Interval = 50 };
            oTimer.Tick += (s, e) =>
            {
                var oPreview = Application.OpenForms.OfType<frmMailPreview>().FirstOrDefault();
                if (oPreview == null || !oPreview.Visible) return;
                oTimer.Stop();
                oPreview.Controls.Find("Txt_Comment", true)[0].Text = p_Commentaire;
                ((Button)oPreview.Controls.Find(p_OK ? "btn_OK" : "btn_Annuler", true)[0]).PerformClick();
            };
            oTimer.Start();
            return oTimer;
        }

        [Fact]
        public void RapportDErreur_ApresApercuEstEnvoyeAuServeurSmtp()
        {
            var oEcoute = new TcpListener(IPAddress.Loopback, 0);
            oEcoute.Start();
            var l_Recu = new StringBuilder();
            var oThread = f_Serveur(oEcoute, l_Recu);
            try
            {
                var oEmail = f_Email(((IPEndPoint)oEcoute.LocalEndpoint).Port);
                using (f_Repondre("Je sauvegardais", true))
                    Assert.True(oEmail.ShowMailPreview_Error());
                Assert.True(oEmail.Send());
                Assert.False(oEmail.Flag_erreur_transport);
                Assert.True(oThread.Join(5000));
                string l_Texte = l_Recu.ToString();
                Assert.Contains("MAIL FROM:<support@example.test>", l_Texte);
                Assert.Contains("RCPT TO:<support@example.test>", l_Texte);
                Assert.Contains("RCPT TO:<admin@example.test>", l_Texte);
                Assert.Contains("RCPT TO:<user@example.test>", l_Texte);
                Assert.Contains("Subject: Anomalie App 1.0 user", l_Texte);
                // Corps en base64 entre la ligne vide après les en-têtes et la ligne "."
                string l_Donnees = l_Texte.Substring(l_Texte.IndexOf("\n\n", l_Texte.IndexOf("DATA")) + 2);
                l_Donnees = l_Donnees.Substring(0, l_Donnees.IndexOf("\n.\n")).Replace("\n", "");
                Assert.Equal("Je sauvegardais\r\n\r\nDescription\r\n\r\nRapport", Encoding.UTF8.GetString(Convert.FromBase64String(l_Donnees)));
            }
            finally
            {
                oEcoute.Stop();
            }
        }

        [Fact]
        public void RapportDErreur_AnnuleOuServeurInjoignable()
        {
            var oEcoute = new TcpListener(IPAddress.Loopback, 0);
            oEcoute.Start();
            int l_Port = ((IPEndPoint)oEcoute.LocalEndpoint).Port;
            oEcoute.Stop();
            var oEmail = f_Email(l_Port);
            using (f_Repondre("", false))
                Assert.False(oEmail.ShowMailPreview_Error());
            Assert.False(oEmail.Send());
            Assert.True(oEmail.Flag_erreur_transport);
        }
    }
}
