// Stand-in for Volume Licence Server, the licence server that claClientVLS/claProtocoleClientVLS talk to.
// The real server can't be had. This one speaks its protocol and ALWAYS REFUSES: every request gets
// error 0604 ("the server found no licence"), so no licence check passes through it.
// Request: "04" + "4" + 4 hex digits + Triple-DES text (key from the 4 digits + "EGKJ") of code(3) + arguments.
// Reply: the 4-character code, encrypted with the same key, except for the 90x codes (plain text).
// Usage: mono VlsServer.exe <port>   (listens on 127.0.0.1 only)
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using CalreVo.Kernel;

namespace Stubs.VlsServer
{
    public class VlsListener
    {
        public const string CODE_REFUS = "0604";
        private readonly TcpListener _Listener;

        public VlsListener(int p_Port)
        {
            _Listener = new TcpListener(IPAddress.Loopback, p_Port);
        }

        public int Port => ((IPEndPoint)_Listener.LocalEndpoint).Port;

        public void Start()
        {
            _Listener.Start();
            new Thread(f_Boucle) { IsBackground = true }.Start();
        }

        public void Stop() => _Listener.Stop();

        private void f_Boucle()
        {
            while (true)
            {
                TcpClient l_Client;
                try { l_Client = _Listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                new Thread(() => f_Servir(l_Client)) { IsBackground = true }.Start();
            }
        }

        private static void f_Servir(TcpClient p_Client)
        {
            using (p_Client)
            using (NetworkStream l_Flux = p_Client.GetStream())
            {
                var l_Buffer = new byte[4096];
                int l_Lus;
                try
                {
                    while ((l_Lus = l_Flux.Read(l_Buffer, 0, l_Buffer.Length)) > 0)
                    {
                        string l_Reponse = Repondre(Encoding.GetEncoding("Windows-1252").GetString(l_Buffer, 0, l_Lus));
                        byte[] l_Octets = Encoding.GetEncoding("Windows-1252").GetBytes(l_Reponse);
                        l_Flux.Write(l_Octets, 0, l_Octets.Length);
                    }
                }
                catch (Exception) { }
            }
        }

        /// <summary>The reply to one request: always the refusal code.</summary>
        public static string Repondre(string p_Demande)
        {
            if (p_Demande.Length < 9 || !p_Demande.StartsWith("044"))
                return CODE_REFUS;
            string l_Aleatoire = p_Demande.Substring(3, 4);
            var l_Crypto = new ClaCryptographie(eDomaineCrypto.client_serveur, l_Aleatoire + "EGKJ");
            if (!l_Crypto.DecrypteChaine(p_Demande.Substring(7)))
                return CODE_REFUS;
            string l_Code = l_Crypto.ChaineDecryptee.Length >= 3 ? l_Crypto.ChaineDecryptee.Substring(0, 3) : "";
            Console.WriteLine("VLS request " + l_Code + ": refused (" + CODE_REFUS + ")");
            if (l_Code.StartsWith("90"))
                return CODE_REFUS;
            l_Crypto.EncrypteChaine(CODE_REFUS);
            return l_Crypto.ChaineEncryptee;
        }

        public static void Main(string[] args)
        {
            var l_Serveur = new VlsListener(int.Parse(args[0]));
            l_Serveur.Start();
            Console.WriteLine("VLS stand-in listening on 127.0.0.1:" + l_Serveur.Port + " (refuses every request)");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
