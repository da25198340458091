/*
 * Manages single-workstation licences. VL resets state, reads activation keys from an encrypted
 * XML file, builds one ClaLicence per environment code into _DicLicences and a dataset table, then
 * validates the requested licence through the named-licence branch or the server-client branch.
 * When there are no licences and the machine is not a client, it falls back to an evaluation
 * period. Declarer_CA checks a typed activation key, Ajouter_CA attaches it to its licence, and
 * Ecrire_Fichier_Licence writes every loaded key back to the file. Client flags, server name, port
 * and named-licence path are reread from the file on each VL, so values set through the properties
 * persist only after a write. Status text and the error code and message are base-class fields
 * that each step overwrites.
 */
namespace CalreVo.Kernel
{
	using Microsoft.VisualBasic;
	using Microsoft.VisualBasic.CompilerServices;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.IO;

	public class claLicenceManager : ClaLicenceManagerRoot
	{
		private ClaLicence _oLicenceActive;
		private claChaineOptions _oOptions;
		private ClaEvaluation _oEval;

		private string _LIC_CRCE;
		private string _LIC_CEV;

		private bool _SLN_Actif;
		private bool _SLN_Client;
		private string _SLN_Path;
		private int _SLN_DAC;

		private bool _VLS_Client;
		private string _VLS_NomServeur;
		private string _VLS_NumPortServeur;

		/// <summary>
		/// Combined with the path from claXmlIniManager.Get_CommonAppData_Path in the constructor;
		/// both reading and writing use that one path.
		/// </summary>
		private const string FILENAME_XML_MONOPOSTE = "local-licenses.xml";

		/// <summary>
		/// Default for _SLN_DAC; the SLN_DAC setter keeps later values within 1 to 12.
		/// </summary>
		private const int _ctNbMoisAccreditationsDefaut = 1;

		public claLicenceManager()
		{
			// The workstation key is read first because Declarer_CA and the evaluation error
			// message both depend on it.
			_oClePoste = new claClePoste();
			((claClePoste)ClePoste).Lire_Fichier_CP_Local();

			_SLN_Actif = false;
			_SLN_Client = false;
			_SLN_Path = "";
			_SLN_DAC = _ctNbMoisAccreditationsDefaut;

			_oEval = new ClaEvaluation(this);
			_oLicenceActive = null;
			_oOptions = null;

			_LIC_CEV = "";
			// Same default as VL's parameter, so LIC_CRCE matches the default environment before
			// VL is called.
			_LIC_CRCE = "0000";

			_VLS_Client = false;
			_VLS_NomServeur = "";
			_VLS_NumPortServeur = "";

			_XmlPathLicences = Path.Combine(claXmlIniManager.Get_CommonAppData_Path(), FILENAME_XML_MONOPOSTE);
		}

		~claLicenceManager()
		{
		}

		public claClePoste ClePoste
		{
			get
			{
				return (claClePoste)_oClePoste;
			}
			set
			{
				_oClePoste = value;
			}
		}

		public claChaineOptions Options
		{
			get
			{
				return _oOptions;
			}
			set
			{
				_oOptions = value;
			}
		}

		public ClaLicence LicenceActive
		{
			get
			{
				return _oLicenceActive;
			}
			set
			{
				_oLicenceActive = value;
			}
		}

		public ClaEvaluation Eval
		{
			get
			{
				return _oEval;
			}
			set
			{
				_oEval = value;
			}
		}

		public string LIC_CEV
		{
			get
			{
				return _LIC_CEV;
			}
			set
			{
				_LIC_CEV = value;
			}
		}

		/// <summary>
		/// Read-only; only VL changes it.
		/// </summary>
		public string LIC_CRCE
		{
			get
			{
				return _LIC_CRCE;
			}
		}

		public bool VLS_Client
		{
			get
			{
				return _VLS_Client;
			}
			set
			{
				_VLS_Client = value;
			}
		}

		public string VLS_NomServeur
		{
			get
			{
				return _VLS_NomServeur;
			}
			set
			{
				_VLS_NomServeur = value;
			}
		}

