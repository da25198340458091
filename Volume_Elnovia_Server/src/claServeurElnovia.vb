Imports System.Threading
Imports System.Net.Sockets
Imports System.Text
Imports CalreVo.Kernel
Imports System.Collections.Concurrent

''' <summary>
''' classe représentant le Serveur  ELNOVIA 
''' </summary>
Public Class claServeurElnovia

#Region " Constantes préfixes des lignes dans la console"
    Public Shared _ct_Msg_TreadCadX As String = "...[CadX] "
    Public Shared _ct_Msg_TreadDiffere As String = "...[Diff] "
#End Region

#Region " Membres privés "
    Private _Thread_ecoute As Threading.Thread
    Private _Thread_cadx As Threading.Thread
    Private _Thread_usine As Threading.Thread
    ''' <summary>
    ''' Single queue between the listener thread (producer) and the deferred thread (the only
    ''' consumer). Once CompleteAdding has been called, any further Add raises
    ''' InvalidOperationException.
    ''' </summary>
    Private _File_traitement_differe As New BlockingCollection(Of claDialogue)
    Private _oServeurTCP As New ClaTcpServeur()
    Private _oBag As claBag
    ''' <summary>
    ''' Holds at most 100 lines for the monitor. f_Console_Ecrire_Fenetre drops the oldest line
    ''' before adding a new one. Each line is the level prefix, the short date, the short time,
    ''' "&gt;" and then the text.
    ''' </summary>
    Private _File_Messages As New Queue()
    Private _Serveur_Ouvert As Boolean = False
    Private _oLocal As CalreVo.Kernel.ClaLocalisation
    Private _oGlobalSettings As claGlobalSettings
    Private _oService As claService
    Private _Collection_Licences As New Collection()
    ''' <summary>
    ''' Stays 0 until f_Listener_Start has run. After that it holds the configured port, whether the
    ''' listener opened or not.
    ''' </summary>
    Private _Numero_Port As Integer = 0
    Private _Codepage_Protocole As String = String.Empty
#End Region

#Region " Constructeur "

    ''' <summary>Constructeur </summary>
    Public Sub New(ByVal p_Bag As claBag, ByVal p_Service As claService)
        _oBag = p_Bag
        _oLocal = _oBag.Local
        _oGlobalSettings = _oBag.GlobalSettings
        _oService = p_Service
        _Serveur_Ouvert = False
        Console_Ecrire_Info("Démarrage du serveur")
        If claGlobalInfo.ModeTrace Then Console_Ecrire_Info("Mode VERBEUX activé")
        If claGlobalInfo.ModeSimulationErreur Then
            Console_Ecrire_Info("Mode SIMULATION avec génération d'erreurs activé")
        ElseIf claGlobalInfo.ModeSimulation Then
            Console_Ecrire_Info("Mode SIMULATION activé")
        End If
    End Sub
#End Region

#Region " Propriétés "
    '''<summary>La Queue des messages reçus</summary>
    Public Property Queue_Messages As Queue
        Get
            Return _File_Messages
        End Get
        Set(value As Queue)
            _File_Messages = value
        End Set
    End Property

    '''<summary>fixe le statut d'écoute du serveur </summary>
    Public ReadOnly Property Serveur_Ouvert As Boolean
        Get
            Return _Serveur_Ouvert
        End Get
    End Property

    '''<summary>Fournit le numéro du port d'écoute du serveur</summary>
    Public ReadOnly Property Numero_Port As Integer
        Get
            Return _Numero_Port
        End Get
    End Property

    '''<summary>Lliste des  licences en cours : Contient les numeros des VMs en cours dans une collection</summary>
    ''' <remarks>actuellement non utilisée dans cette version</remarks>
    Public Property Collection_Licences As Collection
        Get
            Return _Collection_Licences
        End Get
        Set(value As Collection)
            _Collection_Licences = value
        End Set
    End Property

    '''<summary>codepage utilisée par le protocole de communication Elnovia </summary>
    Public ReadOnly Property Codepage_Protocole As String
        Get
            Return _Codepage_Protocole
        End Get

    End Property
#End Region

