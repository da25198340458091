/*
 * Builds the request strings sent to Volume Licence Server and reads its replies, working on one
 * claClientVLS. Requests take that client's licence key, GUID, machine name, user names and
 * version, and a software reply fills its Temporaire, DL_Date, NU, Open and Options.
 * Format_Demande_Client checks the three-character request code, assembles the body, encrypts it
 * with a freshly keyed ClaCryptographie and puts the fixed protocol and software codes in front.
 * Gestion_Reponse_Serveur must then run on the same instance, because it decrypts with that same
 * cipher object; it then splits off the four-character status and either parses the success
 * payload or turns the status into a message. Most failures are reported as a false return with
 * Code_Erreur and Message_Erreur set.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    // Protocole Volume Licence Server
    public class claProtocoleClientVLS
    {
        /// <summary>
        /// Copied from the client in the second constructor, so later changes to the client's
        /// Cle_Licence are not seen; the first constructor leaves it empty.
        /// </summary>
        private string _Cle_Licence;
        private string _Code_Demande;
        private string _Arguments;
        private string _Demande_Client;
        private string _Reponse_Serveur;
        private bool _Redemarrage_Session_Necessaire;
        private bool _Saisie_Licence_Necessaire;
        /// <summary>
        /// Set only by an E#0612 reply that names a token before a colon. It is never cleared by
        /// later calls, so it keeps the last refused token.
        /// </summary>
        private int _Num_Jeton_Refuse;
        private string _Message_Erreur_Protocole;
        /// <summary>
        /// Decides whether the next reply is decrypted; 9xx requests turn it off, and every new
        /// request turns it back on.
        /// </summary>
        private bool _Cryptage;
        /// <summary>
        /// The cipher built for the last encrypted request, reused to decrypt its reply; it stays
        /// null until the first request is formatted.
        /// </summary>
        private ClaCryptographie _Crypto;

        private claClientVLS _oClientVLS;
        private ClaLocalisation _oLocal;

        /// <summary>
        /// Both codes go in clear at the very front of every request, ahead of the random key part
        /// and the ciphertext.
        /// </summary>
        private const string CODE_PROTOCOLE = "04";
        private const string CODE_LOGICIEL = "4";

        private string _Code_Erreur = "";
        private string _Message_Erreur = "";

        /// <summary>
        /// Without a claClientVLS this instance is enough for the 9xx requests, but 020, 030 and
        /// 040 and the reading of a 010 reply all use _oClientVLS and need the second constructor.
        /// </summary>
        public claProtocoleClientVLS(ClaLocalisation p_Local)
        {
            _oLocal = p_Local;
            _oClientVLS = null;
            _Cle_Licence = "";
            _Code_Demande = "";
            _Arguments = "";
            _Demande_Client = "";
            _Reponse_Serveur = "";
            _Redemarrage_Session_Necessaire = false;
            _Cryptage = true;
            _Num_Jeton_Refuse = 0;
            _Code_Erreur = "";
            _Message_Erreur = "";
            _Message_Erreur_Protocole = _oLocal.GetText(0, "_#0234", "Erreur Protocole Volume Licence Server");
        }

        /// <summary>
        /// The client object is kept so the request builders can read its GUID and names, and
        /// f_Reponse_Logiciel can write its licence fields.
        /// </summary>
        public claProtocoleClientVLS(ClaLocalisation p_Local, ref claClientVLS p_ClientVLS)
        {
            _oLocal = p_Local;
            _oClientVLS = p_ClientVLS;
            _Cle_Licence = p_ClientVLS.Cle_Licence;
            _Code_Demande = "";
            _Arguments = "";
            _Demande_Client = "";
            _Reponse_Serveur = "";
            _Cryptage = true;
            _Num_Jeton_Refuse = 0;
            _Code_Erreur = "";
            _Message_Erreur = "";
            _Message_Erreur_Protocole = _oLocal.GetText(0, "_#0234", "Erreur Protocole Volume Licence Server");
        }

        public string Demande_Client
        {
            get
            {
                return _Demande_Client;
            }
        }

        public int Num_Jeton_Refuse
        {
            get
            {
                return _Num_Jeton_Refuse;
            }
        }

        public string Code_Erreur
        {
            get
            {
                return _Code_Erreur;
            }
        }

        public string Message_Erreur
        {
            get
            {
                return _Message_Erreur;
            }
        }

        public bool Redemarrage_Session_Necessaire
        {
            get
            {
                return _Redemarrage_Session_Necessaire;
            }
        }

        /// <summary>
        /// Example for "030": the body "030" + licence key + GUID is encrypted into the random
        /// prefix plus ciphertext and leaves as "044" followed by that. A code that is not exactly
        /// three characters fails with E#0721 before anything is built.
        /// </summary>
        public bool Format_Demande_Client(string p_Code_Demande, string p_Arguments)
        {
            _Code_Demande = p_Code_Demande;
            // The previous request and reply are cleared, and reply decryption is switched back
            // on, before anything can fail.
            _Demande_Client = "";
            _Reponse_Serveur = "";
            _Cryptage = true;
            _Code_Erreur = "";

            if (p_Code_Demande.Length != 3)
            {
                _Code_Erreur = "E#0721";
                _Message_Erreur = _Message_Erreur_Protocole;
                return false;
            }

            if (!f_logiciel_Volume_Licence_Server(p_Code_Demande, p_Arguments, ref _Demande_Client))
            {
                return false;
            }

            // The protocol and software codes are added after encryption, so they stay readable.
            _Demande_Client = CODE_PROTOCOLE + CODE_LOGICIEL + _Demande_Client;
            return true;
        }

        /// <summary>
        /// Each request builder appends its fields after the code already placed in
        /// p_Demande_Client, then jumps to case "000", the shared encryption step; a "000" code
        /// reaches that step directly with nothing appended.
        /// </summary>
        private bool f_logiciel_Volume_Licence_Server(string p_Code_Demande, string p_Arguments, ref string p_Demande_Client)
        {
            p_Demande_Client = p_Code_Demande;

            switch (p_Code_Demande ?? "")
            {
                case "010":
                    if (!f_demande_Logiciel(ref p_Demande_Client))
                    {
                        return false;
                    }
                    goto case "000";
                case "020":
                    if (!f_demande_Connexion(ref p_Demande_Client, p_Arguments))
                    {
                        return false;
                    }
                    goto case "000";
                case "030":
                    if (!f_demande_keep_alive(ref p_Demande_Client))
                    {
                        return false;
                    }
                    goto case "000";
                case "040":
                    if (!f_demande_deconnexion(ref p_Demande_Client))
                    {
                        return false;
                    }
                    goto case "000";
                // The 9xx requests carry p_Arguments unchanged and are still encrypted below, but
                // setting _Cryptage to false makes Gestion_Reponse_Serveur read their reply
                // without decryption.
                case "901":    // actif blocage
                case "902":    // actif déblocage
                case "903":    // actif accord utilisateur blocage
                case "904":    // licencemanager : demande état
                case "907":    // demande FI
                    p_Demande_Client = p_Demande_Client + p_Arguments;
                    _Cryptage = false;
                    goto case "000";
                // Unknown codes fail with E#0722.
                default:
                    _Code_Erreur = "E#0722";
                    _Message_Erreur = _Message_Erreur_Protocole;
                    return false;
                case "000":
                    // crypter la chaine
                    if (!f_Crypter_Demande(ref p_Demande_Client))
                    {
                        _Code_Erreur = "E#0723";
                        _Message_Erreur = _Message_Erreur_Protocole;
                        return false;
                    }
                    return true;
            }
        }

        /// <summary>
        /// Call only after Format_Demande_Client on this instance. On return p_Reponse_Serveur
        /// holds the payload without its status. Example: "0000" plus a payload answering a "010"
        /// request clears the code and parses the payload, while "0610" becomes E#0610 with the
        /// no-licence-left message and a false return.
        /// </summary>
        public bool Gestion_Reponse_Serveur(ref string p_Reponse_Serveur)
        {
            _Reponse_Serveur = "";
            _Code_Erreur = "";
            _Message_Erreur = "";
            _Redemarrage_Session_Necessaire = false;

            // décrypter la chaine
            if (_Cryptage && !p_Reponse_Serveur.StartsWith("066") && // pas pour l'actif
                 !f_Decrypter_Reponse(ref p_Reponse_Serveur))
            {
                _Code_Erreur = "E#0724";
                _Message_Erreur = _Message_Erreur_Protocole;
                return false;
            }

            // erreur de protocole si la chaine est trop courte
            if (p_Reponse_Serveur.Length < 4)
            {
                _Code_Erreur = "E#0725";
                _Message_Erreur = _Message_Erreur_Protocole;
                return false;
            }

            // isole le code erreur
            _Code_Erreur = p_Reponse_Serveur.Substring(0, 4);
            if (p_Reponse_Serveur.Length > 4)
            {
                p_Reponse_Serveur = p_Reponse_Serveur.Substring(4);
            }
            else
            {
                p_Reponse_Serveur = "";
            }
            _Reponse_Serveur = p_Reponse_Serveur;

            // gestion des éventuelles erreurs
            if (_Code_Erreur == "0000")
            {
                _Code_Erreur = "";
                return f_Controle_Reponse_Serveur();
            }

            // A failing status gets the E# prefix, matching the codes this class raises itself.
            _Code_Erreur = "E#" + _Code_Erreur;
            return f_Gestion_Erreur_Reponse_Serveur();
        }

        /// <summary>
        /// Returns true only for E#0613, which also asks for a session restart, and for E#0614; for
        /// these two no message is set. Other codes return false with a message, and unknown codes
        /// get the generic protocol error. In every case the code stays in _Code_Erreur.
        /// </summary>
        private bool f_Gestion_Erreur_Reponse_Serveur()
        {
            bool f_Gestion_Erreur_Reponse_Serveur = false;
            _Redemarrage_Session_Necessaire = false;

            switch (_Code_Erreur ?? "")
            {
                case "E#0603":
                    _Message_Erreur = _oLocal.GetText(0, "_#0235", "Le serveur ne connait pas ce produit ou la version de ce produit");
                    _Message_Erreur = _Message_Erreur + "\n" + _oLocal.GetText(0, "_#0268", "Veuillez contacter votre administrateur pour une mise à jour de Volume Licence Server.");
                    break;
                case "E#0604":
                case "E#0607":
                    _Message_Erreur = _oLocal.GetText(0, "_#0071", "Le serveur n'a pas trouvé de licence.");
                    break;
                case "E#0605":
                case "E#0615":
                    _Message_Erreur = _oLocal.GetText(0, "_#0072", "La licence temporaire est périmée sur le serveur.");
                    break;
                case "E#0606":
                case "E#0608":
                    _Message_Erreur = _oLocal.GetText(0, "_#0073", "La licence du serveur n'est pas valide.");
                    break;
                case "E#0609":
                    _Message_Erreur = _oLocal.GetText(0, "_#0074", "Volume Licence Server est fermé.");
                    break;
                case "E#0610":
                    _Message_Erreur = _oLocal.GetText(0, "_#0075", "Plus de licence disponible sur le serveur, veuillez contacter votre administrateur");
                    break;
                case "E#0611":
                    _Message_Erreur = _oLocal.GetText(0, "_#0082", "Le serveur ne connait pas l'option %1 de ce produit.", _Reponse_Serveur);
                    _Message_Erreur = _Message_Erreur + "\n" + _oLocal.GetText(0, "_#0268", "Veuillez contacter votre administrateur pour une mise à jour de Volume Licence Server.");
                    break;
                case "E#0612":
                    // A payload "3:name" gives refused token 3 and leaves "name" as the %1 of the
                    // message. With no colon, or a colon at position 0, the whole payload becomes
                    // the option text and the token number is left unchanged.
                    if (_Reponse_Serveur.IndexOf(":") > 0)
                    {
                        _Num_Jeton_Refuse = (int)System.Math.Round(Conversion.Val(_Reponse_Serveur.Substring(0, _Reponse_Serveur.IndexOf(":"))));
                        _Reponse_Serveur = _Reponse_Serveur.Substring(_Reponse_Serveur.IndexOf(":") + 1);
                    }
                    _Message_Erreur = _oLocal.GetText(0, "_#0085", "Plus de licence disponible sur le serveur pour l'option %1, veuillez contacter votre administrateur", _Reponse_Serveur);
                    break;
                case "E#0613":
                    _Redemarrage_Session_Necessaire = true;
                    f_Gestion_Erreur_Reponse_Serveur = true;
                    break;
                case "E#0614":
                    f_Gestion_Erreur_Reponse_Serveur = true;
                    break;
                default:
                    _Message_Erreur = _Message_Erreur_Protocole;
                    break;
            }

            return f_Gestion_Erreur_Reponse_Serveur;
        }

        /// <summary>
        /// Only a software request (010) has a payload to check; any other success passes as it is.
        /// </summary>
        private bool f_Controle_Reponse_Serveur()
        {
            if ((_Code_Demande ?? "") == "010")
            {
                if (!f_Reponse_Logiciel())
                {
                    return false;
                }
            }
            return true;
        }

        private bool f_demande_Logiciel(ref string p_Demande_Client)
        {
            // Request 010 is just the code followed by the licence key.
            p_Demande_Client = p_Demande_Client + _Cle_Licence;
            return true;
        }

        /// <summary>
        /// Layout after the code: licence key, 36-character GUID, token count in two hex digits and
        /// the tokens, then machine name, system user name, application user name and application
        /// version, each preceded by its length in two hex digits. Example: tokens "0A1B" give "02"
        /// + "0A1B", and a machine name "PC01" gives "04PC01".
        /// </summary>
        private bool f_demande_Connexion(ref string p_Demande_Client, string p_Jetons)
        {
            // A GUID in its usual hyphenated text form is 36 characters long; any other length
            // fails with E#0711.
            if (_oClientVLS.GUID.Length != 36)
            {
                _Code_Erreur = "E#0711";
                return false;
            }

            p_Demande_Client = p_Demande_Client + _Cle_Licence + _oClientVLS.GUID;

            // Each token takes two hex characters, so an odd length (E#0712) or a non-hex
            // character (E#0713) rejects the request.
            if ((p_Jetons.Length % 2) == 1)
            {
                _Code_Erreur = "E#0712";
                return false;
            }
            if (!NumerationTools.IsHexaString(p_Jetons))
            {
                _Code_Erreur = "E#0713";
                return false;
            }
            // nb de jetons au format hexa sur 2 caractères
            int i = p_Jetons.Length / 2;
            p_Demande_Client = p_Demande_Client + NumerationTools.Convert_Integer_To_Hexa((uint)i, 2) + p_Jetons;

            // longueur du nom de la machine au format hexa sur 2 caractères puis nom de la machine
            int j = _oClientVLS.MachineName.Length;
            p_Demande_Client = p_Demande_Client + NumerationTools.Convert_Integer_To_Hexa((uint)j, 2) + _oClientVLS.MachineName;

            // longueur du nom utilisateur systeme au format hexa sur 2 caractères puis nom user system
            j = _oClientVLS.SystemUserName.Length;
            p_Demande_Client = p_Demande_Client + NumerationTools.Convert_Integer_To_Hexa((uint)j, 2) + _oClientVLS.SystemUserName;

            // longueur du nom d'utilisateur d'application au format hexa sur 2 caractères puis nom user app
            j = _oClientVLS.AppUserName.Length;
            p_Demande_Client = p_Demande_Client + NumerationTools.Convert_Integer_To_Hexa((uint)j, 2) + _oClientVLS.AppUserName;

            // longueur de la version de l'application au format hexa sur 2 caractères puis nom vers app
            j = _oClientVLS.AppVersion.Length;
            p_Demande_Client = p_Demande_Client + NumerationTools.Convert_Integer_To_Hexa((uint)j, 2) + _oClientVLS.AppVersion;

            return true;
        }

        /// <summary>
        /// Keep-alive and disconnection (below) carry the same fields, code, licence key and GUID,
        /// and only the code tells them apart.
        /// </summary>
        private bool f_demande_keep_alive(ref string p_Demande_Client)
        {
            p_Demande_Client = p_Demande_Client + _Cle_Licence + _oClientVLS.GUID;
            return true;
        }

        private bool f_demande_deconnexion(ref string p_Demande_Client)
        {
            p_Demande_Client = p_Demande_Client + _Cle_Licence + _oClientVLS.GUID;
            return true;
        }

        /// <summary>
        /// Parses a 010 payload in order: one status character ('1' permanent, '2' temporary); for
        /// a temporary licence, eight date characters in day, month, year order; then at least 26
        /// characters, the first two being NU in hex, with the remainder going to claChaineOptions.
        /// </summary>
        private bool f_Reponse_Logiciel()
        {
            if (_Reponse_Serveur.Length < 1)
            {
                _Code_Erreur = "E#0731";
                _Message_Erreur = _Message_Erreur_Protocole;
                return false;
            }
            string sTempLic = _Reponse_Serveur.Substring(0, 1);
            _Reponse_Serveur = _Reponse_Serveur.Substring(1);
            switch (sTempLic ?? "")
            {
                case "1":
                    _oClientVLS.Temporaire = false;
                    break;
                case "2":
                    _oClientVLS.Temporaire = true;
                    break;
                default:
                    _Code_Erreur = "E#0732";
                    _Message_Erreur = _Message_Erreur_Protocole;
                    return false;
            }

            int iAnnee;
            int iMois;
            int iJour;
            if (_oClientVLS.Temporaire)
            {
                if (_Reponse_Serveur.Length < 8)
                {
                    _Code_Erreur = "E#0733";
                    _Message_Erreur = _Message_Erreur_Protocole;
                    return false;
                }
                sTempLic = _Reponse_Serveur.Substring(0, 8);
                _Reponse_Serveur = _Reponse_Serveur.Substring(8);
                // The day, month and year digits are reordered into year-month-day only so
                // Information.IsDate can check them before DateTime is built from the three
                // numbers; an impossible day therefore gives E#0734.
                string sDateFr = sTempLic.Substring(4, 4) + "-" + sTempLic.Substring(2, 2) + "-" + sTempLic.Substring(0, 2);
                iAnnee = Conversions.ToInteger(sTempLic.Substring(4, 4));
                iMois = Conversions.ToInteger(sTempLic.Substring(2, 2));
                iJour = Conversions.ToInteger(sTempLic.Substring(0, 2));
                if (Information.IsDate(sDateFr))
                {
                    _oClientVLS.DL_Date = new DateTime(iAnnee, iMois, iJour);
                }
                else
                {
                    _Code_Erreur = "E#0734";
                    _Message_Erreur = _Message_Erreur_Protocole;
                    return false;
                }
            }

            if (_Reponse_Serveur.Length < 26)
            {
                _Code_Erreur = "E#0735";
                _Message_Erreur = _Message_Erreur_Protocole;
                return false;
            }
            // récup nb max d'utilisateur simultané
            sTempLic = _Reponse_Serveur.Substring(0, 2);
            _Reponse_Serveur = _Reponse_Serveur.Substring(2);
            _oClientVLS.NU = (byte)NumerationTools.Convert_Hexa_To_Integer(sTempLic);
            // An NU of 255, hex "FF", sets Open; any other value leaves it false.
            _oClientVLS.Open = (_oClientVLS.NU == 255);

            // récup des options
            _oClientVLS.Options = new claChaineOptions(_Reponse_Serveur);

            return true;
        }

        /// <summary>
        /// A new cipher is made for every request, keyed by random characters plus a fixed
        /// four-character suffix. Only the random part is sent, in front of the ciphertext, and
        /// _Crypto is kept for decrypting the reply.
        /// </summary>
        private bool f_Crypter_Demande(ref string p_Demande)
        {
            string Aleatoire;
            string Difference;
            short iLong = 4;
            Aleatoire = NumerationTools.Generer_Chaine_Hexa_Aleatoire_Random(ref iLong);
            Difference = Aleatoire + "EGKJ";  // on prend les 4 chiffres aléatoires de début
            _Crypto = new ClaCryptographie(eDomaineCrypto.client_serveur, Difference);
            if (_Crypto.EncrypteChaine(p_Demande))
            {
                p_Demande = Aleatoire + _Crypto.ChaineEncryptee;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Fails when no request has been encrypted yet (_Crypto null) or when decryption fails;
        /// the caller reports both as E#0724.
        /// </summary>
        private bool f_Decrypter_Reponse(ref string p_Reponse)
        {
            if (_Crypto != null)
            {
                if (_Crypto.DecrypteChaine(p_Reponse))
                {
                    p_Reponse = _Crypto.ChaineDecryptee;
                    return true;
                }
            }
            return false;
        }
    }

}