		public string VLS_NumPortServeur
		{
			get
			{
				return _VLS_NumPortServeur;
			}
			set
			{
				_VLS_NumPortServeur = value;
			}
		}

		public bool SLN_Actif
		{
			get
			{
				return _SLN_Actif;
			}
			set
			{
				_SLN_Actif = value;
			}
		}

		public bool SLN_Client
		{
			get
			{
				return _SLN_Client;
			}
			set
			{
				_SLN_Client = value;
			}
		}

		public string SLN_Path
		{
			get
			{
				return _SLN_Path;
			}
			set
			{
				_SLN_Path = value;
			}
		}

		public int SLN_DAC
		{
			get
			{
				return _SLN_DAC;
			}
			set
			{
				// Zero or negative values are ignored and the previous value is kept; larger
				// values are clamped, so 18 stores 12 and 5 stores 5.
				if (value > 0)
				{
					_SLN_DAC = Math.Min(value, 12);
				}
			}
		}

		/// <summary>
		/// Each check runs only while oCA.Valide is still true, so the first failure skips the
		/// later checks and the error message is set once at the end. The key object is returned
		/// even when invalid so the caller can read its error.
		/// </summary>
		public override ClaCleActivation Declarer_CA(string p_chaine_CA, byte p_partie)
		{
			ClaCleActivation oCA = new ClaCleActivation(ref _oClePoste, _Type_Cle, _LIC_IL, _LIC_VL, _LIC_CLV, _LIC_DL2023);

			p_chaine_CA = ClaCleActivation.Grouper_CA(p_chaine_CA);

			if (oCA.Decomposer_CA(p_chaine_CA))
			{
				oCA.Valider_CA();
			}
			if (oCA.Valide)
			{
				oCA.Valider_Partie(p_partie, _LIC_AvecCRCE);
			}
			if (oCA.Valide)
			{
				string cle_Licence = ClaLicenceManagerRoot.Construire_Cle_Licence(_LIC_IL, _LIC_VL, oCA.LIC_CRCE);

				// Duplicates are checked only against a licence already loaded for the key's
				// environment code.
				if (_DicLicences.ContainsKey(cle_Licence))
				{
					_DicLicences[cle_Licence].Controler_CA_Doublon(oCA);
				}
			}
			if (oCA.Valide)
			{
				_oBlacklist.Verifier_CA_Monoposte(oCA);
			}

			if (!oCA.Valide)
			{
				Set_Message_Erreur_CA(ref oCA);
			}

			return oCA;
		}

		/// <summary>
		/// The dictionary key is built from product, version and the key's environment code; if
		/// that licence is not loaded yet, it is loaded before the key is attached.
		/// </summary>
		public override ClaLicence Ajouter_CA(ClaCleActivation p_oCA)
		{
			string cle_Licence = ClaLicenceManagerRoot.Construire_Cle_Licence(_LIC_IL, _LIC_VL, p_oCA.LIC_CRCE);

			if (!(_DicLicences.ContainsKey(cle_Licence)))
			{
				f_Charger_Licence_CRCE(p_oCA.LIC_CRCE, null);
			}

			if (_DicLicences.ContainsKey(cle_Licence))
			{
				ClaLicence oLicence = _DicLicences[cle_Licence];
				oLicence.Ajouter_CA(p_oCA);
				return oLicence;
			}
			else
			{
				throw new Exception("Internal error - claLicenceManager.Ajouter_CA : Licence not found");
			}
		}

		public override bool Ecrire_Fichier_Licence()
		{
			return f_Ecrire_Fichier_XML_Licence();
		}