#Region " Méthodes Publiques"

    ''' <summary> Ouverture du serveur: Démarrage des Threads </summary>
    Public Sub Serveur_Ouvrir()
        ' Must be set before the listening thread starts, because f_Listener_Start opens whatever
        ' port the TCP server holds at that moment.
        _oServeurTCP.Numero_Port = _oGlobalSettings.Elnovia_Listening_port
        '' Démarrage du thead différé
        f_Creation_thread_traitement_differe()
        '' Démarrage du thread d'écoute
        f_Creation_thread_Ecoute()
        '' Démarrage du thread d'initialisation du CadX
        f_Creation_thread_cadx()
    End Sub

    ''' <summary> Fermeture du serveur : Arrêt des Threads  </summary>
    Public Sub Serveur_Fermer()
        '' arret de l'écoute du port et de la gestion des activations
        _Serveur_Ouvert = False
        '' Arret du thead d'écoute
        f_Destruction_thread_Ecoute()
        ' The CadX thread is aborted even if its connection attempt is still running. There is no
        ' graceful end for it.
        f_Destruction_thread_CadX()
        '' Arret du thead différé
        f_Destruction_thread_usine()
        ' Written to both the Windows event log and the console, so a stop is visible even without
        ' the log file.
        Dim ls_message As String = _oLocal.GetText(Asy.IdRes, "_#0000", "Arrêt du serveur")
        _oService.Journal_Evt_Service_Ecrire_Warning(ls_message)
        Console_Ecrire_Warning(ls_message)
    End Sub

    ''' <summary>fixer la codepage du protocole en fonction de la version du AD+ demandant la connexion </summary>
    ''' <param name="p_codepage">codepage du protocole</param>
    Public Sub Set_CodePage(ByVal p_codepage As String)
        Dim ls_journal As String
        _Codepage_Protocole = p_codepage
        ' Only the exact string "UTF8" turns UTF-8 on. Any other value, including the empty string
        ' used as a reset, selects the TCP server's other code page.
        Select Case p_codepage
            Case "UTF8" : _oServeurTCP.CodePageUTF8 = True
            Case Else : _oServeurTCP.CodePageUTF8 = False
        End Select
        ' The reset before each connection passes an empty value, so nothing is logged for it.
        If Not String.IsNullOrEmpty(p_codepage) Then
            ' IIf evaluates both branches, so CodePageName is read even when UTF-8 is selected.
            ls_journal = _oLocal.GetText(Asy.IdRes, "_#0000", "Jeu de caractères reçu") & " : " & IIf(_oServeurTCP.CodePageUTF8, "utf-8", _oServeurTCP.CodePageName)
            Console_Ecrire_Info_Journal(ls_journal)
        End If
    End Sub
#End Region

