// Stand-in for Volume Media Center (VMC), the companion service that claClientVMC/claClientVMCTableur
// ask to build a spreadsheet. The real service can't be had. This plain stand-in speaks the same
// protocol (claProtocoleClientVMC, not encrypted) and answers each command: it gathers the title
// lines, the column headers and the data rows of the document, and command 195 writes them to the
// requested file as semicolon-separated text (one line per row).
// Request: "03" + software code (1 character) + "0" + command(3) + arguments. Reply: "0OK_..." or "0ERROR_<n> <text>".
// Usage: mono VmcServer.exe <port>   (listens on 127.0.0.1 only)
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Stubs.VmcServer
{
    public class VmcListener
    {
        public const string VERSION = "2.0.5";
        private readonly TcpListener _Listener;
        private readonly List<string> _Lignes = new List<string>();
        private readonly List<string> _Entetes = new List<string>();
        private const string BRUT = "\u0001";

        public VmcListener(int p_Port)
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

        private void f_Servir(TcpClient p_Client)
        {
            // Windows-1252 until the client's test request "000" + "04UTF8" switches to UTF-8.
            Encoding l_Codage = Encoding.GetEncoding("Windows-1252");
            using (p_Client)
            using (NetworkStream l_Flux = p_Client.GetStream())
            {
                var l_Buffer = new byte[65536];
                int l_Lus;
                try
                {
                    while ((l_Lus = l_Flux.Read(l_Buffer, 0, l_Buffer.Length)) > 0)
                    {
                        string l_Demande = l_Codage.GetString(l_Buffer, 0, l_Lus);
                        string l_Reponse;
                        lock (this) l_Reponse = Repondre(l_Demande);
                        byte[] l_Octets = l_Codage.GetBytes(l_Reponse);
                        l_Flux.Write(l_Octets, 0, l_Octets.Length);
                        if (l_Demande.Length > 4 && l_Demande.Substring(4).StartsWith("00004UTF8"))
                            l_Codage = new UTF8Encoding(false);
                    }
                }
                catch (Exception) { }
            }
        }

        /// <summary>The reply to one request.</summary>
        public string Repondre(string p_Demande)
        {
            if (p_Demande.Length < 7 || !p_Demande.StartsWith("03") || p_Demande[3] != '0')
                return "0ERROR_721 Demande mal formée";
            string l_Commande = p_Demande.Substring(4, 3);
            string l_Args = p_Demande.Substring(7);
            Console.WriteLine("VMC command " + l_Commande);
            switch (l_Commande)
            {
                case "000":
                    return "0OK_";
                case "001":
                    return "0OK_" + VERSION.Length.ToString("00") + VERSION;
                case "100":
                    _Lignes.Clear();
                    _Entetes.Clear();
                    return "0OK_";
                case "101":
                case "102":
                case "110":
                case "125":
                    return "0OK_";
                case "105":
                    // "00" + "D" + "00" + length(3) + title
                    _Lignes.Add(l_Args.Length >= 8 ? l_Args.Substring(8) : "");
                    return "0OK_";
                case "115":
                    // "D" + "00" + length(3) + title + ...
                    if (l_Args.Length >= 6 && int.TryParse(l_Args.Substring(3, 3), out int l_Lg) && l_Args.Length >= 6 + l_Lg)
                        _Entetes.Add(l_Args.Substring(6, l_Lg));
                    return "0OK_";
                case "120":
                    return "0OK_";
                case "130":
                case "131":
                    return f_Donnees(l_Args);
                case "195":
                    return f_Sortie_Fichier(l_Args);
                default:
                    return "0ERROR_722 Commande inconnue " + l_Commande;
            }
        }

        // Type(3) + data; a row longer than 240 characters comes in several requests, the later ones typed "CON".
        private string f_Donnees(string p_Args)
        {
            if (p_Args.Length < 3)
                return "0ERROR_725 Données absentes";
            string l_Donnees = p_Args.Substring(3).Replace("</>", "");
            if (p_Args.StartsWith("CON") && _Lignes.Count > 0 && _Lignes[_Lignes.Count - 1].StartsWith(BRUT))
                _Lignes[_Lignes.Count - 1] += l_Donnees;
            else
                _Lignes.Add(BRUT + l_Donnees);
            return "0OK_";
        }

        // Items: length as 2 hex digits (or "L" + 4 digits) + value + colour length(2) + colour.
        private static string f_Valeurs(string p_Donnees)
        {
            var l_Valeurs = new List<string>();
            int i = 0;
            while (i < p_Donnees.Length)
            {
                int l_Lg;
                if (p_Donnees[i] == 'L') { l_Lg = int.Parse(p_Donnees.Substring(i + 1, 4)); i += 5; }
                else { l_Lg = Convert.ToInt32(p_Donnees.Substring(i, 2), 16); i += 2; }
                l_Valeurs.Add(p_Donnees.Substring(i, l_Lg));
                i += l_Lg;
                i += 2 + int.Parse(p_Donnees.Substring(i, 2));
            }
            return string.Join(";", l_Valeurs);
        }

        // Format(4) + path length as 2 hex digits + path.
        private string f_Sortie_Fichier(string p_Args)
        {
            try
            {
                string l_Chemin = p_Args.Substring(6, Convert.ToInt32(p_Args.Substring(4, 2), 16));
                var l_Texte = new List<string>();
                if (_Entetes.Count > 0)
                    l_Texte.Add(string.Join(";", _Entetes));
                foreach (string l_Ligne in _Lignes)
                    l_Texte.Add(l_Ligne.StartsWith(BRUT) ? f_Valeurs(l_Ligne.Substring(BRUT.Length)) : l_Ligne);
                File.WriteAllLines(l_Chemin, l_Texte, new UTF8Encoding(false));
                return "0OK_";
            }
            catch (Exception ex)
            {
                return "0ERROR_726 " + ex.Message;
            }
        }

        public static void Main(string[] args)
        {
            var l_Serveur = new VmcListener(int.Parse(args[0]));
            l_Serveur.Start();
            Console.WriteLine("VMC stand-in listening on 127.0.0.1:" + l_Serveur.Port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