		/// <summary>
		/// Active licence, options (a fresh claChaineOptions sized by _LIC_NbParties), evaluation,
		/// status and error are all reset first, so a call keeps nothing from the previous one.
		/// True means the application may run.
		/// </summary>
		public bool VL(string p_CRCE = "0000")
		{
			_LIC_CRCE = p_CRCE;

			_oLicenceActive = null;
			_oOptions = new claChaineOptions(_LIC_NbParties);
			_oEval = new ClaEvaluation(this);

			_Texte_Statut = "";
			_Texte_Statut_Licence = "";

			_Code_Erreur = "";
			_Message_Erreur = "";

			string cle_Licence;
			cle_Licence = ClaLicenceManagerRoot.Construire_Cle_Licence(_LIC_IL, _LIC_VL, p_CRCE);

			// Loading also rereads the client flags from the file, so the branches below use file
			// values; _SLN_Actif itself is not read from the file and must be set before VL.
			f_Charger_Licences_Monoposte();

			if (_SLN_Actif)
			{
				return f_Valider_Licence_Monoposte_SLN(cle_Licence);
			}
			else
			{
				return f_Valider_Licence_Monoposte_VLS(cle_Licence);
			}
		}

		/// <summary>
		/// No licences: a client passes, others go to evaluation. Requested licence missing: a
		/// client passes, others fail. Found: a client passes; otherwise error, status and options
		/// are copied from the licence and its Valide is returned.
		/// </summary>
		public bool f_Valider_Licence_Monoposte_VLS(string p_cle_Licence)
		{
			if (_DicLicences.Count == 0)
			{
				if (_VLS_Client)
				{
					Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0098", "Poste Client."));
					return true;
				}
				else
				{
					return f_Autoriser_Periode_Evaluation();
				}
			}

			if (!_DicLicences.ContainsKey(p_cle_Licence))
			{
				if (_VLS_Client)
				{
					Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0098", "Poste Client."));
					return true;
				}
				else
				{
					Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0095", "Licence non valide ou non enregistrée."));
					return false;
				}
			}
			_oLicenceActive = _DicLicences[p_cle_Licence];

			// A client returns true even with a matching licence, and keeps the empty options
			// created in VL.
			if (_VLS_Client)
			{
				Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0098", "Poste Client."));
				return true;
			}
			else
			{
				_Code_Erreur = _oLicenceActive.Code_Erreur;
				_Message_Erreur = _oLicenceActive.Message_Erreur;
				Set_Texte_Statut_Licence(_oLicenceActive.Texte_Statut);
				_oOptions = _oLicenceActive.ChaineOptions;
				return _oLicenceActive.Valide;
			}
		}

		/// <summary>
		/// Same decision table as the VLS variant, but it reads _SLN_Client and leaves the status
		/// text empty in the client cases.
		/// </summary>
		public bool f_Valider_Licence_Monoposte_SLN(string p_cle_Licence)
		{
			if (_DicLicences.Count == 0)
			{
				if (_SLN_Client)
				{
					return true;
				}
				else
				{
					return f_Autoriser_Periode_Evaluation();
				}
			}

			if (!_DicLicences.ContainsKey(p_cle_Licence))
			{
				if (_SLN_Client)
				{
					return true;
				}
				else
				{
					Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0095", "Licence non valide ou non enregistrée."));
					return false;
				}
			}
			_oLicenceActive = _DicLicences[p_cle_Licence];

			if (_SLN_Client)
			{
				return true;
			}
			else
			{
				_Code_Erreur = _oLicenceActive.Code_Erreur;
				_Message_Erreur = _oLicenceActive.Message_Erreur;
				Set_Texte_Statut_Licence(_oLicenceActive.Texte_Statut);
				_oOptions = _oLicenceActive.ChaineOptions;
				return _oLicenceActive.Valide;
			}
		}

		/// <summary>
		/// Opens the shared licence file at _SLN_Path through a server manager carrying this
		/// product's identifiers. It validates a user for the current machine and user name with
		/// the accreditation month count, appends that user's status and closes the file.
		/// </summary>
		public claUserLN Charger_User_Licence_Nommee()
		{
			ClaLicenceNommee oLicenceManagerSLN = new claLicenceManagerServeurLN()
			{
				LIC_IL = _LIC_IL,
				LIC_VL = _LIC_VL,
				LIC_CLV = _LIC_CLV,
				LIC_NbParties = _LIC_NbParties,
				LIC_DL2023 = _LIC_DL2023,
				LIC_AvecCRCE = _LIC_AvecCRCE,
				LIC_CRCE = _LIC_CRCE,
				Nom_Produit = _Nom_Produit,
				Version_Application = _Version_Application
			}.Ouvrir_Fichier_Licence_Application(_SLN_Path, true);

			//... créer le user dans le fichier de licences
			claUserLN oUserLN = new claUserLN(Environment.MachineName, Environment.UserName);
			oUserLN.SLN_DAC = _SLN_DAC;
			oUserLN.Valider_User(oLicenceManagerSLN);

			Add_Texte_Statut(oUserLN.Texte_Statut);

			oLicenceManagerSLN.Fermer_Fichier_Licence();

			return oUserLN;
		}