#Region " Service : Thread principal : Ecoute de nouveaux clients"
    ''' <summary> démarrage du Thread d'écoute principal en charger de recevoir les demandes des clients</summary>
    Private Sub f_Creation_thread_Ecoute()
        Try
            ' A new Thread is a foreground thread by default, so the process stays alive until it
            ' ends.
            _Thread_ecoute = New Threading.Thread(AddressOf f_thread_Ecoute)
            _Thread_ecoute.Start()
        Catch ex As Exception
            Console_Ecrire_Warning("Internal Error - Creation_thread_Ecoute")
            _oService.Journal_Evt_Service_Ecrire_Erreur("Internal Error - Creation_thread_Ecoute")
            ' Without a listening thread the service cannot answer anyone, so it stops itself.
            _oService.Stop()
        End Try
    End Sub

    '''<summary>arrêt du Thread d'écoute principal</summary>
    Private Sub f_Destruction_thread_Ecoute()
        ' Stopping the listener first lets a blocking accept or read return. The thread then gets
        ' one second to leave its loops before it is aborted.
        f_Listener_Stop()
        Thread.Sleep(1000)
        ''destruction du Thread de façon forcée 
        Try
            ' Abort raises ThreadAbortException inside the thread. Any exception here, such as a
            ' thread that was never created, is ignored so the shutdown continues.
            _Thread_ecoute.Abort()
        Catch
        End Try
        Thread.Sleep(1000)
        _Thread_ecoute = Nothing
    End Sub

    '''<summary>Thread d'écoute principal</summary>
    Private Sub f_thread_Ecoute()
        Dim ls_demande_Client = ""
        Dim lo_dialogue As claDialogue
        Dim lb_ContinuerThread As Boolean = True
        Dim lb_succes_1 As Boolean

        Console_Ecrire_Info_Journal("Démarrage du listener")
        '' ouverture du port sur la machine pour lire les demandes externes
        '' si echec, on doit arreter le service
        If Not f_Listener_Start() Then Exit Sub
        ' Clients are served one at a time. The next connection is accepted only after the current
        ' client leaves the inner loop.
        While _Serveur_Ouvert
            Console_Ecrire_Info_Journal("Attente connexion client...")
            '' attendre une connexion entrante
            If f_Listener_Attente_Demande_Client() Then
                '' un client s'est connecté
                If _Serveur_Ouvert Then
                    Console_Ecrire_Info_Journal("Connexion client depuis " & _oServeurTCP.Point_Distant)
                End If
                '' pour supporter la connexion persistante : nouvelle boucle interne pour boucler tant que le client reste connecté
                lb_ContinuerThread = True
                ' Keeps a persistent connection. Several requests from the same client are read in
                ' turn until a read, a treatment or a send fails.
                While lb_ContinuerThread AndAlso _Serveur_Ouvert
                    Console_Ecrire_Info_Journal("Attente demande client...")
                    '' lire la demande entrante
                    If f_Lire_Demande_Client(ls_demande_Client) Then
                        Console_Ecrire_Info_Journal("Demande reçue   : " & ls_demande_Client & "</>")
                        '' créer un objet Dialogue pour débuter le traitement
                        lo_dialogue = New claDialogue(ls_demande_Client.Trim())
                        '' traiter la demande recue
                        lb_succes_1 = f_Traitement_Demande_Client(lo_dialogue)
                        If lb_succes_1 Then
                            '' envoi de la réponse : toujours dans le thread d'écoute
                            If f_Envoi_Reponse_Serveur(lo_dialogue) Then
                                If lo_dialogue.Client_est_Monitor Then
                                    Console_Ecrire_Info_Journal("Réponse envoyée au monitor")
                                Else
                                    Console_Ecrire_Info_Journal("Réponse envoyée : " & lo_dialogue.Reponse_Serveur & "</>")
                                End If
                                '' si des traitements différés sont à exécuter, on les inscrit dans la file d'attente
                                If lo_dialogue.Traitement_Differe.Length > 0 Then
                                    Console_Ecrire_Info_Journal("Dépot de la demande dans la file des traitements différés")
                                    ' The item is handled later on the deferred thread, in the
                                    ' order it was deposited.
                                    _File_traitement_differe.Add(lo_dialogue)
                                End If
                            Else
                                Console_Ecrire_Info_Journal("Echec envoi réponse : " & lo_dialogue.Reponse_Serveur & "</>")
                                ' A failed send closes only this client's loop. The outer loop
                                ' then waits for a new connection.
                                lb_ContinuerThread = False
                            End If
                        Else
                            '' traitement differe ignoré ou erreur
                            '' arreter la connexion
                            Console_Ecrire_Info_Journal("Echec du traitement de la demande")
                            lb_ContinuerThread = False
                        End If
                    Else
                        Console_Ecrire_Info_Journal("Déconnexion client")
                        lb_ContinuerThread = False
                    End If
                End While
            Else
                ' A failed accept ends the whole listening thread, not only the current client.
                Exit While
            End If
        End While '' serveur ouvert
        Console_Ecrire_Info_Journal("Arrêt du listener")
        '' arret de l'écoute du port et de la gestion des activations
        f_Listener_Stop()
    End Sub
#End Region


#Region " Service : Thread secondaire : traitement différé des messages "
    Private Sub f_Creation_thread_traitement_differe()
        Try
            _thread_usine = New Thread(AddressOf f_thread_usine)
            _Thread_usine.Start()
        Catch ex As Exception
            Console_Ecrire_Warning("Internal Error - Creation_Thread_traitement_differe")
            _oService.Journal_Evt_Service_Ecrire_Erreur("Internal Error - Creation_Thread_traitement_differe")
        End Try
    End Sub


    Private Sub f_Destruction_thread_usine()
        Try
            '' Arret du thead différé proprement : indiquer qu'aucune item ne neut être ajouté à la collection 
            '' les éléments sont consommés s'il y en a avant que le thread se termine 
            _File_traitement_differe.CompleteAdding()
            ' The thread gets only 250 ms to finish. Work still running after that is aborted, and
            ' queued items not yet taken are not processed.
            Thread.Sleep(250)
            If _Thread_usine.IsAlive Then
                '' Arret du thead différé de force 
                _Thread_usine.Abort()
                Thread.Sleep(250)
            End If
        Catch : End Try
        ' Reached even when the thread was never created, because the empty Catch hides the
        ' failure.
        _Thread_usine = Nothing
    End Sub

    ''' <summary>Thread du traitement differé </summary>
    Private Sub f_thread_usine()
        Dim lo_dialogue As claDialogue
        Dim loProtocole_Differe As claProtocoleServeurElnovia
        ' One protocol instance serves every deferred item. It is created on this thread and used
        ' only by it.
        loProtocole_Differe = New claProtocoleServeurElnovia(_oBag, Me)
        Console_Ecrire_Info_Journal("Démarrage du processus des traitements différés")
        '' suspension du Thread principal en attente d'un item dans la file 
        '' au cas ou la file se remplit, l'unique worker prends les demandes par ordre de dépôt dans la file
        For Each lo_dialogue In _File_traitement_differe.GetConsumingEnumerable()
            '' une demande est en attente dans la file, c'est parti...
            Console_Ecrire_Info_Journal(_ct_Msg_TreadDiffere & "Début traitement différé de la demande " & lo_dialogue.Demande_Origine)
            '' initialiser les infos concernant le message à afficher dans la console
            lo_dialogue.Message_Console = ""
            ' Both fields are cleared so that a message left from the synchronous treatment is not
            ' shown a second time.
            lo_dialogue.Niveau_Message = ""
            loProtocole_Differe.Executer_Traitement_Differe(lo_dialogue)
            '' afficher le message
            If lo_dialogue.Message_Console.Length > 0 Then
                f_Console_Ecrire_Fenetre(lo_dialogue.Message_Console, lo_dialogue.Niveau_Message)
            End If
            Console_Ecrire_Info_Journal(_ct_Msg_TreadDiffere & "Fin   traitement différé de la demande " & lo_dialogue.Demande_Origine)
        Next
        Console_Ecrire_Info_Journal(_ct_Msg_TreadDiffere & "Arrêt du processus des traitements différés")
    End Sub  ''/ Thread traitements différés
