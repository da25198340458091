// Stand-in for the vendor's update web site http://www.vendor.example, which claWebClient and
// claAutoUpdate download from (download/<product>/<product>_update.xml and the files it names).
// The site can't be had. This small HTTP server serves a local update folder: a GET for
// /download/<product>/<file> (or for http://www.vendor.example/download/... when it is used as
// the HTTP proxy) returns <folder>/download/<product>/<file>, or 404.
// The kernel's code keeps the name www.vendor.example; to point that name at this machine, set the
// HTTP proxy: environment variable http_proxy=http://127.0.0.1:<port> (Mono reads it), or
// WebRequest.DefaultWebProxy in a test.
// Usage: mono UpdateServer.exe <port> <folder>   (listens on 127.0.0.1 only)
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Stubs.UpdateServer
{
    public class UpdateListener
    {
        private readonly TcpListener _Listener;
        private readonly string _Dossier;

        public UpdateListener(int p_Port, string p_Dossier)
        {
            _Listener = new TcpListener(IPAddress.Loopback, p_Port);
            _Dossier = Path.GetFullPath(p_Dossier);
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
            using (p_Client)
            using (NetworkStream l_Flux = p_Client.GetStream())
            {
                try
                {
                    var l_Lecteur = new StreamReader(l_Flux, Encoding.ASCII);
                    string[] l_Requete = (l_Lecteur.ReadLine() ?? "").Split(' ');
                    while (!string.IsNullOrEmpty(l_Lecteur.ReadLine())) { }
                    string l_Chemin = l_Requete.Length > 1 ? l_Requete[1] : "/";
                    // Proxy form: "GET http://www.vendor.example/download/... HTTP/1.1"
                    if (Uri.TryCreate(l_Chemin, UriKind.Absolute, out Uri l_Uri))
                        l_Chemin = l_Uri.AbsolutePath;
                    string l_Fichier = Path.GetFullPath(Path.Combine(_Dossier, Uri.UnescapeDataString(l_Chemin).TrimStart('/')));
                    byte[] l_Corps;
                    string l_Statut;
                    if (l_Requete[0] == "GET" && l_Fichier.StartsWith(_Dossier) && File.Exists(l_Fichier))
                    {
                        l_Corps = File.ReadAllBytes(l_Fichier);
                        l_Statut = "200 OK";
                    }
                    else if (l_Requete[0] == "GET" && l_Chemin == "/")
                    {
                        l_Corps = Encoding.ASCII.GetBytes("update site stand-in");
                        l_Statut = "200 OK";
                    }
                    else
                    {
                        l_Corps = Encoding.ASCII.GetBytes("not found");
                        l_Statut = "404 Not Found";
                    }
                    Console.WriteLine(l_Requete[0] + " " + l_Chemin + " -> " + l_Statut);
                    byte[] l_Entete = Encoding.ASCII.GetBytes("HTTP/1.1 " + l_Statut + "\r\nContent-Length: " + l_Corps.Length
                        + "\r\nContent-Type: application/octet-stream\r\nConnection: close\r\n\r\n");
                    l_Flux.Write(l_Entete, 0, l_Entete.Length);
                    l_Flux.Write(l_Corps, 0, l_Corps.Length);
                }
                catch (Exception) { }
            }
        }

        public static void Main(string[] args)
        {
            var l_Serveur = new UpdateListener(int.Parse(args[0]), args[1]);
            l_Serveur.Start();
            Console.WriteLine("Update site stand-in on 127.0.0.1:" + l_Serveur.Port + " serving " + args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
