        /*
         * Opens and checks a TCP session with a VMC server for one software code, pairing a
         * ClaTcpClient that carries the bytes with a claProtocoleClientVMC that builds requests
         * and checks replies. Every exchange goes through Envoi_Demande_Client: the protocol
         * object prepares Demande_Client, the TCP client sends it and reads the reply, and the
         * protocol object then judges that reply. Tester_Connexion and Connexion_Serveur both
         * reset the version state, connect, ask the server for its version and run
         * Evaluer_Version_VMC. Only Connexion_Serveur goes on to switch the link to UTF-8 when the
         * version allows it. On failure the methods return false and leave a localised text in
         * Message_Erreur.
         */
        using System.Windows.Forms;
        using Microsoft.VisualBasic;
        using Microsoft.VisualBasic.CompilerServices;

        namespace CalreVo.Kernel
        {


            public class claClientVMC
            {

              /// <summary>
              /// Carries every request; each connection method writes the server name and port into
              /// it before connecting.
              /// </summary>
              private ClaTcpClient _oClientTCP;
              internal ClaLocalisation _oLocal;
              // variables utilisateurs
              internal claProtocoleClientVMC _oProtocole_client;
              /// <summary>
              /// Text of the last failure. The connection methods clear it on entry, but
              /// Envoi_Demande_Client only writes it on failure, so after a successful send it can
              /// still hold an older message.
              /// </summary>
              internal string _Message_Erreur = "";
              /// <summary>
              /// Set only by Evaluer_Version_VMC; stays false until a version reply has been
              /// parsed.
              /// </summary>
              internal bool _Version_VMC_Compatible;
              // première version avec gestion des caractère unicode
              internal bool _Version_VMC_UTF8;

              // propriétés de la classe

              public string Message_Erreur
              {
                get
                {
                  return _Message_Erreur;
                }
              }

              public string Nom_Serveur
              {
                get
                {
                  return _oClientTCP.Nom_serveur;
                }
              }

              public string Numero_Port
              {
                get
                {
                  return _oClientTCP.Numero_Port;
                }
              }

              public string Version_VMC
              {
                get
                {
                  return _oProtocole_client.Version_VMC;
                }
              }

              public string Reponse_Serveur
              {
                get
                {
                  return _oProtocole_client.Reponse_Serveur;
                }
              }

              public bool Version_VMC_Compatible
              {
                get
                {
                  return _Version_VMC_Compatible;
                }
              }

              // méthodes de la classe

              public bool Tester_Connexion(int p_Numero_Port)
              {
                string v_Client;

                try
                {
                  // The local VMC is reached through the host named by CLIENTNAME. Any exception
                  // while reading the variable is reported as the variable being absent.
                  v_Client = Conversions.ToString(CalreVo.Kernel.My.MyProject.Application.GetEnvironmentVariable("CLIENTNAME"));
                }
                catch
                {
                  _Message_Erreur = _oLocal.GetText(0, "_#0097", "La variable d'environnement CLIENTNAME n'existe pas.");
                  return false;
                }
                return Tester_Connexion(v_Client, p_Numero_Port);
              }

              public bool Tester_Connexion(string p_Nom_Serveur, int p_Numero_Port)
              {
                var v_Reponse = "";

                // All version state is reset before connecting, so a failure at any later step
                // leaves Version_VMC at "?" and both flags false instead of values from an earlier
                // server.
                _Message_Erreur = "";
                _oProtocole_client.Version_VMC = "?";
                _Version_VMC_Compatible = false;
                _Version_VMC_UTF8 = false;
                _oClientTCP.Nom_serveur = p_Nom_Serveur;
                _oClientTCP.Numero_Port = p_Numero_Port.ToString();
                if (!_oClientTCP.Connexion_Serveur())
                {
                  _Message_Erreur = _oLocal.GetText(0, "_#0193", "Le serveur ne répond pas, veuillez paramétrer un autre serveur ou vérifier le numéro de port.");
                  return false;
                }
                if (!_oProtocole_client.Format_Demande_Version())
                {
                  // E#602 from the protocol object while it builds the version request is reported
                  // as a VMC too old to answer, with an update hint added on a second line.
                  if (_oProtocole_client.Code_Erreur == "E#602")
                  {
                    _Message_Erreur = _oLocal.GetText(0, "_#0236", "Votre version de VMC est trop ancienne");
                    _Message_Erreur = _Message_Erreur + "\r\n" + _oLocal.GetText(0, "_#0239", "Veuillez mettre à jour Volume Media Center.");
                  }
                  else
                  {
                    _Message_Erreur = _oProtocole_client.Message_Erreur;
                  }
                  // The socket opened above is closed before returning false.
                  _oClientTCP.Deconnexion_Serveur();
                  return false;
                }
                // A failed version exchange does not fail the test. The method still returns true,
                // with Version_VMC left at "?" and Version_VMC_Compatible false, so callers must
                // check those properties as well.
                if (Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse))
                {
                  _oProtocole_client.Extraire_Reponse_Version(v_Reponse);
                  Evaluer_Version_VMC();
                }
                return true;
              }

              public bool Connexion_Serveur(int p_Numero_Port)
              {
                string Nom_Serveur;

                _Message_Erreur = "";
                try
                {
                  Nom_Serveur = Conversions.ToString(CalreVo.Kernel.My.MyProject.Application.GetEnvironmentVariable("CLIENTNAME"));
                }
                catch
                {
                  _Message_Erreur = _oLocal.GetText(0, "_#0240", "Connexion impossible vers VMC local") + " - " + _oLocal.GetText(0, "_#0097", "La variable d'environnement CLIENTNAME n'existe pas.");
                  return false;
                }
                return Connexion_Serveur(Nom_Serveur, p_Numero_Port);
              }

              public bool Connexion_Serveur(string p_Nom_Serveur, int p_Numero_Port)
              {
                var v_Reponse = "";

                _Message_Erreur = "";
                _oProtocole_client.Version_VMC = "?";
                _Version_VMC_Compatible = false;
                _Version_VMC_UTF8 = false;
                _oClientTCP.Nom_serveur = p_Nom_Serveur;
                _oClientTCP.Numero_Port = p_Numero_Port.ToString();
                // Requests go out with UTF-8 off until the server accepts the UTF-8 test below.
                // This also undoes a switch left by an earlier connection on the same object.
                _oClientTCP.CodePageUTF8 = false;
                if (!_oClientTCP.Connexion_Serveur())
                {
                  _Message_Erreur = _oLocal.GetText(0, "_#0240", "Connexion impossible vers VMC local") + " - " + _oLocal.GetText(0, "_#0241", "Vérifiez si VMC est actif sur votre poste (%1).", new[] { _oClientTCP.Nom_serveur });
                  return false;
                }
                if (!_oProtocole_client.Format_Demande_Version())
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  _oClientTCP.Deconnexion_Serveur();
                  return false;
                }
                // Here a failed version exchange fails the whole connection. E#602 gets the
                // too-old message; otherwise Message_Erreur keeps what Envoi_Demande_Client wrote.
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse))
                {
                  if (_oProtocole_client.Code_Erreur == "E#602")
                  {
                    _Message_Erreur = _oLocal.GetText(0, "_#0236", "Votre version de VMC est trop ancienne");
                    _Message_Erreur = _Message_Erreur + "\r\n" + _oLocal.GetText(0, "_#0239", "Veuillez mettre à jour Volume Media Center.");
                  }
                  _oClientTCP.Deconnexion_Serveur();
                  return false;
                }
                _oProtocole_client.Extraire_Reponse_Version(v_Reponse);
                Evaluer_Version_VMC();
                // For servers that Evaluer_Version_VMC marked as UTF-8 capable, a test-connection
                // request is sent, and the TCP client switches to UTF-8 only after that reply is
                // accepted. Other compatible servers stay connected in the default code page.
                if (_Version_VMC_UTF8)
                {
                  if (!_oProtocole_client.Format_Demande_Test_Connexion(true))
                  {
                    _Message_Erreur = _oProtocole_client.Message_Erreur;
                    _oClientTCP.Deconnexion_Serveur();
                    return false;
                  }
                  if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse))
                  {
                    _oClientTCP.Deconnexion_Serveur();
                    return false;
                  }
                  _oClientTCP.CodePageUTF8 = true;
                }
                return true;
              }

              public void Deconnexion_Serveur()
              {
                _oClientTCP.Deconnexion_Serveur();
              }

              /// <summary>
              /// Sends, reads and validates, in that order. A transport failure closes the
              /// connection and keeps the TCP client's message. A reply rejected by
              /// Gestion_Reponse_Serveur leaves the connection open and gives "[code] message", for
              /// example "[E#602] ...". p_Reponse_Serveur goes by ref into Gestion_Reponse_Serveur,
              /// so it holds whatever that method leaves in it.
              /// </summary>
              public bool Envoi_Demande_Client(string p_Demande_Client, ref string p_Reponse_Serveur)
              {
                if (!_oClientTCP.Envoi_Demande_Client(p_Demande_Client))
                {
                  _Message_Erreur = _oClientTCP.Message_Erreur;
                  _oClientTCP.Deconnexion_Serveur();
                  return false;
                }
                if (!_oClientTCP.Lire_Reponse_Serveur(ref p_Reponse_Serveur))
                {
                  _Message_Erreur = _oClientTCP.Message_Erreur;
                  _oClientTCP.Deconnexion_Serveur();
                  return false;
                }
                if (!_oProtocole_client.Gestion_Reponse_Serveur(ref p_Reponse_Serveur))
                {
                  _Message_Erreur = "[" + _oProtocole_client.Code_Erreur + "] " + _oProtocole_client.Message_Erreur;
                  return false;
                }
                return true;
              }

              // méthodes internes

              internal void Evaluer_Version_VMC()
              {
                // Derives both flags from the parsed version string. "?" means nothing was parsed
                // and counts as incompatible. A result of exactly 1 when compared with 1.2.1 also
                // counts as incompatible, and any other result counts as compatible. For a
                // compatible version, a result below 1 when compared with 2.0.5 turns UTF-8 on.
                // What those results mean is defined by StringTools.Comparer_Versions.
                _Version_VMC_UTF8 = false;
                if (_oProtocole_client.Version_VMC == "?")
                {
                  _Version_VMC_Compatible = false;
                  return;
                }
                if (StringTools.Comparer_Versions(_oProtocole_client.Version_VMC, "1.2.1", 0) == 1)
                {
                  _Version_VMC_Compatible = false;
                  return;
                }
                _Version_VMC_Compatible = true;
                if (StringTools.Comparer_Versions(_oProtocole_client.Version_VMC, "2.0.5", 0) < 1)
                {
                  _Version_VMC_UTF8 = true;
                }
              }

              // contrusteur / destructeur

              public claClientVMC(string p_Code_Logiciel)
              {
                // One localisation object is created here and handed to the protocol object, so
                // both take their texts from the same resource set.
                _oLocal = new ClaLocalisation("calrevo.kernel.vskernel10");
                _oClientTCP = new ClaTcpClient();
                _oProtocole_client = new claProtocoleClientVMC(p_Code_Logiciel, _oLocal);
              }

              ~claClientVMC()
              {
              }
            }
}