#End Region

#Region " Service : Thread spécifique : gestion de la licence"
    ''' <summary>Créer le Thread chargé de l'acquisition de la licence</summary>
    Private Sub f_Creation_thread_cadx()
        '' création du thread 
        Try
            _Thread_cadx = New Thread(AddressOf f_thread_cadx)
            _Thread_cadx.Start()
        Catch ex As Exception
            Console_Ecrire_Warning("Internal Error - Creation_thread_Cadx")
            _oService.Journal_Evt_Service_Ecrire_Erreur("Internal Error - Creation_thread_Cadx")
        End Try
    End Sub

    ''' <summary>Arrêt du Thread d'acquisition de la licence</summary>
    Private Sub f_Destruction_thread_CadX()
        ''destruction de force 
        Try
            ' If CadX never connected, the abort ends the attempt. An exception from Abort itself
            ' is ignored.
            _Thread_cadx.Abort()
        Catch
        End Try
        Thread.Sleep(1000)
        _Thread_cadx = Nothing
    End Sub


    '''<summary> Thread d'acquisition de la licence : 
    ''' Connexion à l'interface ElnoviaCad CadX)
    ''' Vérification de la licence
    ''' Lancement du watchdog et du renouvellement auto de la licence
    ''' </summary>
    Private Sub f_thread_cadx()
        Dim ls_message As String

        ' lecture du fichier Config.xml dans le répertoire courant 
        If Not _oBag.CadX.Charger_Dataset_Config() Then
            '' Erreur chargement du fichier de config
            '' arret du service
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur fichier config : %1", _oBag.CadX.Message)
            _oService.Journal_Evt_Service_Ecrire_Erreur(_ct_Msg_TreadCadX & ls_message)
        End If

        '' connexion à ELNOVIA CAD
        ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Début de %1 tentatives de connexion toutes les %2 secondes à l'interface ElnoviaCAD CAD-X...", _oGlobalSettings.CadX_Nb_Essais_Reponse_OK, _oGlobalSettings.CadX_Temps_Attente_Entre_Essais)
        Console_Ecrire_Info_Journal(_ct_Msg_TreadCadX & ls_message)
        ' connexion à elnovia cad
        '' message dans solo (1 seule fois)
        ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Tentative de connexion à l'interface ElnoviaCAD CAD-X en cours...")
        ' Shown only in the monitor window, not in the log file.
        Console_Ecrire_Info_Fenetre(_ct_Msg_TreadCadX & ls_message)
        '' premier essai
        If _oBag.CadX.Connecter_Serveur_Elnovia() Then
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion à l'interface ElnoviaCAD CAD-X réussie")
            '' message dans solo et le journal (1 seule fois)
            Console_Ecrire_Info(_ct_Msg_TreadCadX & ls_message)
            ' version Elnovia
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Version") & " ElnoviaCAD : " & _oBag.CadX.Version_Elnovia
            Console_Ecrire_Info_Journal(_ct_Msg_TreadCadX & ls_message)
        Else
            '' erreur
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur %1 : %2", CInt(_oBag.CadX.Code_Erreur), _oBag.CadX.Message)
            '' message dans le journal des évènements sous windows+ dans journal des traitements 
            _oService.Journal_Evt_Service_Ecrire_Erreur(_ct_Msg_TreadCadX & ls_message)
            ' Logged to the log file as well as the event log, so the failure can be read from
            ' either place.
            Console_Ecrire_Info_Journal(_ct_Msg_TreadCadX & ls_message)
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "ECHEC de connexion à l'interface ElnoviaCAD CAD-X")
            _oService.Journal_Evt_Service_Ecrire_Erreur(_ct_Msg_TreadCadX & ls_message)
            '' message dans la fenetre solo
            Console_Ecrire_Warning(_ct_Msg_TreadCadX & ls_message)
        End If
    End Sub
#End Region

#Region " Echange d'informations avec les clients "
    '''<summary>appel la fonction de lecture de la demande transmise par le client</summary>
    '''<returns>Etat de connexion</returns>
    Private Function f_Lire_Demande_Client(ByRef p_demande_Client As String) As Boolean
        Dim lb_resultat As Boolean = False
        Try
            ' p_demande_Client is filled ByRef. False is treated by the caller as a client
            ' disconnect.
            lb_resultat = _oServeurTCP.Lire_Demande_Client(p_demande_Client)
        Catch ex As Exception
            Console_Ecrire_Erreur("Internal Error - Lire_Demande_Client : " & p_demande_Client & "</> " & ex.Message)
        End Try
        ' Any error text left by the TCP server is logged even when the read succeeded.
        If _oServeurTCP.Message_Erreur.Length > 0 Then
            Console_Ecrire_Info_Journal(_oServeurTCP.Message_Erreur)
        End If
        Return lb_resultat
    End Function

    '''<summary>Traitement de la demande du client</summary>
    Private Function f_Traitement_Demande_Client(ByRef p_Dialogue As claDialogue) As Boolean
        Dim loProtocoleServeurElnovia As claProtocoleServeurElnovia

        ' Each request gets a fresh protocol instance, unlike the deferred thread, which reuses
        ' one.
        loProtocoleServeurElnovia = New claProtocoleServeurElnovia(_oBag, Me)
        Try
            ' An empty request returns False, which makes the caller close the connection.
            If p_Dialogue.Demande_Client.Length = 0 Then Return False
            '' lancer le traitement de la demande client
            Try
                ' An exception here is only logged and the function still returns True. The
                ' connection stays open and whatever Reponse_Serveur holds at that point is sent.
                loProtocoleServeurElnovia.Format_Reponse_Serveur(p_Dialogue)
            Catch ex As Exception
                Console_Ecrire_Erreur("Internal Error - Format_Reponse_Serveur : " + ex.Message)
                ' ne pas refermer le port en cas d'erreur de traitement
            End Try
            ' afficher le message dans solo
            If p_Dialogue.Message_Console.Length > 0 Then
                f_Console_Ecrire_Fenetre(p_Dialogue.Message_Console, p_Dialogue.Niveau_Message)
            End If
        Catch ex As Exception
            Console_Ecrire_Erreur("Internal Error - Traitement_Demande_Client (" + ex.Message + ")")
            ' afficher le message dans solo
            If p_Dialogue.Message_Console.Length > 0 Then
                f_Console_Ecrire_Fenetre(p_Dialogue.Message_Console, p_Dialogue.Niveau_Message)
            End If
            loProtocoleServeurElnovia = Nothing
            Return False
        End Try
        loProtocoleServeurElnovia = Nothing
        Return True
    End Function

    '''<summary> Retour du serveur Elnovia vers le client</summary>
    Private Function f_Envoi_Reponse_Serveur(ByRef p_Dialogue As claDialogue) As Boolean
        '' Simulation d'erreur : ne pas répondre, pour faire planter le client
        If claGlobalInfo.ModeSimulationErreur AndAlso p_Dialogue.Code_Demande = "020" Then
            Console_Ecrire_Erreur("TEST de Simulation d'erreur : blocage 2 minutes")
            Thread.Sleep(2 * 60 * 1000)
            Return False
        End If
        ''  reponse normale
        Try
            ' Only an exception counts as failure. Nothing else is checked on the send.
            _oServeurTCP.Envoi_Reponse_Serveur(p_Dialogue.Reponse_Serveur)
        Catch ex As Exception
            Console_Ecrire_Erreur("Internal Error - Envoi_Reponse_Serveur")
            Return False
        End Try
        Return True
    End Function
#End Region

#Region " Gestion du port d'écoute "
    '''  <summary>Ouvrir le serveur sur le port d'écoute</summary>
    ''' <returns>True si OK, False si KO</returns>
    Private Function f_Listener_Start() As Boolean
        Dim ls_message As String
        Try
            _oServeurTCP.Start_listener()
            ' Set only after Start_listener has returned without an exception. It is the flag both
            ' listening loops test.
            _Serveur_Ouvert = True
            _Numero_Port = CInt(_oServeurTCP.Numero_Port)
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Serveur ouvert - port : %1", _Numero_Port)
            Console_Ecrire_Info(ls_message)
            ' Printed as Major.Minor, then the Revision resource, then Build. For example 2.1,
            ' resource "7" and build 3 print as 2.1.7.3.
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Version Service VAS : %1.%2.%3.%4", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Resources.Revision, My.Application.Info.Version.Build)
            Console_Ecrire_Info_Journal(ls_message)
            Return True
        Catch ex As Exception
            _Serveur_Ouvert = False
            ' The port is recorded on failure too, so the error message can name it.
            _Numero_Port = CInt(_oServeurTCP.Numero_Port)
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "ERREUR à l'ouverture du serveur - port : %1", _Numero_Port)
            Console_Ecrire_Erreur(ls_message)
            _oBag.Journal_AjouterInfo(ex.Message)
            ls_message = _oLocal.GetText(Asy.IdRes, "_#0000", "Serveur fermé")
            _oService.Journal_Evt_Service_Ecrire_Warning(ls_message)
            Console_Ecrire_Warning(ls_message)
            Return False
        End Try
    End Function

    '''<summary>Attente demande de connexion  du client</summary>
    '''<returns> True si OK, False si KO</returns>
    Private Function f_Listener_Attente_Demande_Client() As Boolean
        '' effacer la codepage avant chaque reception
        Set_CodePage(String.Empty)
        Try
            _oServeurTCP.Attente_Demande_Client()
            ' Error text from the TCP server alone does not fail the accept. Only an exception
            ' returns False.
            If _oServeurTCP.Message_Erreur.Length > 0 Then Console_Ecrire_Info_Journal(_oServeurTCP.Message_Erreur)
            Return True
        Catch ex As Exception
            If _oServeurTCP.Message_Erreur.Length > 0 Then Console_Ecrire_Info_Journal(_oServeurTCP.Message_Erreur)
            Console_Ecrire_Erreur("Internal Error - Listener_Attente_Demande_Client : " & ex.Message)
            Return False
        End Try
    End Function

    '''<summary>Arrêt de la connexion</summary>
    Private Sub f_Listener_Stop()
        Try
            ' If the listener cannot be stopped, the whole service is stopped.
            _oServeurTCP.Stop_listener()
        Catch
            Console_Ecrire_Erreur("Internal Error - Listener_Stop")
            _oService.Stop()
        End Try
        ' Cleared even after a failed stop, which ends both listening loops.
        _Serveur_Ouvert = False
    End Sub