		/// <summary>
		/// The key type is set to Monoposte first because Declarer_CA builds keys with _Type_Cle. A
		/// temporary licence with an empty code over the whole key table yields the list of
		/// environment codes, and each one is loaded.
		/// </summary>
		private void f_Charger_Licences_Monoposte()
		{
			_Type_Cle = ClaCleActivation.eTypeCleActivation.Monoposte;

			fr_RAZ_Listes_Licences();
			f_Lire_Fichier_XML_Licence();

			//... chercher toutes les licences à charger
			ArrayList list_CRCE;

			ClaLicenceManagerRoot oManager = this;
			ClaLicence oLicence;
			oLicence = new ClaLicence(ref oManager, "", _Table_Xml_CA);

			list_CRCE = oLicence.Get_List_CRCE();
			if (list_CRCE.Count > 0)
			{
				foreach (string CRCE in list_CRCE)
				{
					f_Charger_Licence_CRCE(CRCE, null);
				}
			}
		}

		/// <summary>
		/// Keys are loaded only if the licence validates and passes the blacklist, but the licence
		/// is added either way, so invalid licences still appear with their status. Dictionary.Add
		/// throws if the key already exists, so each code may be loaded only once per cleared
		/// dictionary.
		/// </summary>
		private void f_Charger_Licence_CRCE(string p_CRCE, Dictionary<string, string> p_dic_option)
		{
			string cle_Licence = ClaLicenceManagerRoot.Construire_Cle_Licence(_LIC_IL, _LIC_VL, p_CRCE);

			#region "Créer la Licence"

			ClaLicenceManagerRoot oManager = this;
			ClaLicence oLicence;
			oLicence = new ClaLicence(ref oManager, p_CRCE, _Table_Xml_CA);

			if (oLicence.Valider_Licence() && _oBlacklist.Verifier_cle_Monoposte(oLicence))
			{
				oLicence.Charger_Liste_CA();
			}

			oLicence.LicenceManager = this;
			_DicLicences.Add(cle_Licence, oLicence);

			#endregion

			dsLicences.lic_licenceRow resultatRow = _dsLicences.lic_licence.Newlic_licenceRow();

			resultatRow.Cle_Licence = cle_Licence;
			// The product key is the first two characters of the licence key.
			resultatRow.Cle_Produit = cle_Licence.Substring(0, 2);

			resultatRow.IL = _LIC_IL;
			resultatRow.VL = _LIC_VL;
			resultatRow.CRCE = p_CRCE;
			resultatRow.Nom_Produit = _Nom_Produit;
			resultatRow.Nom_Version = _Nom_Version;

			resultatRow.NU = oLicence.NU;
			resultatRow.Open = oLicence.Open;

			resultatRow.Valide = oLicence.Valide;
			resultatRow.Texte_Statut = oLicence.Texte_Statut;
			if (oLicence.Temporaire)
			{
				// A temporary licence gets " (->" plus its end date in current-culture short
				// format and ")" appended to its status.
				resultatRow.Texte_Statut = resultatRow.Texte_Statut + " (->" + oLicence.DL_Date.ToShortDateString() + ")";
			}
			resultatRow.Description = oLicence.Description;

			// The options string is always stored empty in this table.
			resultatRow.Chaine_Options = "";

			_dsLicences.lic_licence.Addlic_licenceRow(resultatRow);
		}

