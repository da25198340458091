        /*
         * Builds a spreadsheet on a VMC server through a series of requests sent over the
         * connection held by the claClientVMC base class. Each public method asks the protocol
         * object to format one request and sends it with Envoi_Demande_Client. A formatting
         * failure copies the protocol object's message into Message_Erreur, while a send failure
         * keeps the message the base method wrote. Apart from Donnees_Avec_Format, which goes with
         * every data row, the class keeps no document state, so configuration, headers, rows, file
         * output and finalisation are sent in whatever order the caller issues them. Row types are
         * coded as DET for detail, T plus a two-digit level for subtotals, and TOT for the grand
         * total.
         */
        using System.Collections.Generic;
        using System.Drawing;

        namespace CalreVo.Kernel
        {

            // ___________________________________________________
            // 
            // CLASSE CLIENT VMC POUR DONNEES AU FORMAT TABLEUR
            // ___________________________________________________

            public class claClientVMCTableur : claClientVMC
            {
              // propriétés

              public bool Donnees_Avec_Format { get; set; }

              // méthodes

              public bool Initialiser_Nouveau_Document()
              {
                var v_Reponse_Serveur = "";

                if (!_oProtocole_client.Format_Demande_Tableur_Nouveau_Document())
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                // The reply text is not examined; success only means the reply passed the protocol
                // object's checks.
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }

                return true;
              }

              public bool Finaliser_Document()
              {
                var v_Reponse_Serveur = "";

                if (!_oProtocole_client.Format_Demande_Tableur_Fin_Document())
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }

                return true;
              }

              public bool Configurer(int p_NbNiveaux_Colonnes, int p_NbNiveaux_Lignes, string p_ModeFormatDonnes, int p_Titres_Interieurs_Entetes)
              {
                var v_Reponse_Serveur = "";

                // The integer flag for titles inside headers is sent as its decimal text, so 1
                // becomes "1".
                if (!_oProtocole_client.Format_Demande_Tableur_Configuration(p_NbNiveaux_Colonnes, p_NbNiveaux_Lignes, p_ModeFormatDonnes, p_Titres_Interieurs_Entetes.ToString()))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Definir_Valeurs_Defaut(int p_TaillePoliceTitre, int p_TaillePoliceDonnees)
              {
                var v_Reponse_Serveur = "";

                if (!_oProtocole_client.Format_Demande_Tableur_Valeurs_Defaut(p_TaillePoliceTitre, p_TaillePoliceDonnees))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Ligne_Titre(string p_Titre)
              {
                var v_Reponse_Serveur = "";

                if (!_oProtocole_client.Format_Demande_Tableur_Ligne_Titre(p_Titre))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Entete_Colonne(string p_Arguments)
              {
                var v_Reponse_Serveur = "";

                // p_Arguments is an argument string built by the caller, unlike the overloads
                // below, which pass title, format and colour separately.
                if (!_oProtocole_client.Format_Demande_Tableur_Entete_Colonne(p_Arguments))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Entete_Colonne(string p_Titre, string p_Format)
              {
                var v_Reponse_Serveur = "";

                // An empty colour string is passed when no data colour is given.
                if (!_oProtocole_client.Format_Demande_Tableur_Entete_Colonne(p_Titre, p_Format, ""))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Entete_Colonne(string p_Titre, string p_Format, Color p_CouleurDonnees)
              {
                var v_Reponse_Serveur = "";
                // The Color is turned into the protocol's text form before the request is built.
                var v_CouleurDonnees = _oProtocole_client.Format_Couleur(p_CouleurDonnees);

                if (!_oProtocole_client.Format_Demande_Tableur_Entete_Colonne(p_Titre, p_Format, v_CouleurDonnees))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Entete_Colonne_MultiNiveaux(string[] p_Titre, Color[] p_CouleurTitre, Color p_CouleurDonnees)
              {
                var v_Reponse_Serveur = "";
                // Holds one colour string per entry of p_CouleurTitre, so 3 colours fill indexes 0
                // to 2. An empty array gives a zero-length result and the loop never runs. p_Titre
                // is passed on as given, so its length is not checked against the colours here.
                string[] v_CouleurTitre = new string[p_CouleurTitre.GetUpperBound(0) + 1];
                string v_CouleurDonnees;

                for (int i = 0, loopTo = p_CouleurTitre.GetUpperBound(0); i <= loopTo; i++)
                  v_CouleurTitre[i] = _oProtocole_client.Format_Couleur(p_CouleurTitre[i]);
                // The data colour is a single value for the whole header, unlike the per-level
                // title colours.
                v_CouleurDonnees = _oProtocole_client.Format_Couleur(p_CouleurDonnees);

                // true selects column headers. Ajouter_Entete_Ligne_MultiNiveaux passes false for
                // row headers with the same arguments.
                if (!_oProtocole_client.Format_Demande_Tableur_Entete(true, p_Titre, v_CouleurTitre, v_CouleurDonnees))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Entete_Ligne_MultiNiveaux(string[] p_Titre, Color[] p_CouleurTitre, Color p_CouleurDonnees)
              {
                var v_Reponse_Serveur = "";
                string[] v_CouleurTitre = new string[p_CouleurTitre.GetUpperBound(0) + 1];
                string v_CouleurDonnees;

                for (int i = 0, loopTo = p_CouleurTitre.GetUpperBound(0); i <= loopTo; i++)
                  v_CouleurTitre[i] = _oProtocole_client.Format_Couleur(p_CouleurTitre[i]);
                v_CouleurDonnees = _oProtocole_client.Format_Couleur(p_CouleurDonnees);

                // false is the only difference from the column version above.
                if (!_oProtocole_client.Format_Demande_Tableur_Entete(false, p_Titre, v_CouleurTitre, v_CouleurDonnees))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Type_Ligne_Detail()
              {
                var v_Reponse_Serveur = "";

                // DET, T plus a level, and TOT are the same codes that the data methods below pass
                // as the row type.
                if (!_oProtocole_client.Format_Demande_Tableur_Type_Ligne("DET"))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Type_Ligne_Sous_Total(int p_Niveau)
              {
                var v_Reponse_Serveur = "";

                // ToString("00") pads to at least two digits: level 3 gives "T03", level 12 gives
                // "T12" and level 123 gives "T123".
                if (!_oProtocole_client.Format_Demande_Tableur_Type_Ligne("T" + p_Niveau.ToString("00")))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Type_Ligne_Total_General()
              {
                var v_Reponse_Serveur = "";

                if (!_oProtocole_client.Format_Demande_Tableur_Type_Ligne("TOT"))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              public bool Ajouter_Donnees_Detail(List<string> p_Donnees)
              {
                // The list overloads may split a row across several requests, while the string
                // overloads always send one.
                return f_Ajouter_Ligne_Donnees("DET", p_Donnees);
              }

              public bool Ajouter_Donnees_Detail(string p_Donnees)
              {
                return f_Ajouter_Ligne_Donnees("DET", p_Donnees);
              }

              public bool Ajouter_Donnees_Sous_Total(int p_Niveau, List<string> p_Donnees)
              {
                // Uses the same level coding as Ajouter_Type_Ligne_Sous_Total, so the type and
                // data requests for one subtotal level agree.
                return f_Ajouter_Ligne_Donnees("T" + p_Niveau.ToString("00"), p_Donnees);
              }

              public bool Ajouter_Donnees_Sous_Total(int p_Niveau, string p_Donnees)
              {
                return f_Ajouter_Ligne_Donnees("T" + p_Niveau.ToString("00"), p_Donnees);
              }

              public bool Ajouter_Donnees_Total_General(List<string> p_Donnees)
              {
                return f_Ajouter_Ligne_Donnees("TOT", p_Donnees);
              }

              public bool Ajouter_Donnees_Total_General(string p_Donnees)
              {
                return f_Ajouter_Ligne_Donnees("TOT", p_Donnees);
              }

              /// <summary>
              /// The file format code defaults to "XLSX" when the caller gives none.
              /// </summary>
              public bool Ajouter_Sortie_Fichier(string p_Path, string p_code_Format_Fichier = "XLSX")
              {
                var v_Reponse_Serveur = "";

                // p_Path is handed unchanged to the protocol object; nothing here checks it.
                if (!_oProtocole_client.Format_Demande_Tableur_Sortie_Fichier(p_Path, p_code_Format_Fichier))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              // méthodes internes

              private bool f_Ajouter_Ligne_Donnees(string p_Type_Ligne, List<string> p_Donnees)
              {
                var v_Reponse_Serveur = "";
                string v_Les_Donnees;
                string v_Ligne_Donnees;
                // Each request carries at most 240 characters of formatted data. The limit counts
                // characters of the string returned by Format_Donnees, not list items, so one item
                // can be cut across two requests.
                int v_Max_Items = 240;

                v_Les_Donnees = _oProtocole_client.Format_Donnees(p_Donnees);
                // Worked example: 600 characters give three requests, 240 plus "</>", another 240
                // plus "</>", then the last 120 as they are. Only the cut pieces get "</>" added
                // here. An empty formatted string skips the loop, sends nothing and returns true.
                while (v_Les_Donnees.Length > 0)
                {
                  if (v_Les_Donnees.Length > v_Max_Items)
                  {
                    v_Ligne_Donnees = v_Les_Donnees.Substring(0, v_Max_Items) + "</>";
                    v_Les_Donnees = v_Les_Donnees.Substring(v_Max_Items);
                  }
                  else
                  {
                    v_Ligne_Donnees = v_Les_Donnees;
                    v_Les_Donnees = "";
                  }
                  // Donnees_Avec_Format is read for each chunk, so every part of the row goes out
                  // with the current value of the flag.
                  if (!_oProtocole_client.Format_Demande_Tableur_Donnees(p_Type_Ligne, v_Ligne_Donnees, Donnees_Avec_Format))
                  {
                    _Message_Erreur = _oProtocole_client.Message_Erreur;
                    return false;
                  }
                  if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                  {
                    return false;
                  }
                  // After the first request the row type becomes CON, so the example above sends
                  // DET, CON, CON, or T03, CON, CON for a level 3 subtotal. An error on any chunk
                  // stops the loop, and the earlier chunks have already been sent.
                  p_Type_Ligne = "CON";
                }
                return true;
              }

              private bool f_Ajouter_Ligne_Donnees(string p_Type_Ligne, string p_Donnees)
              {
                var v_Reponse_Serveur = "";

                // Sends p_Donnees in one request, unsplit and with "</>" appended. It does not
                // pass through Format_Donnees.
                if (!_oProtocole_client.Format_Demande_Tableur_Donnees(p_Type_Ligne, p_Donnees + "</>", Donnees_Avec_Format))
                {
                  _Message_Erreur = _oProtocole_client.Message_Erreur;
                  return false;
                }
                if (!Envoi_Demande_Client(_oProtocole_client.Demande_Client, ref v_Reponse_Serveur))
                {
                  return false;
                }
                return true;
              }

              // contrusteur / destructeur

              public claClientVMCTableur(string p_Code_Logiciel) : base(p_Code_Logiciel)
              {
              }

              ~claClientVMCTableur()
              {
              }
            }
}
