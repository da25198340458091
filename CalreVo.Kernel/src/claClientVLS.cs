/*
 * Runs a client session against a licence server over TCP: each request code is formatted and read
 * back through the protocol object, and f_Envoi_Demande_Client carries every exchange.
 * f_Interroger_Serveur sends "010", resets the per-session state and sets _Serveur_Pret.
 * f_Demarrer_Session then sends "020" with the tokens and starts a keep-alive timer. Each timer
 * tick runs a BackgroundWorker that retries "030" and counts missed rounds, and Arreter_Session
 * sends "040". Failures are written to the shared _Code_Erreur/_Message_Erreur/_Arret_Programme
 * fields, which Afficher_Message and the worker completion read afterwards.
 */
using System;
using System.Windows.Forms;

using Microsoft.VisualBasic;

using System.Runtime.InteropServices;
using System.Threading;
using System.ComponentModel;
using System.Timers;

namespace CalreVo.Kernel
{
public class claClientVLS
{
	//--- Évènements du client VLS

	public event Evt_Arret_ApplicationEventHandler Evt_Arret_Application;

	public delegate void Evt_Arret_ApplicationEventHandler();

	public event Evt_Demande_JetonEventHandler Evt_Demande_Jeton;

	/// <summary>
	/// A handler fills TokenString by reference; Demarrer_Session_Rapide sends the filled value
	/// with "020", or an empty string when no handler is attached.
	/// </summary>
	public delegate void Evt_Demande_JetonEventHandler(string OptionString, ref string TokenString);

	public event Evt_TraceEventHandler Evt_Trace;

	public delegate void Evt_TraceEventHandler(string Message);

	//--- Constantes / Variables du client VLS

	private ClaLocalisation _oLocal;
	/// <summary>
	/// Held as int and passed by reference to frmErreurSimple.afficherErreur.
	/// </summary>
	private int _IL;
	private string _Cle_Licence;

	private ClaTcpClient _oClientTCP;

	private bool _Serveur_Pret;
	private bool _Session_Etablie;
	/// <summary>
	/// Set when an exchange fails or the protocol rejects a reply. BW_RunWorkerCompleted reads it
	/// to decide between re-arming the timer and stopping the application.
	/// </summary>
	private bool _Arret_Programme;
	private bool _Afficher_Messages_Serveur;
	private int _Max_KeepAlive;
	private int _Interval_KeepAlive_Minutes;
	/// <summary>
	/// Counts consecutive failed keep-alive rounds and is reset on any successful round; compared
	/// with _Max_KeepAlive before being incremented.
	/// </summary>
	private int _Nb_KeepAlive_Manques;

	private string _GUID;
	private string _MachineName;
	private string _SystemUserName;
	private string _AppUserName;
	private string _Nom_Produit;
	private string _AppVersion;

	private byte _NU;
	private bool _Open;
	private bool _Temporaire;
	private DateTime _DL_Date;
	private claChaineOptions _oOptions;

	private string _Jetons;

	private claProtocoleClientVLS _oProtocole_client;

	private string _Nom_Serveur;
	private int _Num_Port;
	/// <summary>
	/// Each keep-alive round makes up to _Nb_Essais attempts with this many seconds between them,
	/// so the defaults add at most 4 s of pauses per round.
	/// </summary>
	private int _Pause_Entre_Essais = 1;
	private int _Nb_Essais = 5;

	private System.Timers.Timer _TimerKeepAlive;

	private string _Code_Erreur = "";
	private string _Message_Erreur = "";
	private string _Titre_MsgBox = "";

	private const int DOMAINE_ERREUR = 10;

	/// <summary>
	/// Minutes between keep-alive rounds; the default 10 gives a timer interval of 10 × 60000 =
	/// 600000 ms.
	/// </summary>
	public const double INTERVAL_KEEPALIVE_DEFAUT = 10;
	public const int MAX_KEEPALIVE_DEFAUT = 5;
	/// <summary>
	/// Milliseconds Arreter_Session waits after stopping the timer and before it connects to send
	/// "040".
	/// </summary>
	public const double TPS_DECONNEXION_SLEEP = 1000;

