/*
 * Drives the error report form end to end against a throwaway SMTP server on a loopback port.
 * f_Serveur answers one connection on a background thread and records every line the client sends.
 * f_Envoyer opens frmErreur through ScreenTests.Piloter, where a Windows Forms timer answers the
 * mail preview and closes the final message box, capturing its text. The success fact then decodes
 * the recorded subject and base64 body; the failure fact cancels first, then sends again after
 * stopping the listener, so the connection fails.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Timer = System.Windows.Forms.Timer;
using CalreVo.Kernel;
using Xunit;
using static CalreVo.Kernel.Tests.ScreenTests;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// The error report mail sent from frmErreur's Envoyer button over SMTP (f_EnvoiMailSmtp), the
    /// screens driven from timers (ScreenTests.Piloter).
    /// </summary>
    [Collection("Screens")]
    public class MailServiceTests
    {
        /// <summary>
        /// Answers one SMTP dialogue and keeps what the client sent.
        /// </summary>
        private static Thread f_Serveur(TcpListener p_Ecoute, StringBuilder p_Recu)
        {
            // Only one client is accepted; once its dialogue ends, the thread exits.
            var oThread = new Thread(() =>
            {
                try
                {
                    using var oClient = p_Ecoute.AcceptTcpClient();
                    // A client that stalls for 5 s makes the read throw, which the catch below
                    // absorbs, ending the thread.
                    oClient.ReceiveTimeout = 5000;
                    var oLecteur = new StreamReader(oClient.GetStream(), Encoding.ASCII);
                    var oEcrivain = new StreamWriter(oClient.GetStream(), Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" };
                    // SMTP needs the server to speak first, so the greeting goes out before any
                    // read.
                    oEcrivain.WriteLine("220 localhost");
                    bool l_Donnees = false;
                    string l_Ligne;
                    while ((l_Ligne = oLecteur.ReadLine()) != null)
                    {
                        // Locked because the test thread reads the same builder.
                        lock (p_Recu) p_Recu.AppendLine(l_Ligne);
                        // Inside DATA every line is message text until a lone ".", and only that
                        // line gets a 250 reply.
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
        /// Types a description in frmErreur and clicks Envoyer; answers the preview (Annuler, or OK
        /// with a comment), closes the message box that ends the sending and returns its text ("" when
        /// none). Mono shows the VB MsgBox as a MessageBox form, which keeps its text in msgbox_text.
        /// </summary>
        private static string f_Envoyer(int p_Port, string p_Commentaire, bool p_OK)
        {
            var oErreur = new frmErreur { AppName = "App", Version = "1.0", SmtpServer = "127.0.0.1", SmtpPort = p_Port,
                SupportEmail = "support@example.test", AdminEmail = "admin@example.test", UserEmail = "user@example.test", UserName = "user" };
            oErreur.Formulaire_Configurer(f_Exception());
            string l_Message = "";
            bool l_Repondu = false;
            // A Windows Forms timer ticks on the UI thread, so it still runs inside the modal
            // loops of ShowDialog and the preview.
            var oTimer = new Timer { Interval = 50 };
            oTimer.Tick += (s, e) =>
            {
                var oPreview = Application.OpenForms.OfType<frmMailPreview>().FirstOrDefault(f => f.Visible);
                // l_Repondu makes the preview answered once, even if it is still visible on the
                // next tick.
                if (oPreview != null && !l_Repondu)
                {
                    l_Repondu = true;
                    Ctl<TextBox>(oPreview, "Txt_Comment").Text = p_Commentaire;
                    Ctl<Button>(oPreview, p_OK ? "btn_OK" : "btn_Annuler").PerformClick();
                }
                var oBoite = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.GetType().Name == "MessageBoxForm");
                if (oBoite == null) return;
                // The text is read by reflection from the private field where Mono's message box
                // form keeps it.
                l_Message = (string)oBoite.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(oBoite);
                oBoite.Close();
            };
            Piloter<frmErreur>(() => oErreur.ShowDialog(), f =>
            {
                Ctl<TextBox>(f, "txt_Description").Text = "Description";
                // Disposing the timer after PerformClick returns relies on the click's dialogs
                // being closed by then, which the next assertion checks for the preview.
                using (oTimer)
                {
                    oTimer.Start();
                    Ctl<Button>(f, "btn_Envoyer").PerformClick();
                }
                Assert.True(l_Repondu);
                // Abort closes frmErreur, so ShowDialog returns and Piloter can finish.
                Ctl<Button>(f, "btn_Abort").PerformClick();
            });
            oErreur.Dispose();
            return l_Message;
        }

        [Fact]
        public void RapportDErreur_ApresApercuEstEnvoyeAuServeurSmtp()
        {
            // Port 0 lets the system choose a free port, read back from LocalEndpoint.
            var oEcoute = new TcpListener(IPAddress.Loopback, 0);
            oEcoute.Start();
            var l_Recu = new StringBuilder();
            var oThread = f_Serveur(oEcoute, l_Recu);
            try
            {
                Assert.Equal("Un email a été envoyé avec succès.", f_Envoyer(((IPEndPoint)oEcoute.LocalEndpoint).Port, "Je sauvegardais", true));
                // The server thread ends after QUIT, so the join shows the dialogue ran to its
                // end.
                Assert.True(oThread.Join(5000));
                string l_Texte = l_Recu.ToString();
                // The support address is the sender, and all three configured addresses are
                // recipients.
                Assert.Contains("MAIL FROM:<support@example.test>", l_Texte);
                Assert.Contains("RCPT TO:<support@example.test>", l_Texte);
                Assert.Contains("RCPT TO:<admin@example.test>", l_Texte);
                Assert.Contains("RCPT TO:<user@example.test>", l_Texte);
                // Sujet encodé en "Q" (RFC 2047) pour le "à" de l'heure : ses =XX se lisent comme des %XX.
                string l_Sujet = Uri.UnescapeDataString(l_Texte.Split('\n').First(l => l.StartsWith("Subject: ")).Replace('=', '%'));
                Assert.Contains("?Anomalie App 1.0 user sur [" + Environment.MachineName + "] le ", l_Sujet);
                // Corps en base64 entre la ligne vide après les en-têtes et la ligne "."
                string l_Donnees = l_Texte.Substring(l_Texte.IndexOf("\n\n", l_Texte.IndexOf("DATA")) + 2);
                // The base64 body is wrapped over several lines, so the breaks are removed before
                // decoding.
                l_Donnees = l_Donnees.Substring(0, l_Donnees.IndexOf("\n.\n")).Replace("\n", "");
                string l_Corps = Encoding.UTF8.GetString(Convert.FromBase64String(l_Donnees));
                // The body puts the preview comment first, then the typed description, then the
                // report.
                Assert.StartsWith("Je sauvegardais\r\n\r\nDescription\r\n\r\n", l_Corps);
                Assert.Contains("Rapport d'erreur App", l_Corps);
                Assert.Contains("Message : boum", l_Corps);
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
            var l_Recu = new StringBuilder();
            // The same listener is kept open while cancelling, so any mail sent by mistake would
            // show up in l_Recu.
            f_Serveur(oEcoute, l_Recu);
            try
            {
                // Annuler in the preview: nothing is sent and no message follows.
                Assert.Equal("", f_Envoyer(l_Port, "", false));
                Assert.Equal("", l_Recu.ToString());
            }
            finally
            {
                // With the listener stopped, nothing accepts on the port, so the next send cannot
                // connect.
                oEcoute.Stop();
            }
            // The port now closed: the failure is told.
            Assert.Equal("La connexion avec le serveur de messagerie a échoué.\r\nL'email n'a pas pu être envoyé.", f_Envoyer(l_Port, "", true));
        }
    }
}
