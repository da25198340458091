/*
 * Wraps a TcpClient for a request/response exchange with one server. Connexion_Serveur opens the
 * connection with retries and a watchdog timer. Envoi_Demande_Client and Lire_Reponse_Serveur then
 * share the NetworkStream it obtains, and Deconnexion_Serveur releases both. Text is encoded in
 * both directions with UTF-8 when CodePageUTF8 is set, and otherwise with the code page named by
 * CodePageName. Most failures are caught and reported through a bool result and Message_Erreur.
 * Tester_Socket only probes whether the port answers, using its own socket.
 */
using System.Net.Sockets ;
using Microsoft.VisualBasic.CompilerServices;
using System.Text ;
using System;
using System.Timers ;
using System.Threading;
using System.Diagnostics;
using System.IO;

namespace CalreVo.Kernel
{
	public class ClaTcpClient
	{
		private string _Nom_Serveur;
		private int _Numero_port;
		private string _Point_Distant = "";
		private string _CodePageName = "Windows-1252";
		private bool _CodePageUTF8;
		private string _Message_Erreur = "";

		private TcpClient _TcpClient;
		private NetworkStream _NetworkStream;

		/// <summary>
		/// Timing fields hold seconds: every use multiplies them by 1000, and their setters pass
		/// values through f_Controler_Millisecondes.
		/// </summary>
		private int _Duree_Timer_Connexion = 5;
		private System.Timers.Timer _ConnexionTimer;

		private int _Pause_Entre_Essais_Connexion = 1;
		private int _Nb_Essais_Connexion = 1;
		private int _Pause_Entre_Essais_Lecture_Ecriture = 1;
		private int _Nb_Essais_Lecture_Ecriture = 10;

		private int _ReceiveTimeout = 5;

		private const int ctSendBufferSize = 1024;
		private const int ctSendTimeout = 0;
		private const int ctReceiveBufferSize = 1024;
		/// <summary>
		/// Passed to Socket.Poll, which takes microseconds, so the reader waits 50 ms for a
		/// following packet.
		/// </summary>
		private const int ctAttente_Suite_Reponse = 50000; //microsecondes

		public ClaTcpClient()
			: base()
		{ }

		/// <summary>
		/// Deconnexion_Serveur tolerates a second call after an explicit disconnect, because each
		/// of its steps swallows its exception and the fields are already null.
		/// </summary>
		~ClaTcpClient()
		{
			Deconnexion_Serveur();
		}

		public string Numero_Port {
				get { return _Numero_port.ToString(); }
				set {
					// Conversions.ToInteger throws on text that is not numeric, so the port is
					// only set from a valid number.
					_Numero_port = Conversions.ToInteger(value);
					}
			}

		public string CodePageName {
			get { return _CodePageName; }
			set { _CodePageName = value; }
		}

		public bool CodePageUTF8 {
			get { return _CodePageUTF8; }
			set { _CodePageUTF8 = value; }
		}

		public string Nom_serveur {
			get { return _Nom_Serveur; }
			set { _Nom_Serveur = value; }
		}

		public string Point_Distant {
			get { return _Point_Distant; }
		}

		public TcpClient TcpClient {
			get { return _TcpClient; }
			set { _TcpClient = value; }
		}

		public string Message_Erreur {
			get { return _Message_Erreur; }
		}

		public int Pause_Entre_Essais_Connexion {
			get { return _Pause_Entre_Essais_Connexion; }
			set { _Pause_Entre_Essais_Connexion = f_Controler_Millisecondes(value); }
		}

		public int Nb_Essais_Connexion {
			get { return _Nb_Essais_Connexion; }
			set { _Nb_Essais_Connexion = value; }
		}

		public int Pause_Entre_Essais_Lecture_Ecriture {
			get { return _Pause_Entre_Essais_Lecture_Ecriture; }
			set { _Pause_Entre_Essais_Lecture_Ecriture = f_Controler_Millisecondes(value); }
		}

		public int Nb_Essais_Lecture_Ecriture {
			get { return _Nb_Essais_Lecture_Ecriture; }
			set { _Nb_Essais_Lecture_Ecriture = value; }
		}

		public int Duree_Timer_Connexion {
			get { return _Duree_Timer_Connexion; }
			set { _Duree_Timer_Connexion = f_Controler_Millisecondes(value); }
		}