		/// <summary>
		/// Fields are cleared before reading so that missing entries fall back to defaults: client
		/// "0" becomes false, host empty, port NUMPORT_DEFAUT. Named-licence values are read only
		/// when _SLN_Actif is set. The document is decrypted before the CA section is read.
		/// </summary>
		private void f_Lire_Fichier_XML_Licence()
		{
			_SLN_Client = false;
			_SLN_Path = "";

			_VLS_Client = false;
			_VLS_NomServeur = "";
			_VLS_NumPortServeur = "";

			_oXmlLicence = new claXmlIniManager();
			_oXmlLicence.Load_ThisPath(_XmlPathLicences);
			_oXmlLicence.DecrypteDoc(_oCryptoLicence.TDES_SP);

			_Table_Xml_CA = _oXmlLicence.GetDataInSection(SECTION_CA);

			// Conversions.ToBoolean accepts "0" or "1" as well as the "True" or "False" that the
			// writer stores.
			_VLS_Client = Conversions.ToBoolean(_oXmlLicence.GetValue(SECTION_VLS, KEY_VLS_CLIENT, "0"));
			_VLS_NomServeur = _oXmlLicence.GetValue(SECTION_VLS, KEY_VLS_HOST, "");
			_VLS_NumPortServeur = _oXmlLicence.GetValue(SECTION_VLS, KEY_VLS_PORT, NUMPORT_DEFAUT);

			if (_SLN_Actif)
			{
				_SLN_Client = Conversions.ToBoolean(_oXmlLicence.GetValue(SECTION_SLN, KEY_SLN_CLIENT, "0"));
				_SLN_Path = _oXmlLicence.GetValue(SECTION_SLN, KEY_SLN_PATH, "");
			}
		}

		/// <summary>
		/// Returns false without writing if the file was never read; otherwise _oXmlLicence is
		/// replaced by a new manager initialised on the same path.
		/// </summary>
		private bool f_Ecrire_Fichier_XML_Licence()
		{
			Dictionary<string, string> oLigneCA;
			List<Dictionary<string, string>> oListeCA = new List<Dictionary<string, string>>();

			if (_oXmlLicence == null)
			{
				return false;
			}

			_oXmlLicence = new claXmlIniManager();
			_oXmlLicence.Init_ThisPath(_XmlPathLicences);

			if (_SLN_Actif)
			{
				_oXmlLicence.SetValue(SECTION_SLN, KEY_SLN_CLIENT, Conversions.ToString(_SLN_Client));
				_oXmlLicence.SetValue(SECTION_SLN, KEY_SLN_PATH, _SLN_Path);
			}

			_oXmlLicence.SetValue(SECTION_VLS, KEY_VLS_CLIENT, Conversions.ToString(_VLS_Client));
			_oXmlLicence.SetValue(SECTION_VLS, KEY_VLS_HOST, _VLS_NomServeur);
			// The reader falls back to NUMPORT_DEFAUT when the port is absent, so leaving it out
			// round-trips to the same value.
			if ((_VLS_NumPortServeur ?? "") == NUMPORT_DEFAUT)
			{
				//remove _VLS_NumPortServeur if default value
				_oXmlLicence.SetValue(SECTION_VLS, KEY_VLS_PORT, null);
			}
			else
			{
				_oXmlLicence.SetValue(SECTION_VLS, KEY_VLS_PORT, _VLS_NumPortServeur);
			}

			// One row per activation key across all loaded licences; only keys held in each
			// licence's Dic_CA are written.
			foreach (ClaLicence oLicence in _DicLicences.Values)
			{
				foreach (ClaCleActivation oCle in oLicence.Dic_CA.Values)
				{
					oLigneCA = new Dictionary<string, string>();
					oLigneCA.Add(KEY_CA_ACTIVATION_KEY, oCle.CA);
					oLigneCA.Add(KEY_CA_PRODUCT_CODE, oCle.LIC_IL.ToString());
					oLigneCA.Add(KEY_CA_PRODUCT_VERSION, oCle.LIC_VL.ToString());
					oLigneCA.Add(KEY_CA_ENV_CODE, oCle.LIC_CRCE);
					oLigneCA.Add(KEY_CA_DESCRIPTION, oCle.Description);
					oListeCA.Add(oLigneCA);
				}
			}
			// The key rows are set as the CA section, and only that section is encrypted before
			// saving, so the VLS and SLN settings are stored as plain values.
			_oXmlLicence.SetDataInSection(SECTION_CA, oListeCA);

			//crypto licences
			_oXmlLicence.EncrypteSection(SECTION_CA, _oCryptoLicence.TDES_SP);

			_oXmlLicence.Save();

			return true;
		}

