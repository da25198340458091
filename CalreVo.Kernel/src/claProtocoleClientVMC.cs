/*
 * Builds the text requests of a client protocol and interprets the server's replies. Each
 * Format_Demande_* method turns its arguments into a three-character request code plus
 * length-prefixed fields and hands them to Format_Demande_Client, which resets the error state and
 * frames the result in Demande_Client. The caller sends that text and passes the answer to
 * Gestion_Reponse_Serveur. Requests and replies share state: the encryption key kept when a
 * request is formatted is checked when its reply is decrypted, so each reply must be handled
 * before the next request is formatted. Protocol errors are reported through Code_Erreur and
 * Message_Erreur.
 */
using System.Collections.Generic ;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using CalreVo.Kernel;
using System;

namespace CalreVo.Kernel
{
	public class claProtocoleClientVMC
	{
		public string Demande_Client {
				get { return _Demande_Client; }
			}
		public string Reponse_Serveur {
				get { return _Reponse_Serveur; }
			}
		private string _Code_Logiciel;
		private string _Code_Demande;
		private string _Arguments;
		private string _Demande_Client;

		private string _Reponse_Serveur;

		private string _Message_Erreur_Protocole;
		public string Code_Erreur {
				get { return _Code_Erreur; }
			}
		public string Message_Erreur {
				get { return _Message_Erreur; }
			}
		private string _Code_Erreur = "";
		private string _Message_Erreur = "";
		public const string VERSION_VMC_MINIMALE = "1.2.1";
		public const string VERSION_VMC_UTF8 = "2.0.5";
		public bool Reponse_Erreur {
				get { return _Reponse_Erreur; }
			}
		public bool Reponse_Warning {
				get { return _Reponse_Warning; }
			}
		private bool _Reponse_Erreur;
		private bool _Reponse_Warning;
		//Constantes du protocole
		private const string CODE_PROTOCOLE = "03";
		/// <summary>
		/// Reply prefixes: "OK_" marks success, while the others are followed by a code that
		/// Gestion_Reponse_Serveur turns into "E#" plus that code.
		/// </summary>
		private const string CODE_RETOUR_OK = "OK_";
		private const string CODE_RETOUR_ERREUR = "ERROR_";
		private const string CODE_RETOUR_WARNING = "WARNING_";

		private bool _Cryptage;
		private ClaCryptographie _Crypto;
		private string _Cle4_Crypto_Demande;
		private string _Version_VMC = "?";
		public string Version_VMC {
			get { return _Version_VMC; }
			set { _Version_VMC = value; }
		}

		private ClaLocalisation _oLocal;

		public claProtocoleClientVMC(string p_Code_Logiciel, ClaLocalisation p_Local)
		{

			_oLocal = p_Local;

			_Code_Logiciel = p_Code_Logiciel;

			_Code_Demande = "";
			_Arguments = "";
			_Demande_Client = "";

			_Reponse_Serveur = "";

			_Cryptage = false;
			_Cle4_Crypto_Demande = "";

			_Code_Erreur = "";
			_Message_Erreur = "";

			// Generic protocol error text fetched through the localisation object; it becomes the
			// message for every locally set E# error code below.
			_Message_Erreur_Protocole = _oLocal.GetText(0, "_#0242", "Erreur Protocole Volume Media Center");

		}

		public bool Format_Demande_Tableur_Nouveau_Document()
		{

			_Message_Erreur = "";

			//Ne pas afficher le document avant la fin
			return Format_Demande_Client("100", "NEW");

		}

		public bool Format_Demande_Tableur_Fin_Document()
		{

			_Message_Erreur = "";

			return Format_Demande_Client("101", "AFF");

		}