		public int ReceiveTimeout {
			get { return _ReceiveTimeout; }
			set { _ReceiveTimeout = f_Controler_Millisecondes(value); }
		}

		/// <summary>
		/// Runs on a timer thread while Connect may still be blocking. Closing the TcpClient makes
		/// Connect fail, and the "Timer" text left in Message_Erreur lets the catch in
		/// Connexion_Serveur recognise the cause. The Enabled check skips the close once
		/// Connexion_Serveur has already stopped the timer.
		/// </summary>
		private void Evt_ConnexionTimer_Elapsed(System.Object sender, System.Timers.ElapsedEventArgs e)
		{

			if (_ConnexionTimer.Enabled) {

				_ConnexionTimer.Stop();
				_Message_Erreur = "TCP Client Closing by Connection Timer.";
				try {
					_TcpClient.Close();
				}
				catch (Exception) {
				}
			}

		}

		/// <summary>
		/// Opens a throwaway socket with BeginConnect and waits at most p_TimeOut_Milliseconds. The
		/// result is whether the socket got connected in that time, and the socket is closed either
		/// way, so _TcpClient is not touched.
		/// </summary>
		public bool Tester_Socket(int p_TimeOut_Milliseconds)
		{

			Socket oSocket = new Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp);
			AsyncCallback oAsyncCallback = null;
			IAsyncResult oAsyncResult = oSocket.BeginConnect(_Nom_Serveur, _Numero_port, oAsyncCallback, null);
			
			oAsyncResult.AsyncWaitHandle.WaitOne(p_TimeOut_Milliseconds, true);
			
			bool lb_Connecte  = oSocket.Connected ;
			if (lb_Connecte) {
				oSocket.EndConnect(oAsyncResult);
			}
			oSocket.Close();
			oSocket.Dispose();

			return lb_Connecte;

		}

		/// <summary>
		/// Tries up to Nb_Essais_Connexion times, sleeping Pause_Entre_Essais_Connexion seconds
		/// between tries and building a fresh TcpClient each time. With the default count of 1
		/// there is a single attempt; a count of zero or less skips the loop, disconnects and
		/// returns false.
		/// </summary>
		public bool Connexion_Serveur()
		{

			int li_Essai;
			bool lb_ErrNonDetectee;

			lb_ErrNonDetectee = false;
			_Message_Erreur = "";
			_NetworkStream = null;
			_Point_Distant = "";

			_ConnexionTimer = new System.Timers.Timer();
			// Evenement timer
			_ConnexionTimer.Elapsed += Evt_ConnexionTimer_Elapsed;
			// Duree_Timer_Connexion is in seconds: the default 5 gives 5000 ms before the watchdog
			// closes a hanging Connect.
			_ConnexionTimer.Interval = _Duree_Timer_Connexion * 1000;

			//Il y a plusieurs essais possibles dans le cas d'un poste
			//    client qui attend que le serveur de messages soit en service
			for (li_Essai = 1; li_Essai <= _Nb_Essais_Connexion; li_Essai++) {
				if (li_Essai > 1) {
					Thread.Sleep(_Pause_Entre_Essais_Connexion * 1000);
				}
				try {
					_TcpClient = new TcpClient();
					_TcpClient.SendBufferSize = ctSendBufferSize;
					_TcpClient.SendTimeout = ctSendTimeout;
					_TcpClient.ReceiveBufferSize = ctReceiveBufferSize;
					// The receive timeout in seconds is converted to ms; a Read that waits longer
					// throws, and Lire_Reponse_Serveur's loop ends.
					_TcpClient.ReceiveTimeout = _ReceiveTimeout * 1000;
					_TcpClient.NoDelay = true;
					// Linger enabled with a zero timeout makes Close reset the connection at once
					// instead of waiting for unsent data.
					_TcpClient.LingerState=  new System.Net.Sockets.LingerOption(true, 0);
					// Lancer le timer d'interruption de la Connexion
					_ConnexionTimer.Start();
					// Se Connecter
					_TcpClient.Connect(_Nom_Serveur, _Numero_port);
					//  Le timer sera arreté par la procédure APRES qui est
					//  exécutée lorsque le timer périme ou bien ici

					_Message_Erreur = "";
					lb_ErrNonDetectee = true;
					//Connexion réussie, on n'autre plus de tentatives

				}
				catch (Exception Exc) {
					// The watchdog wrote its own message before closing the client, so this
					// appends to it rather than replacing it.
					if (_Message_Erreur.Contains("Timer")) {
						_Message_Erreur = _Message_Erreur + " TCP Client Connection Aborted.";
					} else {
						_Message_Erreur = "TCP Client Exception (Connect Method) : " + Exc.Message;
					}
				}
				// Stopped after success as well as failure, so the timer cannot close the
				// connected client or the next try's client.
				if ((_ConnexionTimer.Enabled)) {
					_ConnexionTimer.Stop();
				}
				// ENFIN

				if (lb_ErrNonDetectee) {
					break;
				}
			}

			// The stream is fetched only after a successful connect; if GetStream fails, the
			// connection is torn down and the method reports failure.
			if (lb_ErrNonDetectee) {
				try {
					_Point_Distant = _TcpClient.Client.RemoteEndPoint.ToString();
				}
				catch (Exception) {
					// Complément d'info non critique
					_Point_Distant = "";
				}

				try {
					_NetworkStream = _TcpClient.GetStream();
				}
				catch (Exception ex2) {
					_Message_Erreur = "TCP Client Exception (GetStream Method) : " + ex2.Message;
					Deconnexion_Serveur();
					lb_ErrNonDetectee = false;
				}
			} else {
				Deconnexion_Serveur();
			}

			return lb_ErrNonDetectee;

		}