#End Region

#Region " Gestion de la Console Windows + Gestion des traces"
    '''<summary>Console_Ecrire_Trace: Affiche le message dans le journal si le mode Trace est actif </summary>
    Public Sub Console_Ecrire_Trace(ByVal p_Message_Console As String)
        ''message dans le fichier journal si mode trace
        If claGlobalInfo.ModeTrace Then _oBag.Journal_AjouterInfo(p_Message_Console)
    End Sub

    '''<summary>Console_Ecrire_Trace_Non : Affiche le message seulement si le mode Trace n'est pas actif </summary>
    ''' <remarks>Utile seulement quand on n'a pas la une information buffer des messages en mode trace.</remarks>
    Public Sub Console_Ecrire_NON_Trace(ByVal p_Message_Console As String)
        ''message dans le fichier journal SI MODE TRACE inactif
        If Not claGlobalInfo.ModeTrace Then _oBag.Journal_AjouterInfo(p_Message_Console)
    End Sub

    '''<summary>Console_Ecrire_Trace: Affiche le message dans le journal si le mode Trace est actif </summary>
    Public Sub Console_Ecrire_Verbeux(ByVal p_Message_Console As String)
        ''message dans le fichier journal si mode trace
        If claGlobalInfo.ModeTrace Then
            ' In trace mode the text goes to the log file and also to the monitor window at level
            ' "I".
            _oBag.Journal_AjouterInfo(p_Message_Console)
            '' Affichage dans la console windows+ 
            f_Console_Ecrire_Fenetre(p_Message_Console, "I")
        End If
    End Sub

    '''<summary>Console_Ecrire_Info: affiche un message en info </summary>
    Public Sub Console_Ecrire_Info(ByVal p_Message_Console As String)
        ''message dans le fichier journal
        _oBag.Journal_AjouterInfo(p_Message_Console)
        '' Affichage dans la console windows+ 
        f_Console_Ecrire_Fenetre(p_Message_Console, "I")
    End Sub

    '''<summary>Console_Ecrire_Info_Journal: affiche un message en info uniquement dans le journal </summary>
    Public Sub Console_Ecrire_Info_Journal(ByVal p_Message_Console As String)
        ''message dans le fichier journal
        _oBag.Journal_AjouterInfo(p_Message_Console)

    End Sub

    '''<summary>Console_Ecrire_Info_fenetre: affiche un message en info uniquement dans fenetre du service (sans le journal) f(monitoring) </summary>
    Public Sub Console_Ecrire_Info_Fenetre(ByVal p_Message_Console As String)
        ' Affichage dans la console windows+ 
        f_Console_Ecrire_Fenetre(p_Message_Console, "I")
    End Sub

    '''<summary>Console_Ecrire_Warning: affiche un message Important </summary>
    Public Sub Console_Ecrire_Warning(ByVal p_Message_Console As String)
        ''message dans le fichier journal
        _oBag.Journal_AjouterWarning(p_Message_Console)
        '' Affichage dans la console windows+ 
        f_Console_Ecrire_Fenetre(p_Message_Console, "!")
    End Sub

    '''<summary>Console_Ecrire_Erreur: affiche un message d'erreur </summary>
    Public Sub Console_Ecrire_Erreur(ByVal p_Message_Console As String)
        ''message dans le fichier journal
        _oBag.Journal_AjouterWarning(p_Message_Console)
        '' Affichage dans la console windows+ 
        f_Console_Ecrire_Fenetre(p_Message_Console, "ERROR_")
    End Sub

    '''<summary> Ecriture d'un message dans la console windows+; message limité à 100 par la file de messages</summary>
    ''' <remarks>si le mode monitor est actif, le message est transmis au monitor</remarks>
    Private Sub f_Console_Ecrire_Fenetre(ByVal p_Message_Console As String, ByVal p_Niveau_Message As String)
        '' heure de debut de traitement
        Dim ldt_heure_traitement As DateTime = Now
        '' convertir le message d'ASCII en ANSI
        p_Message_Console = _oBag.f_ASCII_To_ANSI(p_Message_Console)
        SyncLock _File_Messages.SyncRoot
            '' gérer la file de messages
            If _File_Messages.Count >= claGlobalInfo.MAX_MESSAGES Then _File_Messages.Dequeue() '' supprimer le premier element si la file a 100 elements 
            '' ajout à la console de l'information
            _File_Messages.Enqueue(p_Niveau_Message & ldt_heure_traitement.ToShortDateString & " " & ldt_heure_traitement.ToShortTimeString & ">" & p_Message_Console)
        End SyncLock
    End Sub
#End Region

End Class