		/// <summary>
		/// Arguments are the column and row level counts, one digit each for values 0 to 9,
		/// followed by the two strings unchanged; e.g. 2, 1, "A", "B" gives "21AB" under code 102.
		/// </summary>
		public bool Format_Demande_Tableur_Configuration(int p_NbNiveaux_Colonnes, int p_NbNiveaux_Lignes, string p_ModeFormatDonnes, string p_Titres_Interieurs_Entetes)
		{

			string ls_Niveaux;

			_Message_Erreur = "";

			ls_Niveaux = p_NbNiveaux_Colonnes.ToString("0") + p_NbNiveaux_Lignes.ToString("0");

			ls_Niveaux = ls_Niveaux + p_ModeFormatDonnes;
			ls_Niveaux = ls_Niveaux + p_Titres_Interieurs_Entetes;

			return Format_Demande_Client("102", ls_Niveaux);

		}

		/// <summary>
		/// Example: title "Total" gives "00" + "D" + "00" + "005Total", sent as request 105; the
		/// title length always takes three digits.
		/// </summary>
		public bool Format_Demande_Tableur_Ligne_Titre(string p_Titre)
		{

			string ls_Chaine;

			_Message_Erreur = "";

			ls_Chaine = "00";

			//couleur titre + titre
			ls_Chaine = ls_Chaine + "D";
			ls_Chaine = ls_Chaine + "00";

			ls_Chaine = ls_Chaine + p_Titre.Length.ToString("000") + p_Titre;

			return Format_Demande_Client("105", ls_Chaine);

		}

		/// <summary>
		/// Example: font sizes 12 and 10 give "12D0010" under code 110.
		/// </summary>
		public bool Format_Demande_Tableur_Valeurs_Defaut(int p_TaillePoliceTitre, int p_TaillePoliceDonnees)
		{

			string ls_Arguments;

			_Message_Erreur = "";

			ls_Arguments = p_TaillePoliceTitre.ToString("00");

			ls_Arguments = ls_Arguments + "D";
			ls_Arguments = ls_Arguments + "00";

			ls_Arguments = ls_Arguments + p_TaillePoliceDonnees.ToString("00");

			return Format_Demande_Client("110", ls_Arguments);

		}

		public bool Format_Demande_Tableur_Entete_Colonne(string p_Arguments)
		{

			_Message_Erreur = "";

			return Format_Demande_Client("115", p_Arguments);

		}

		/// <summary>
		/// Field layout is "D00", then the title with a 3-digit length, the format with a 2-digit
		/// length, then "D" and the data colour with a 2-digit length; e.g. "Qty", "N0", "" gives
		/// "D00003Qty02N0D00".
		/// </summary>
		public bool Format_Demande_Tableur_Entete_Colonne(string p_Titre, string p_Format, string p_CouleurDonnees)
		{

			string ls_Arguments;

			_Message_Erreur = "";

			ls_Arguments = "D";
			ls_Arguments = ls_Arguments + "00";
			ls_Arguments = ls_Arguments + p_Titre.Length.ToString("000") + p_Titre;

			ls_Arguments = ls_Arguments + p_Format.Length.ToString("00") + p_Format;

			ls_Arguments = ls_Arguments + "D";
			ls_Arguments = ls_Arguments + p_CouleurDonnees.Length.ToString("00") + p_CouleurDonnees;

			return Format_Demande_Client("115", ls_Arguments);

		}

		/// <summary>
		/// Uses code 115 for a column header and 125 otherwise. p_CouleurTitre needs at least as
		/// many entries as p_Titre, since both are read with the same index. Each title adds "D",
		/// its colour with a 2-digit length and the title with a 3-digit length, and the data
		/// colour closes the list after "00D".
		/// </summary>
		public bool Format_Demande_Tableur_Entete(bool p_Entete_Colonne, string[] p_Titre, string[] p_CouleurTitre, string p_CouleurDonnees)
		{

			string ls_Commande = "";
			string ls_Arguments = "";

			_Message_Erreur = "";

			ls_Commande = Conversions.ToString(Interaction.IIf(p_Entete_Colonne, "115", "125"));

			for (int li_Ind = 0, loopTo = p_Titre.GetUpperBound(0); li_Ind <= loopTo; li_Ind++) {
				//Ligne de titres, ou Attribut pour le niveau 1 d'en-tête de ligne
				ls_Arguments = ls_Arguments + "D";
				ls_Arguments = ls_Arguments + p_CouleurTitre[li_Ind].Length.ToString("00") + p_CouleurTitre[li_Ind];

				ls_Arguments = ls_Arguments + p_Titre[li_Ind].Length.ToString("000") + p_Titre[li_Ind];

			}
			//Couleur par défaut des données
			ls_Arguments = ls_Arguments + "00";
			ls_Arguments = ls_Arguments + "D";
			ls_Arguments = ls_Arguments + p_CouleurDonnees.Length.ToString("00") + p_CouleurDonnees;

			return Format_Demande_Client(ls_Commande, ls_Arguments);

		}