		/// <summary>
		/// Each step is wrapped, so a null or already closed stream or client is ignored.
		/// Afterwards both fields are null, and a new Connexion_Serveur is needed before sending or
		/// reading.
		/// </summary>
		public void Deconnexion_Serveur()
		{

			try {
				_NetworkStream.Flush();
				_NetworkStream.Close();
				_NetworkStream.Dispose();
			}
			catch {

			}

			try {
				_TcpClient.Close();
			}
			catch {

			}

			_NetworkStream = null;
			_TcpClient = null;

		}

		/// <summary>
		/// Requires a successful Connexion_Serveur. The text is encoded once, then writing is tried
		/// up to Nb_Essais_Lecture_Ecriture times, with Pause_Entre_Essais_Lecture_Ecriture seconds
		/// between tries. The first complete Write returns true; otherwise the last error stays in
		/// Message_Erreur.
		/// </summary>
		public bool Envoi_Demande_Client(string p_Demande_Client)
		{

			int li_Essai;

			_Message_Erreur = "";

			// DEPART
			//Extraction des octets de l'état à envoyer
			System.Text.Encoding coder;

			if ((_CodePageUTF8)) {
				coder = new System.Text.UTF8Encoding();
			} else {
				coder = System.Text.Encoding.GetEncoding(_CodePageName);
			}
			byte[] arrsByteRequet = coder.GetBytes(p_Demande_Client);
			//Il y a plusieurs essais possibles pour l'écriture
			for (li_Essai = 1; li_Essai <= _Nb_Essais_Lecture_Ecriture; li_Essai++) {

				if (li_Essai > 1) {
					Thread.Sleep(_Pause_Entre_Essais_Lecture_Ecriture * 1000);
				}
				if ((_NetworkStream.CanWrite)) {
					// Ecriture dans le flux
					try {
						_NetworkStream.Write(arrsByteRequet, 0, arrsByteRequet.GetLength(0));
						_Message_Erreur = "";
						return true;
					}
					catch (SocketException SckExc) {
						_Message_Erreur = "TCP Client NetworkStream Socket Exception (Write Method) : Code " + SckExc.ErrorCode.ToString() + " : " + SckExc.Message;
					}
					catch (Exception ex) {
						_Message_Erreur = "TCP Client NetworkStream Exception (Write Method) : " + ex.Message;
					}
				} else {
					_Message_Erreur = "TCP Client Error : Can not Write Data into the NetworkStream after " + li_Essai.ToString() + " attempts";
				}

			}
			// Sortie du for : tous les essais ont échoué

			return false;

			// FIN
		}