	public claClientVLS(ClaLocalisation p_Local, byte p_IL, byte p_VL, string p_CRCE = "0000")
	{
		_oLocal = p_Local;
		_IL = p_IL;
		_Cle_Licence = ClaLicenceManagerRoot.Construire_Cle_Licence(p_IL, p_VL, p_CRCE);
		_oClientTCP = new ClaTcpClient();
		claClientVLS Client = this;
		// The protocol object gets a reference to this client; a local variable is used because
		// `this` cannot be passed by ref.
		_oProtocole_client = new claProtocoleClientVLS(_oLocal, ref Client);

		_GUID = "";
		_MachineName = "";
		_SystemUserName = "";
		_AppUserName = "";
		_AppVersion = "";

		_Serveur_Pret = false;
		_Session_Etablie = false;
		_Arret_Programme = false;
		_Afficher_Messages_Serveur = true;
		_Interval_KeepAlive_Minutes = Convert.ToInt32(Math.Round(INTERVAL_KEEPALIVE_DEFAUT));
		_Max_KeepAlive = MAX_KEEPALIVE_DEFAUT;
		_Nb_KeepAlive_Manques = 0;

		_Jetons = "";
		_Code_Erreur = "";
		_Message_Erreur = "";
		// f_Demarrer_Session later replaces this title with one prefixed by the product name.
		_Titre_MsgBox = _oLocal.GetText((short)0, "_#0192", "Connexion VLS", new string[] {});
	}
	~claClientVLS()
	{
	}

	public string Cle_Licence
	{
		get { return _Cle_Licence; }
	}
	public byte NU
	{
		get {
			return _NU;
		}
		set {
			_NU = value;
		}
	}
	public bool Open
	{
		get {
			return _Open;
		}
		set {
			_Open = value;
		}
	}
	public bool Temporaire
	{
		get {
			return _Temporaire;
		}
		set {
			_Temporaire = value;
		}
	}
	public DateTime DL_Date
	{
		get {
			return _DL_Date;
		}
		set {
			_DL_Date = value;
		}
	}
	public claChaineOptions Options
	{
		get {
			return _oOptions;
		}
		set {
			_oOptions = value;
		}
	}

	public string GUID
	{
		get { return _GUID; }
	}
	public string MachineName
	{
		get {
			return _MachineName;
		}
		set {
			_MachineName = value;
		}
	}
	public string SystemUserName
	{
		get {
			return _SystemUserName;
		}
		set {
			_SystemUserName = value;
		}
	}
	public string AppUserName
	{
		get {
			return _AppUserName;
		}
		set {
			_AppUserName = value;
		}
	}
	public string Nom_Produit
	{
		get {
			return _Nom_Produit;
		}
		set {
			_Nom_Produit = value;
		}
	}
	public string AppVersion
	{
		get {
			return _AppVersion;
		}
		set {
			_AppVersion = value;
		}
	}

	public int Interval_KeepAlive_Minutes
	{
		get {
			return _Interval_KeepAlive_Minutes;
		}
		set {
			_Interval_KeepAlive_Minutes = value;
		}
	}
	public int Max_KeepAlive
	{
		get {
			return _Max_KeepAlive;
		}
		set {
			_Max_KeepAlive = value;
		}
	}

	public int Num_Jeton_Refuse
	{
		get { return _oProtocole_client.Num_Jeton_Refuse; }
	}

	public bool Afficher_Messages_Serveur
	{
		get { return _Afficher_Messages_Serveur; }
		set { _Afficher_Messages_Serveur = value; }
	}
	public string Code_Erreur
	{
		get { return _Code_Erreur; }
	}
	public string Message_Erreur
	{
		get { return _Message_Erreur; }
	}

	/// <summary>
	/// Connects, sends "000" and disconnects on every path. On a connection failure it shows a
	/// MsgBox directly, whatever Afficher_Messages_Serveur says, and leaves _Code_Erreur untouched.
	/// </summary>
	public bool Tester_Connexion(string p_Nom_Serveur, int p_Num_Port)
	{
		_Nom_Serveur = p_Nom_Serveur;
		_Num_Port = p_Num_Port;
		_oClientTCP.Nom_serveur = p_Nom_Serveur;
		_oClientTCP.Numero_Port = p_Num_Port.ToString();

		if (! _oClientTCP.Connexion_Serveur()) {
			_oClientTCP.Deconnexion_Serveur();
			_Message_Erreur = _oLocal.GetText((short)0, "_#0193", "Le serveur ne répond pas, veuillez paramétrer un autre serveur ou vérifier le numéro de port.", new string[] {} );
			Interaction.MsgBox(_Message_Erreur, MsgBoxStyle.Information, _Titre_MsgBox);
			return false;
		}

		if (! f_Envoi_Demande_Client("000", "")) {
			_oClientTCP.Deconnexion_Serveur();
			Afficher_Message();
			return false;
		}
		_oClientTCP.Deconnexion_Serveur();
		return true;
	}