		/// <summary>
		/// The status text depends on whether evaluation is active, not on the returned value.
		/// </summary>
		private bool f_Autoriser_Periode_Evaluation()
		{
			//... autoriser la période d'évaluation ?
			bool Valide = _oEval.Autoriser_Cle_Evaluation();
			_Code_Erreur = _oEval.Code_Erreur;
			_Message_Erreur = Get_Message_Erreur_Evaluation(_oEval.Code_Erreur);

			//... modifier le texte statut
			if (_oEval.Activee)
			{
				Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0096", "Licence non enregistrée (évaluation %1 jours).", _oEval.Nb_jours_eval.ToString()));
			}
			else
			{
				Set_Texte_Statut_Licence(_oLocal.GetText(0, "_#0095", "Licence non valide ou non enregistrée."));
			}

			return Valide;
		}

		protected void Set_Texte_Statut_Licence(string p_texte)
		{
			_Texte_Statut_Licence = p_texte;
			_Texte_Statut = p_texte;
		}

		/// <summary>
		/// A null or empty code means evaluation is running: 1 remaining day gives the last-day
		/// warning, and any other count gives the remaining days. A non-empty code is prefixed
		/// without its first two characters, so "E#0207" gives "[0207] ...". An invalid workstation
		/// key appends its own code and message.
		/// </summary>
		public string Get_Message_Erreur_Evaluation(string p_Code_Erreur)
		{
			string msgErreur;

			switch (p_Code_Erreur ?? "")
			{
				case "":
					if (_oEval.Nb_jours_restant == 1)
					{
						msgErreur = _oLocal.GetText(0, "_#0120", "ATTENTION, aujourd'hui dernier jour de la période d'évaluation.");
					}
					else
					{
						msgErreur = _oLocal.GetText(0, "_#0121", "Il reste %1 jours avant la fin de la période d'évaluation.", _oEval.Nb_jours_restant.ToString());
					}
					break;

				case "E#0222":
				case "E#0223":
				case "E#0224":
				case "E#0225":
					msgErreur = _oLocal.GetText(0, "_#0114", "L'installation d'une licence d'évaluation de %1 a échoué.", _Nom_Produit);
					break;

				case "E#0207":
					msgErreur = _oLocal.GetText(0, "_#0116", "La période d'évaluation de %1 est terminée.", _Nom_Produit);
					msgErreur += Constants.vbCrLf + _oLocal.GetText(0, "_#0117", "Veuillez contacter Contoso Logiciels pour acquérir ce produit ou prolonger votre période d'évaluation.");
					break;

				default:
					msgErreur = _oLocal.GetText(0, "_#0112", "La protection logicielle de %1 a mis fin à la période d'évaluation.", _Nom_Produit);
					break;
			}

			if (!string.IsNullOrEmpty(p_Code_Erreur))
			{
				msgErreur = "[" + p_Code_Erreur.Substring(2) + "] " + msgErreur;
			}

			// The length check keeps the Substring(2) prefix non-empty.
			if (!_oClePoste.Valide && _oClePoste.Code_Erreur.Length > 2)
			{
				StringTools.ConcatNewLine(ref msgErreur, "[" + _oClePoste.Code_Erreur.Substring(2) + "]");
				StringTools.Concat(ref msgErreur, _oLocal.GetText(0, "_#0229", "Clé Poste non valide.  Un élément technique a peut-être été changé sur ce poste."));
			}

			return msgErreur;
		}
	}
}