		public bool Format_Demande_Tableur_Type_Ligne(string p_Type)
		{

			string ls_Chaine;

			_Message_Erreur = "";

			ls_Chaine = p_Type;
			ls_Chaine = ls_Chaine + "D";
			ls_Chaine = ls_Chaine + "00";

			return Format_Demande_Client("120", ls_Chaine);

		}

		/// <summary>
		/// Uses code 131 when the data carries formats and 130 otherwise; the type and the data
		/// text, such as the output of Format_Donnees, are simply joined.
		/// </summary>
		public bool Format_Demande_Tableur_Donnees(string p_Type, string p_Donnees, bool p_Avec_Format)
		{

			string ls_Commande = "";
			string ls_Arguments;

			_Message_Erreur = "";

			ls_Commande = Conversions.ToString(Interaction.IIf(p_Avec_Format, "131", "130"));

			ls_Arguments = p_Type;
			ls_Arguments += p_Donnees;

			return Format_Demande_Client(ls_Commande, ls_Arguments);

		}

		/// <summary>
		/// Each item must be "data/colour" with exactly one slash. The data length goes first:
		/// lengths up to 255 go through Convert_Integer_To_Hexa with width 2, and longer ones are
		/// written as "L" plus four decimal digits. The data follows, then the colour with a
		/// 2-digit decimal length; e.g. a 300-character value gets "L0300" before its text.
		/// </summary>
		public string Format_Donnees(List<string> p_Donnees)
		{

			string li_Couleur;
			string ls_Donnees;

			int li_Lg_Donnees;

			ls_Donnees = "";

			foreach (string li_Couleur_loopVariable in p_Donnees) {
				li_Couleur = li_Couleur_loopVariable;

				string[] arrsDonnees = li_Couleur.Split(char.Parse("/"));
				

				if (arrsDonnees.Length != 2) {
					return Conversions.ToString(false);
				}
				li_Lg_Donnees = arrsDonnees[0].Length;
				if (li_Lg_Donnees > 255) {
					ls_Donnees = ls_Donnees + "L" + li_Lg_Donnees.ToString("0000");
				} else {
					ls_Donnees = ls_Donnees + NumerationTools.Convert_Integer_To_Hexa((uint)li_Lg_Donnees, 2);
				}
				ls_Donnees = ls_Donnees + arrsDonnees[0];

				ls_Donnees = ls_Donnees + arrsDonnees[1].Length.ToString("00") + arrsDonnees[1];

			}

			return ls_Donnees;

		}

		/// <summary>
		/// Example: Color.Red gives "R255000000"; each channel always takes three digits.
		/// </summary>
		public string Format_Couleur(System.Drawing.Color p_Color)
		{
			string ls_Couleur;
			ls_Couleur = "R" +  p_Color.R.ToString("000") + p_Color.G.ToString("000") + p_Color.B.ToString("000");

			return ls_Couleur;
		}

		/// <summary>
		/// The format code must be exactly four characters; otherwise E#0726 is set and no request
		/// is built. The path follows, with its length passed through Convert_Integer_To_Hexa with
		/// width 2.
		/// </summary>
		public bool Format_Demande_Tableur_Sortie_Fichier(string p_Path, string p_code_Format_Fichier = "XLSX")
		{
			string ls_Commande;

			_Message_Erreur = "";
			if (p_code_Format_Fichier.Length != 4)
            {
				_Code_Erreur = "E#0726";
				_Message_Erreur = _Message_Erreur_Protocole;
				return false;
			}

			ls_Commande = p_code_Format_Fichier;

			ls_Commande = ls_Commande + NumerationTools.Convert_Integer_To_Hexa((uint)p_Path.Length, 2) + p_Path;

			return Format_Demande_Client("195", ls_Commande);

		}