	public bool Interroger_Serveur(string p_Nom_Serveur, int p_Num_Port)
	{
		return f_Interroger_Serveur(p_Nom_Serveur, p_Num_Port, true);
	}

	/// <summary>
	/// Ends any established session first (sending "040"), then reconnects because
	/// f_Demarrer_Session is called with p_Connecter true.
	/// </summary>
	public bool Demarrer_Session(string p_Jetons)
	{
		if (_Session_Etablie) {
			Arreter_Session();
		}
		return f_Demarrer_Session(p_Jetons, true);
	}

	public bool Demarrer_Session_Rapide(string p_Nom_Serveur, int p_Num_Port)
	{
		string Token;
		Token = "";
			
		if (_Session_Etablie) {
			Arreter_Session();
		}

		// The connection opened for "010" is left open here and reused for "020", since
		// f_Demarrer_Session is called with p_Connecter false.
		if (! f_Interroger_Serveur(p_Nom_Serveur, p_Num_Port, false)) {
			return false;
		}
		if (Evt_Demande_Jeton != null) {
			Evt_Demande_Jeton(_oOptions.OPT, ref Token);
		}
		return f_Demarrer_Session(Token, false);
	}

	/// <summary>
	/// Resets all session state and draws a new GUID on every call, so each query identifies itself
	/// afresh. It fails with E#0701 when the TCP connection cannot be made.
	/// </summary>
	private bool f_Interroger_Serveur(string p_Nom_Serveur, int p_Num_Port, bool p_Deconnecter)
	{
		_Nom_Serveur = p_Nom_Serveur;
		_Num_Port = p_Num_Port;
		_Serveur_Pret = false;
		_Session_Etablie = false;
		_Arret_Programme = false;
		_oClientTCP.Nom_serveur = p_Nom_Serveur;
		_oClientTCP.Numero_Port = p_Num_Port.ToString();
		_GUID = Guid.NewGuid().ToString();
		_NU = 0;
		_Open = false;
		_DL_Date = DateTime.MinValue;
		_Temporaire = false;
		_oOptions = null;
		_Jetons = "";

		if (! _oClientTCP.Connexion_Serveur()) {
			_oClientTCP.Deconnexion_Serveur();

			_Arret_Programme = true;
			_Code_Erreur = "E#0701";
			_Message_Erreur = _oLocal.GetText((short)0, "_#0194", "Volume Licence Server ne répond pas, veuillez paramétrer un autre serveur ou vérifier le numéro de port.", new string[] {} );
			Afficher_Message();
			return false;
		}

		if (! f_Envoi_Demande_Client("010", "")) {
			_oClientTCP.Deconnexion_Serveur();
			_Arret_Programme = true;
			Afficher_Message();
			return false;
		}

		if (p_Deconnecter) {
			_oClientTCP.Deconnexion_Serveur();
		}
			
		_Serveur_Pret = true;
		return true;
	}

