/*
 * Runs a TCP server that accepts one client at a time, reads that client's request as bytes until
 * the sender goes quiet, decodes it with UTF-8 or a named code page, and writes a reply back. The
 * port is set first, through Numero_Port or one of the Set_Numero_Port_TSE methods, and
 * Start_listener must run before any wait. Each exchange then calls Attente_Demande_Client,
 * Lire_Demande_Client and Envoi_Reponse_Serveur in that order, all sharing the current _TcpClient
 * and _NetworkStream. Failures are mostly reported through boolean results and the Message_Erreur
 * text rather than exceptions, and Stop_listener releases everything.
 */
using System;
using System.Text;
using System.IO;
using System.Runtime.CompilerServices;
using System.Diagnostics;
using Microsoft.Win32;
using CalreVo.Kernel.My;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.MyServices;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace CalreVo.Kernel {
    /// <summary>
    /// Classe d'ecoute TCP/IP serveur.
    /// Ecoute permanente sur un numero de port local.
    /// Retourne les caracteres envoyes par un client TCP/IP.
    /// Retourne aussi l'adresse du point distant (Le client).
    /// </summary>
    public class ClaTcpServeur
    {

        //PROPRIETES
        private int _Numero_Port;
        /// <summary>
        /// Holds the client's address and port as text; it is emptied before each accept and stays
        /// empty if the accept fails.
        /// </summary>
        private string _Point_Distant = "";

        private bool _CodePageUTF8;
        /// <summary>
        /// Only used when _CodePageUTF8 is false; UTF-8 takes precedence over this name in both the
        /// read and the write methods.
        /// </summary>
        private string _CodePageName = "Windows-1252";
        private TcpClient _TcpClient;
        private TcpListener _TcpListener;
        private NetworkStream _NetworkStream;

        private const int ctSendBufferSize = 1024;
        private const int ctSendTimeout = 0;
        private const int ctReceiveBufferSize = 1024;
        /// <summary>
        /// Kept in seconds and multiplied by 1000 when applied to the accepted client, so the
        /// default 0 leaves receives without a timeout.
        /// </summary>
        private int _ReceiveTimeout = ctReceiveTimeout;
        private const int ctReceiveTimeout = 0;
        /// <summary>
        /// Upper bound of the retry loops for reading and writing, and also the base of the 300
        /// threshold in f_Controler_Millisecondes.
        /// </summary>
        private const int ctNb_boucle_essai = 10;
        /// <summary>
        /// Socket.Poll takes microseconds, so this is a 50 ms wait for more request bytes.
        /// </summary>
        private const int ctAttente_Suite_Demande = 50000; //microsecondes
        private string _Message_Erreur = "";

        private ClaLocalisation _Local = new ClaLocalisation("calrevo.kernel.renbetec");

        //CONSTRUCTEUR / DESTRUCTEUR
        public ClaTcpServeur()
        {
            _ReceiveTimeout = ctReceiveTimeout;
        }

        ~ClaTcpServeur()
        {
            // The finalizer reuses Stop_listener so sockets left open by a caller are still closed
            // when the object is collected.
            Stop_listener();
            _Local = null;
        }

        //ACCESSEURS
        public string Numero_Port
        {
            get { return _Numero_Port.ToString(); }
            // A non-numeric string makes Conversions.ToInteger throw here instead of keeping the
            // old port.
            set { _Numero_Port = Conversions.ToInteger(value); }
        }

        public string CodePageName
        {
            get { return _CodePageName; }
            set { _CodePageName = value; }
        }

        public bool CodePageUTF8
        {
            get { return _CodePageUTF8; }
            set { _CodePageUTF8 = value; }
        }

        public TcpListener tcpListener
        {
            get { return _TcpListener; }
        }

        public int ReceiveTimeout
        {
            get { return _ReceiveTimeout; }
            // The value goes through f_Controler_Millisecondes: 5000 becomes 5 seconds, 500
            // becomes 1 second, and 20 stays 20 seconds.
            set { _ReceiveTimeout = f_Controler_Millisecondes(value); }
        }

        public string Point_Distant
        {
            get { return _Point_Distant; }
        }

        public string Message_Erreur
        {
            get { return _Message_Erreur; }
        }
        
        //METHODES

        /// <summary>
        /// Debut de l'ecoute.
        /// </summary>
        public void Start_listener()
        {
            // Binds to every local interface on the configured port; the port must be set before
            // this call.
            _TcpListener = new TcpListener(IPAddress.Any, _Numero_Port);
            _TcpListener.Start();
        }

        /// <summary>
        /// Attente d'une demande de connexion provenant d'un client.
        /// Procedure bloquante.
        /// Fonction Lire_Demande_Client ensuite.
        /// </summary>
        public void Attente_Demande_Client()
        {
            //RAZ Message erreur
            _Message_Erreur = "";

            //Fermeture et destruction du precedant NetworkStream (le cas echeant)
            if (_NetworkStream != null)
            {
                // Errors from a stream the previous client may already have broken are ignored,
                // because the only goal is to drop it before the next accept.
                try
                {
                    _NetworkStream.Flush();
                    _NetworkStream.Close();
                    _NetworkStream.Dispose();
                }
                catch (Exception ex)
                {
                }
                _NetworkStream = null;
            }

            //Fermeture du precedant TcpClient (le cas echeant)
            if (_TcpClient != null)
            {
                try
                {
                    _TcpClient.Close();
                }
                catch (Exception ex)
                {
                }
                _TcpClient = null;
            }

            //Raz point distant
            _Point_Distant = "";

            //Attente computer client
            try
            {
                // If Start_listener was never called or the listener was stopped, the exception is
                // swallowed below and _NetworkStream stays null, so the next read reports the
                // internal error instead.
                _TcpClient = _TcpListener.AcceptTcpClient(); //Procedure bloquante
                //// Réglage des timeout pour la lecture/ecriture (problème connue de getstream)
                _TcpClient.SendBufferSize = ctSendBufferSize;
                _TcpClient.SendTimeout = ctSendTimeout;
                _TcpClient.ReceiveBufferSize = ctReceiveBufferSize;
				// Converts the stored seconds into the milliseconds the socket expects.
				_TcpClient.ReceiveTimeout = _ReceiveTimeout * 1000;
                _TcpClient.NoDelay = true;

                // RemoteEndPoint text is address and port, for example an IPv4 address followed by
                // a colon and the client port.
                _Point_Distant = _TcpClient.Client.RemoteEndPoint.ToString();
            }
            catch (Exception ex)
            {
                return ;
            }

            //NetworkStream en lecture ecriture synchrone
            _NetworkStream = _TcpClient.GetStream();
        }

        /// <summary>
        /// Arret de l'ecoute client.
        /// </summary>
        public void Stop_listener()
        {
            // Closes in the order stream, client, listener, ignoring errors, then nulls all three,
            // so Start_listener must run again before the next wait.
            if (_NetworkStream != null)
            {
                try
                {
                    _NetworkStream.Flush();
                    _NetworkStream.Close();
                    _NetworkStream.Dispose();
                }
                catch (Exception ex)
                {
                }
            }

            if (_TcpClient != null)
            {
                try
                {
                    _TcpClient.Close();
                }
                catch (Exception ex)
                {
                }
            }

            if (_TcpListener != null)
            {
                try
                {
                    _TcpListener.Stop();
                }
                catch (Exception ex)
                {
                }
            }

            _NetworkStream = null;
            _TcpClient = null;
            _TcpListener = null;
        }

        /// <summary>
        /// Attente donnes provenant du client.
        /// Procedure bloquante.
        /// </summary>
        public bool Lire_Demande_Client(ref string p_Demande_Client)
        {
            MemoryStream f_MemoryStream;
            byte[] f_Buffer;
            int f_Nb_Octets_Lus = 0;
            bool f_Donnees_Lues = false;
            bool f_CanRead = false;

            //Raz Variables
            p_Demande_Client = "";
            // The message is cleared at the start, so after the call it describes only this read.
            _Message_Erreur = "";

            //Encodage
            Encoding l_Encoding;
            // Builds the same encoding as Envoi_Reponse_Serveur, so request and reply use one code
            // page.
            if (_CodePageUTF8)
                l_Encoding = new UTF8Encoding();
            else
                l_Encoding = Encoding.GetEncoding(_CodePageName);

            //Attente lecture
            for (var f_Indice_Lecture_Essai = 1; f_Indice_Lecture_Essai <= ctNb_boucle_essai; f_Indice_Lecture_Essai++)
            {
                //CanRead
                if (_NetworkStream == null)
                {
                    // A null stream cannot recover by waiting, so the loop stops at once instead
                    // of retrying.
                    _Message_Erreur = "Internal Error - TCP Server NetworkStream object is Nothing";
                    break;
                }
                try
                {
                    f_CanRead = _NetworkStream.CanRead;
                }
                catch (Exception ex)
                {
                    _Message_Erreur = "TCP Server NetworkStream Exception (CanRead Method) : " + ex.Message;
                    break;
                }

                //Lecture des donnees
                if (f_CanRead)
                {
                    //Boucle de lecture
                    f_MemoryStream = new MemoryStream();
                    // Gathers every chunk of one request into memory before any decoding, so a
                    // multi-byte character split across two reads is decoded whole.
                    do
                    {
                        //Buffer et lecture du Stream
                        f_Buffer = new byte[ctReceiveBufferSize];
                        try
                        {
                            // The count asked for is the buffer length (the socket's
                            // ReceiveBufferSize may read back larger, e.g. doubled on Linux). A
                            // timeout raises an exception, and the break then leaves only the do
                            // loop, so the bytes already gathered are still decoded.
                            f_Nb_Octets_Lus = _NetworkStream.Read(f_Buffer, 0, f_Buffer.Length); //timeout
                        }
                        catch (Exception ex)
                        {
                            _Message_Erreur = "TCP Server NetworkStream Exception (Read Method) : " + ex.Message;
                            break;
                        }
                        //Donnees
                        if (f_Nb_Octets_Lus > 0)
                        {
                            // Once any byte has been stored the method returns true, even if a
                            // later read fails and sets an error message.
                            f_Donnees_Lues = true;
                            f_MemoryStream.Write(f_Buffer, 0, f_Nb_Octets_Lus);
                        }
                        // The request has no length of its own: it ends when no more bytes
                        // come within ctAttente_Suite_Demande, or when the client closes.
                    } while (f_Nb_Octets_Lus > 0 && (_NetworkStream.DataAvailable || _TcpClient.Client.Poll(ctAttente_Suite_Demande, SelectMode.SelectRead)));

                    //Contenu message
                    p_Demande_Client = l_Encoding.GetString(f_MemoryStream.ToArray());

                    // After one readable pass the outer loop ends, so it only repeats when CanRead
                    // is false.
                    f_MemoryStream.Dispose();
                    break;
                }
                //Erreur Lecture
                else
                {
                    // Each failed check overwrites the message and waits 500 ms, so ten attempts
                    // take about five seconds and the final text says 10.
                    _Message_Erreur = "TCP Server Error : Can not Read Data from the NetworkStream after " + f_Indice_Lecture_Essai.ToString() + " attempts";
                    Thread.Sleep(500);
                }
            }

            // An empty request, such as a client that connects and closes without sending, gives
            // false with an empty string and no error message.
            return f_Donnees_Lues;
        }

        /// <summary>
        /// Envoi du message de reponse au client.
        /// </summary>
        /// <param name="p_Reponse_Serveur">Chaine reponse envoyee au client.</param>
        public bool Envoi_Reponse_Serveur(string p_Reponse_Serveur)
        {
            //Encodage
            Encoding l_Encoding;
            if (_CodePageUTF8)
                l_Encoding = new UTF8Encoding();
            else
                l_Encoding = Encoding.GetEncoding(_CodePageName);

            // Encoding happens once, before the retries, so each attempt writes the same bytes.
            byte[] f_Buffer = l_Encoding.GetBytes(p_Reponse_Serveur);

            //Raz Variables
            _Message_Erreur = "";

            //Attente ecriture
            for (var f_Indice_Ecriture_Essai = 1; f_Indice_Ecriture_Essai <= ctNb_boucle_essai; f_Indice_Ecriture_Essai++)
            {
                //Ecriture des donnees
                if (_NetworkStream.CanWrite)
                {
                    try
                    {
                        // Write sends the whole buffer in one call; an exception is recorded and
                        // the next attempt follows immediately without the 500 ms pause.
                        _NetworkStream.Write(f_Buffer, 0, f_Buffer.Length);
                        _Message_Erreur = "";
                        return true;
                    }
                    catch (Exception ex)
                    {
                        _Message_Erreur = "TCP Server NetworkStream Exception (Write Method) : " + ex.Message;
                    }
                }
                //Erreur Ecriture
                else
                {
                    // Only this non-writable branch sleeps between attempts.
                    _Message_Erreur = "TCP Server Error : Can not Write Data into the NetworkStream after " + f_Indice_Ecriture_Essai.ToString() + " attempts";
                    Thread.Sleep(500);
                }
            }

            // Reached after ten failed attempts; Message_Erreur then holds the text of the last
            // failure.
            return false;
        }

        /// <summary>
        /// Gives each session on a multi-session system its own port by adding the session id to
        /// the base; for example base 5000 in session 2 listens on 5002.
        /// </summary>
        public void Set_Numero_Port_TSE(object p_Numero_Port)
        {
            int f_IdSession;

            if (SystemTools.MultiSession())
            {
                try
                {
                    // The Process object is disposed right after its SessionId is read; any
                    // failure falls back to session 0, which keeps the base port.
                    using (Process f_Process = Process.GetCurrentProcess()) { f_IdSession = f_Process.SessionId; }
                }
                catch (Exception ex)
                {
                    f_IdSession = 0;
                }
            }
            else
                f_IdSession = 0;

            _Numero_Port = Conversions.ToInteger(Operators.AddObject(p_Numero_Port, f_IdSession));
        }

        /// <summary>
        /// Offsets the base port by the number after the last '#' in the SESSIONNAME environment
        /// variable; a value ending in "#3" with base 5000 gives 5003.
        /// </summary>
        public void Set_Numero_Port_TSE_From_SESSIONNAME(object p_Numero_Port)
        {
            _Numero_Port = Conversions.ToInteger(p_Numero_Port);

            string f_SESSIONNAME;
            try
            {
				// A missing variable raises ArgumentException here, which is handled as an empty
				// name so the base port is kept.
				f_SESSIONNAME = MyProject.Application.GetEnvironmentVariable("SESSIONNAME");
			}
            catch (ArgumentException ex)
            {
                f_SESSIONNAME = "";
            }

            if (!string.IsNullOrEmpty(f_SESSIONNAME))
            {
                int index = f_SESSIONNAME.LastIndexOf("#");
                // Requires the '#' to be past the first character; with no '#' LastIndexOf returns
                // -1 and the port stays unchanged.
                if (index > 0)
                {
                    // Val reads leading digits and returns 0 for text that does not start with a
                    // number, so such a suffix adds nothing.
                    int f_Numero_TSE = (int)Math.Round(Microsoft.VisualBasic.Conversion.Val(f_SESSIONNAME.Substring(index + 1)));
                    _Numero_Port = _Numero_Port + f_Numero_TSE;
                }
            }
        }

        /// <summary>
        /// Treats values above 300 as milliseconds: above 1000 they are divided by 1000 with
        /// integer division, so 2500 gives 2, and 301 to 1000 become 1; values up to 300 are kept
        /// as seconds unchanged.
        /// </summary>
        private int f_Controler_Millisecondes(int value)
        {
            if (value > ctNb_boucle_essai * 30)
            {
                if (value > 1000)
                    // temps en millisecondes
                    value = value / 1000;
                else
                    // 1 Seconde
                    value = 1;
            }
            return value;
        }


    }
}