		/// <summary>
		/// Collects one response in a MemoryStream packet by packet and decodes it with the same
		/// encoding as the send side. Returns true only when at least one byte arrived. An
		/// exception from CanRead aborts without retry; only a stream that reports CanRead false is
		/// tried again.
		/// </summary>
		public bool Lire_Reponse_Serveur(ref string p_Reponse_Serveur)
		{

			MemoryStream oMemStream;
			byte[] l_ByteServeur;
			int li_Longueur_Message;
			int li_Essai;
			bool lb_Message_Lu;
			bool lb_CanRead = false;

			p_Reponse_Serveur = "";

			lb_Message_Lu = false;

			_Message_Erreur = "";

			//DEPART
			//recupération de la réponse du serveur
			System.Text.Encoding coder;

			if ((_CodePageUTF8)) {
				coder = new System.Text.UTF8Encoding();
			} else {
				coder = System.Text.Encoding.GetEncoding(_CodePageName);
			}

			//Il y a plusieurs essais possibles pour la lecture
			for (li_Essai = 1; li_Essai <= _Nb_Essais_Lecture_Ecriture; li_Essai++) {

				if (li_Essai > 1) {
					Thread.Sleep(_Pause_Entre_Essais_Lecture_Ecriture * 1000);
				}

				try {
					lb_CanRead = _NetworkStream.CanRead;
				}
				catch (Exception ex) {
					_Message_Erreur = "TCP Client NetworkStream Exception (CanRead Method) : " + ex.Message;
					break;
				}
				if (lb_CanRead) {
					// pour mémoriser plusieurs paquets successifs
					oMemStream = new MemoryStream();
					// Example: a 2500-byte reply read in 1024-byte chunks gives 1024, 1024 and 452
					// bytes; if nothing more arrives within 50 ms after the last chunk, the loop
					// stops. Poll also returns true when the peer has closed, and the next Read
					// returning 0 then ends the loop.
					do {
						l_ByteServeur = new byte[ctReceiveBufferSize];
						try {
							li_Longueur_Message = _NetworkStream.Read(l_ByteServeur, 0, l_ByteServeur.Length);
						}
						catch (Exception ex2) {
							_Message_Erreur = "TCP Client NetworkStream Exception (Read Method) : " + ex2.Message;
							// Leaves the do loop; bytes already gathered are still decoded below,
							// and the outer loop ends too.
							break;
						}
						if (li_Longueur_Message > 0) {
							lb_Message_Lu = true;
							oMemStream.Write(l_ByteServeur, 0, li_Longueur_Message);
						}
						// la réponse n'a pas de longueur : elle se termine quand rien n'arrive
						// pendant ctAttente_Suite_Reponse, ou quand le serveur ferme
					} while (li_Longueur_Message > 0 && (_NetworkStream.DataAvailable || _TcpClient.Client.Poll(ctAttente_Suite_Reponse, SelectMode.SelectRead)));
					p_Reponse_Serveur = coder.GetString(oMemStream.ToArray());
					oMemStream.Dispose();
					// Sortie du For
					break;
				} else {
					_Message_Erreur = "TCP Client Error : Can not Read Data from the NetworkStream after " + li_Essai.ToString() + " attempts";
				}

			}
			// Sortie du for

			return lb_Message_Lu;

			//FIN
		}

		/// <summary>
		/// When SystemTools.MultiSession returns true, the base port is offset by the session id of
		/// the current process, e.g. base 6000 in session 3 gives 6003. Otherwise, or if the id
		/// cannot be read, the base port is used as is.
		/// </summary>
		public void Set_Numero_Port_TSE(int p_Numero_Port)
		{

			int li_Session;

			if ((SystemTools.MultiSession())) {
				try {
					//Session courante : 0 si console physique élargie sous win 7 au lieu de 1 ?!
					li_Session = System.Diagnostics.Process.GetCurrentProcess().SessionId;
				}
				catch {
					li_Session = 0;
				}
			} else {
				li_Session = 0;
			}
			_Numero_port = p_Numero_Port + li_Session;

		}

		/// <summary>
		/// Normalises a timing value to seconds. Values up to 300 are kept and 301 to 1000 become
		/// 1. Larger values are treated as milliseconds and divided by 1000, so 5000 becomes 5 and
		/// 2500 becomes 2.
		/// </summary>
		private int f_Controler_Millisecondes(int value)
		{
			if (value > 300) {
				if (value > 1000) {
					value = value / 1000;
				} else {
					value = 1;
				}
			}
			return value;
		}

	}
}