	private bool f_Demarrer_Session(string p_Jetons, bool p_Connecter)
	{
		_Jetons = p_Jetons;
		_Titre_MsgBox = _Nom_Produit + " - " + _oLocal.GetText((short)0, "_#0192", "Connexion VLS", new string[] {} );
			
		// Without a successful query first, session start fails with E#0705.
		if (! _Serveur_Pret) {
			_Arret_Programme = true;
			_Code_Erreur = "E#0705";
			_Message_Erreur = "Internal Error, Client VLS not ready";
			Afficher_Message();
			return false;
		}

		// When Open is true, it returns success without sending "020", without marking the session
		// established and without starting keep-alive.
		if (_Open) {
			_oClientTCP.Deconnexion_Serveur();
			return true;
		}

		if (p_Connecter) {
			if (! _oClientTCP.Connexion_Serveur()) {
				_oClientTCP.Deconnexion_Serveur();

				_Arret_Programme = true;
				_Code_Erreur = "E#0706";
				_Message_Erreur = _oLocal.GetText((short)0, "_#0194", "Volume Licence Server ne répond pas, veuillez paramétrer un autre serveur ou vérifier le numéro de port.", new string[] {} );
				Afficher_Message();
				return false;
			}
		}

		if (! f_Envoi_Demande_Client("020", p_Jetons)) {
			_oClientTCP.Deconnexion_Serveur();
			_Arret_Programme = true;
			Afficher_Message();
			return false;
		}

		_oClientTCP.Deconnexion_Serveur();

		_Session_Etablie = true;
			
		if (Evt_Trace != null) {
			Evt_Trace("Session VLS établie");
		}
			
		f_Demarrer_KeepAlive();
		return true;
	}

	public void Arreter_Session()
	{
		if (! _Session_Etablie) {
			return;
		}

		// Clearing _Session_Etablie before the timer stops makes OnTimer_KeepAlive ignore a tick
		// that fires in between. A connection failure below returns silently, with no trace.
		_Session_Etablie = false;
		_Arret_Programme = true;

		f_Arreter_KeepAlive();

		Thread.Sleep(Convert.ToInt32(Math.Round(TPS_DECONNEXION_SLEEP)));

		if (! _oClientTCP.Connexion_Serveur()) {
			_oClientTCP.Deconnexion_Serveur();
			return;
		}

		if (! f_Envoi_Demande_Client("040", "")) {
			Afficher_Message();
		}

		_oClientTCP.Deconnexion_Serveur();
			
		if (Evt_Trace != null) {
			Evt_Trace("Session VLS terminée");
		}
	}

	public void Afficher_Message()
	{
		// Shows only when display is enabled and a message is stored; it reads whatever code and
		// message the last failing step left.
		if (_Afficher_Messages_Serveur && _Message_Erreur.Length > 0) {
			frmErreurSimple.afficherErreur(ref _IL, DOMAINE_ERREUR, _Code_Erreur, _Message_Erreur, _Titre_MsgBox);
		}
	}

	private void f_Demarrer_KeepAlive()
	{
		_Nb_KeepAlive_Manques = 0;

		if (Evt_Trace != null) {
			Evt_Trace("Début boucle Keep Alive");
		}
			
		_TimerKeepAlive = new System.Timers.Timer();
		_TimerKeepAlive.Elapsed += new ElapsedEventHandler(OnTimer_KeepAlive);
		_TimerKeepAlive.Interval = _Interval_KeepAlive_Minutes * 60000;
		_TimerKeepAlive.Start();
	}

	private void f_Arreter_KeepAlive()
	{
		if (_TimerKeepAlive != null) {
			// The timer is stopped and released here; the null reference marks keep-alive as off
			// for the next call.
			_TimerKeepAlive.AutoReset = false;
			_TimerKeepAlive.Close();
			_TimerKeepAlive.Dispose();
			_TimerKeepAlive = null;
				
			if (Evt_Trace != null) {
				Evt_Trace("Arrêt boucle Keep Alive");
			}
		}
	}

	private void OnTimer_KeepAlive(object source, ElapsedEventArgs e)
	{
		if (_Session_Etablie) {
			// The timer is disabled while the worker runs, so rounds cannot overlap;
			// BW_RunWorkerCompleted re-enables it unless the program is stopping.
			_TimerKeepAlive.Enabled = false;

			BackgroundWorker BW;
			BW = new BackgroundWorker();
			BW.WorkerReportsProgress = false;
			BW.WorkerSupportsCancellation = true;
			BW.DoWork += BW_DoWork;
			BW.RunWorkerCompleted += BW_RunWorkerCompleted;
			BW.RunWorkerAsync();
		}
	}