		/// <summary>
		/// When UTF-8 is requested, the argument is the 2-digit length "04" followed by "UTF8";
		/// otherwise request 000 carries no argument.
		/// </summary>
		public bool Format_Demande_Test_Connexion(bool p_CodepageUTF8)
		{

			string ls_Arguments = string.Empty;
			
			if(p_CodepageUTF8)
            {
				ls_Arguments = "04" + "UTF8";
			}

			_Message_Erreur = "";

			return Format_Demande_Client("000", ls_Arguments);

		}

		public bool Format_Demande_Version()
		{

			_Message_Erreur = "";

			return Format_Demande_Client("001", "");

		}

		/// <summary>
		/// Example without encryption, for request "001" with no arguments and software code "XY":
		/// "001" becomes "0001", then "03XY0001". With encryption, the leading "0" is replaced by
		/// the 4-character key and the encrypted text. A code whose length is not 3 yields E#0721
		/// and leaves Demande_Client empty.
		/// </summary>
		public bool Format_Demande_Client(string p_Code_Demande, string p_Arguments)
		{

			_Code_Demande = p_Code_Demande;
			_Demande_Client = "";

			_Cle4_Crypto_Demande = "";
			_Reponse_Serveur = "";

			_Code_Erreur = "";
			_Message_Erreur = "";
			_Reponse_Erreur = false;
			_Reponse_Warning = false;

			if (p_Code_Demande.Length != 3) {
				_Code_Erreur = "E#0721";
				_Message_Erreur = _Message_Erreur_Protocole;
				return false;
			}

			_Demande_Client = p_Code_Demande + p_Arguments;

			if (_Cryptage) {
				// cryptage de la demande
				if (!f_Crypter_Demande()) {
					_Code_Erreur = "E#0723";
					_Message_Erreur = _Message_Erreur_Protocole;
					return false;
				}
			} else {
				_Demande_Client = "0" + _Demande_Client;
			}

			_Demande_Client = CODE_PROTOCOLE + _Code_Logiciel + _Demande_Client;

			return true;

		}

		/// <summary>
		/// Removes the framing from the raw reply and classifies it, returning true only for an
		/// "OK_" reply. Otherwise the text is split at the first space into code and message.
		/// "ERROR_12 Bad data" gives code "E#12", message "Bad data" and Reponse_Erreur. "WARNING_7
		/// Check" gives "E#7" and Reponse_Warning. Any other reply is kept as the code and flagged
		/// as an error.
		/// </summary>
		public bool Gestion_Reponse_Serveur(ref string p_Reponse_Serveur)
		{

			int li_Ind;
			_Reponse_Serveur = p_Reponse_Serveur;
			_Code_Erreur = "";
			_Message_Erreur = "";

			_Reponse_Warning = false;
			_Reponse_Erreur = false;
			_Reponse_Warning = false;

			if (_Cryptage) {
				if (!f_Decrypter_Reponse(ref _Reponse_Serveur)) {
					_Code_Erreur = "E#0724";
					_Message_Erreur = _Message_Erreur_Protocole;
					_Reponse_Erreur = true;
					return false;
				}
			} else if (_Reponse_Serveur.StartsWith("0")) {
				_Reponse_Serveur = _Reponse_Serveur.Substring(1);
			}

			if ((_Reponse_Serveur.StartsWith(CODE_RETOUR_OK))) {
				return true;
			}
			li_Ind = _Reponse_Serveur.IndexOf(' ');

			// The space must exist and not be the last character. "ERROR_5 " falls to the else
			// branch, where TrimEnd with an empty array trims the whitespace, and the result still
			// becomes E#5.
			if (li_Ind > -1 & li_Ind < _Reponse_Serveur.Length - 1) {
				_Code_Erreur =_Reponse_Serveur.Substring(0, li_Ind);
				_Message_Erreur = _Reponse_Serveur.Substring(li_Ind + 1);
			} else {
				_Code_Erreur = _Reponse_Serveur.TrimEnd(new char[] { });
				_Message_Erreur =  "";
			}

			if ((_Code_Erreur.StartsWith(CODE_RETOUR_WARNING))&  _Code_Erreur.Length > CODE_RETOUR_WARNING.Length) {
				_Code_Erreur = "E#" + _Code_Erreur.Substring(CODE_RETOUR_WARNING.Length);
				_Reponse_Warning = true;
			} else if ((_Code_Erreur.StartsWith(CODE_RETOUR_ERREUR)) &  _Code_Erreur.Length > CODE_RETOUR_ERREUR.Length) {
				_Code_Erreur = "E#" + _Code_Erreur.Substring(CODE_RETOUR_ERREUR.Length);
				_Reponse_Erreur = true;
			} else {
				_Reponse_Erreur = true;
			}

			return false;

		}