	private void BW_DoWork(Object sender, DoWorkEventArgs e)
	{
		int I;
		int NB;
		bool OK;
			
		OK = false;
		_oClientTCP.Nom_serveur = _Nom_Serveur;
		_oClientTCP.Numero_Port = _Num_Port.ToString();

		NB = _Nb_Essais;
		// Every attempt disconnects afterwards; the loop ends at the first attempt whose "030"
		// exchange succeeds.
		for (I = 1; I <= NB; I++) {
			if (I > 1) {
				Thread.Sleep(_Pause_Entre_Essais * 1000);
			}

			OK = _oClientTCP.Connexion_Serveur();
			if (OK) {
				OK = f_Envoi_Demande_Client("030", "");
			}
			_oClientTCP.Deconnexion_Serveur();

			if (OK) {
				break;
			}
			else {
				if (Evt_Trace != null) {
					Evt_Trace("Erreur Keep Alive : " + _Message_Erreur);
				}
			}
		}

		if (OK) {
			_Nb_KeepAlive_Manques = 0;
				
			if (Evt_Trace != null) {
				Evt_Trace("Keep Alive réussi");
			}
				
			// A restart goes through Demarrer_Session. That sends "040" and disposes the timer,
			// then sends a fresh "020" and creates a new timer, which the completion handler then
			// enables.
			if (_oProtocole_client.Redemarrage_Session_Necessaire) {
				if (Evt_Trace != null) {
					Evt_Trace("Redémarrage session demandé par le serveur VLS");
				}
				Demarrer_Session(_Jetons);
				return;
			}
		}
		else {
			// With _Max_KeepAlive 5, failed rounds raise the count 0→1 through 4→5; the sixth
			// consecutive failed round finds 5 >= 5 and stops the session.
			if (_Nb_KeepAlive_Manques >= _Max_KeepAlive) {
				_Arret_Programme = true;
				_Session_Etablie = false;
				_Code_Erreur = "E#0704";
				_Message_Erreur = _oLocal.GetText((short)0, "_#0195", "Volume Licence Server n'est plus accessible depuis trop longtemps. L'application va se fermer.", new string[] {} );

				if (Evt_Trace != null) {
					Evt_Trace(_Message_Erreur);
				}

				// The message is not shown here: BW_RunWorkerCompleted displays it and raises
				// Evt_Arret_Application on the UI side.
				return;
			}
			else {
				_Nb_KeepAlive_Manques++;
					
				if (Evt_Trace != null) {
					Evt_Trace("Keep Alive manqué");
				}
			}
		}
	}

	private void BW_RunWorkerCompleted(Object sender, RunWorkerCompletedEventArgs e)
	{
		// _Arret_Programme may also be true from a reply rejected on the last attempt. In that
		// case the program stops even when the miss count is below the limit.
		if (_Arret_Programme) {
			f_Arreter_KeepAlive();
				
			Afficher_Message();
			if (Evt_Arret_Application != null) {
				Evt_Arret_Application();
			}
		}
		else {
			_TimerKeepAlive.Enabled = true;
		}
	}

	/// <summary>
	/// Expects the caller to have already connected, and does not disconnect itself. It formats the
	/// request, sends it and reads the reply, mapping send and read failures to E#0702 and E#0703.
	/// It then lets the protocol judge the reply, which sets or clears _Arret_Programme.
	/// </summary>
	private bool f_Envoi_Demande_Client(string p_Code_Demande, string p_Arguments)
	{
		string Reponse;
		Reponse = "";

		if (! _oProtocole_client.Format_Demande_Client(p_Code_Demande, p_Arguments)) {
			_Code_Erreur = _oProtocole_client.Code_Erreur;
			_Message_Erreur = _oProtocole_client.Message_Erreur;
			return false;
		}

		if (! _oClientTCP.Envoi_Demande_Client(_oProtocole_client.Demande_Client)) {
			_Code_Erreur = "E#0702";
			_Message_Erreur = _oClientTCP.Message_Erreur;
			return false;
		}

		if (! _oClientTCP.Lire_Reponse_Serveur(ref Reponse)) {
			_Code_Erreur = "E#0703";
			_Message_Erreur = _oClientTCP.Message_Erreur;
			return false;
		}

		_Arret_Programme = ! _oProtocole_client.Gestion_Reponse_Serveur(ref Reponse);
		if (_Arret_Programme) {
			_Code_Erreur = _oProtocole_client.Code_Erreur;
			_Message_Erreur = _oProtocole_client.Message_Erreur;
			return false;
		}

		return true;
	}
}

}