		/// <summary>
		/// Skips the first four characters, reads a 2-digit length, then takes the version text of
		/// that length; e.g. a tail of "052.0.5" after those four characters gives Version_VMC
		/// "2.0.5". A zero or non-numeric length leaves "?" but still returns true. A tail too
		/// short for the stated length returns false.
		/// </summary>
		public bool Extraire_Reponse_Version(string p_Reponse_Serveur)
		{
			int li_Lg_Donnees;
			
			_Version_VMC = "?";

			if (p_Reponse_Serveur.Length < 6) {
				return false;
			}
			//Le code logiciel est à la position 4
			string ls_Donnees = p_Reponse_Serveur.Substring(4);
			//Version du logiciel (si vide = 1.2.1 ou antérieure)
			li_Lg_Donnees = (int)Math.Round(Conversion.Val(ls_Donnees.Substring(0, 2)));
			if (li_Lg_Donnees> 0) {
				if (ls_Donnees.Length <2+  li_Lg_Donnees) {
					return false;
				}
				_Version_VMC = ls_Donnees.Substring( 2, li_Lg_Donnees);
			}

			return true;

		}

		/// <summary>
		/// Draws a 4-character key through Generer_Chaine_Hexa_Aleatoire_Random and extends it with
		/// "XXXX" for ClaCryptographie. The 4-character part is put in front of the encrypted
		/// request. The key and the _Crypto instance are kept for decrypting the reply.
		/// </summary>
		private bool f_Crypter_Demande()
		{

			string ls_CleCrypto;
			short ls_Lg;

			ls_Lg = 4;

			_Cle4_Crypto_Demande = NumerationTools.Generer_Chaine_Hexa_Aleatoire_Random(ref ls_Lg);
			//Clé de cryptage/décryptage
			ls_CleCrypto = _Cle4_Crypto_Demande + "XXXX";
			_Crypto = new ClaCryptographie(eDomaineCrypto.client_serveur, ls_CleCrypto);

			if (_Crypto.EncrypteChaine(_Demande_Client)) {
				_Demande_Client = _Cle4_Crypto_Demande + _Crypto.ChaineEncryptee;
				return true;
			}

			return false;

		}

		/// <summary>
		/// An accepted reply is "1", then the same 4 key characters as the request, then the
		/// encrypted text; a different key or a null _Crypto fails. The decrypted text is stored in
		/// _Reponse_Serveur, which is also the ref argument Gestion_Reponse_Serveur passes in.
		/// </summary>
		private bool f_Decrypter_Reponse(ref string p_Reponse)
		{

			if (!p_Reponse.StartsWith("1")) {
				return false;
			}
			//Vérif des 4 car de contrôle de la clé
			if ((p_Reponse.Substring(1, 4) ?? "") != (_Cle4_Crypto_Demande ?? "")) {
				return false;
			}

			if (_Crypto!=null && _Crypto.DecrypteChaine(p_Reponse.Substring(5))) {
				_Reponse_Serveur = _Crypto.ChaineDecryptee;
				return true;
			}

			return false;

		}

	}
}
