' Runs a tray console that watches and drives a Windows service: it finds the service by display
' name with ServiceController, starts or stops it, and polls it over a TCP client for a status
' string, a buffer of server messages and, when the connections window is open, one record per
' licence. Formulaire_Rafraichir is the hub. Service_Check sets the installed, running and pending
' flags and the buttons; then either Service_Interroger_Serveur_VAS fills _Chaine_Messages and the
' trace flag, or the Windows Application event log is read, and the list view is redrawn. The
' controller opened by Service_Check is released with Service_Close_Controller after each use, and
' _Flag_Interro_en_cours keeps TCP queries from overlapping. Closing the window only hides it to
' the tray, unless the popup Quit item, a Windows shutdown or a refused initialisation lets the
' close through.
Imports CalreVo.Kernel


Public Class frmMain

#Region "DECLARATIONS"

    '----------------------------------------------------------
    ' BAG PROGRAMME
    '----------------------------------------------------------
    Private _oBag As claBag
    ''' <summary>
    ''' _oLocal is the same localisation object as _oBag.Local, taken once in
    ''' Formulaire_Initialiser. Every label, menu and message text in the form is looked up through
    ''' it with a French default text, so it must be set before Formulaire_Localiser or any status
    ''' method runs.
    ''' </summary>
    Private _oLocal As CalreVo.Kernel.ClaLocalisation

    '----------------------------------------------------------
    ' Proprietes VAS
    '----------------------------------------------------------
    Private _oWinMain As claWinMain                  ' Tous les DataSets sont instancies

    '----------------------------------------------------------
    ' Framework de la fenetre principale
    '----------------------------------------------------------
    Private _frmConnexions As frmConnexions          ' Fenetre affichant la liste des connexion-clients

    '----------------------------------------------------------
    ' Client TCP
    '----------------------------------------------------------
    Private _oClientTCP As CalreVo.Kernel.ClaTcpClient

    '----------------------------------------------------------
    ' Controlleur de service
    '----------------------------------------------------------
    Private _oServiceController As System.ServiceProcess.ServiceController

    '----------------------------------------------------------
    ' Chaine de statut du service
    '----------------------------------------------------------
    Private _Flag_Service_Installe As Boolean = False
    ''' <summary>
    ''' _Flag_Service_Running is True for both the Running and the Paused status. It decides whether
    ''' the server is queried, whether the connections commands are enabled and which port text the
    ''' status bar shows.
    ''' </summary>
    Private _Flag_Service_Running As Boolean = False
    ''' <summary>
    ''' _Flag_Service_Pending covers StartPending, StopPending and every other transitional status,
    ''' and it is what the start and stop polling loops wait on.
    ''' </summary>
    Private _Flag_Service_Pending As Boolean = False

    '----------------------------------------------------------
    ' Flag du mode d'interrogation du journal --> 
    '       TRUE = evenements systemes du service VAS
    '       FALSE = messages serveur
    '----------------------------------------------------------
    Private _Flag_Voir_Evenements_Service As Boolean = False

    '----------------------------------------------------------
    ' Flag determinant si une tache d'interro est en cours ou non
    '----------------------------------------------------------
    Private _Flag_Interro_en_cours As Boolean = False

    '----------------------------------------------------------
    ' Flag determinant si le service est en mode trace ou non
    '----------------------------------------------------------
    Private _Flag_Mode_Trace As Boolean = False

    '----------------------------------------------------------
    ' Chaine d'informations de la grille
    '----------------------------------------------------------
    Private _Text_Today As String
    ''' <summary>
    ''' These words and _Text_Today are used by Console_Decompacter_Message. They are recomputed
    ''' before each redraw of the server messages, so a console left open past midnight still labels
    ''' today and yesterday from the current date.
    ''' </summary>
    Private _Text_Yesterday As String
    Private _Text_Connecte As String
    Private _Text_Deconnecte As String

    '----------------------------------------------------------
    ' Chaine d'informations de l'interro globale
    '----------------------------------------------------------
    Private _Chaine_Infos As String = ""

    '----------------------------------------------------------
    ' Chaine d'informations de connexions
    '----------------------------------------------------------
    Private _Chaine_Connexion As String = ""

    '----------------------------------------------------------
    ' Chaine d'information des messages
    '----------------------------------------------------------
    Private _Chaine_Messages As String = ""
    ''' <summary>
    ''' Holds the last message string drawn in the list. Console_Voir_Messages_Serveur skips the
    ''' redraw when the new string is identical. The field is emptied whenever the list is cleared
    ''' or filled from the event log, so the next server string is always drawn.
    ''' </summary>
    Private _Derniere_chaine_messages As String = ""

    ' Flags popups
    '----------------------------------------------------------
    Private _pop_Quitter_clic As Boolean = False
    ''' <summary>
    ''' Set by the Fermer menu and reset by FormClosing. FormClosing only lets the close through for
    ''' _pop_Quitter_clic, so the menu hides the window to the tray while the popup item ends the
    ''' program.
    ''' </summary>
    Private _mnu_Quitter_clic As Boolean = False

    ' Flite arret immediat force dev
    '----------------------------------------------------------
    Private _Arret_Immediat As Boolean = False

#End Region

#Region "INITIALISATION"

    ''' <summary>
    ''' Builds the designer controls, creates the system-window helper and routes unhandled
    ''' UI-thread exceptions to its OnApplicationError before anything else runs, then hands over to
    ''' Formulaire_Initialiser. _oWinMain has to exist first because initialisation calls its
    ''' Initialiser_Application and reads Argument_Background.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()


        '----------------------------------------------------------
        ' Instancier la fenetre systeme
        '----------------------------------------------------------
        _oWinMain = New claWinMain
        AddHandler Application.ThreadException, AddressOf _oWinMain.OnApplicationError

        ' Initialiser le formulaire
        '----------------------------------------------------------
        Formulaire_Initialiser()

    End Sub

    ''' <summary>
    ''' Sets up the working objects in a fixed order: the bag and its localisation, the TCP client,
    ''' the global settings, then the client's host and port, which read those settings, so Load
    ''' must come before the port is copied. The client always targets the local machine name. The
    ''' texts, columns and first refresh are done only after the application helper accepts the bag.
    ''' </summary>
    Public Sub Formulaire_Initialiser()


        ' Instanciation de l'environnement de travail
        '----------------------------------------------------------
        _oBag = New claBag
        _oLocal = _oBag.Local

        ' Creation d'un client tcp
        '----------------------------------------------------------
        _oClientTCP = New ClaTcpClient()


        ' Charger les donnees globales
        '-----------------------------
        _oBag.GlobalSettings.Load()


        ' Configurer le client tcp
        '-------------------------
        _oClientTCP.Nom_serveur = System.Environment.MachineName
        ' The port is copied once here; Service_Demarrer copies it again from the settings after
        ' each start request.
        _oClientTCP.Numero_Port = _oBag.GlobalSettings.Elnovia_Listening_port


        ' Intialiser l'application system
        '--------------------------------
        If (Not _oWinMain.Initialiser_Application(_oBag)) Then
            ' A refused initialisation ends the process at once. The flag is raised first so that
            ' FormClosing, if it runs, lets the exit through instead of turning it into a
            ' hide-to-tray.
            _Arret_Immediat = True
            End
        End If


        ' Localiser le formulaire
        '-----------------------
        Formulaire_Localiser()


        ' Afficher le formulaire
        '----------------------
        Formulaire_Configurer()


        ' Afficher ou non le formulaire au demarrage de la console
        '----------------------
        If (_oWinMain.Argument_Background) Then
            ' In background mode the form is shown as a taskbar-less tool window and then
            ' minimised. The minimise fires frmMain_SizeChanged, which hides it, so only the tray
            ' icon remains. In normal mode the form keeps a fixed dialog border and a taskbar
            ' button.
            Me.Show()
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            Me.ShowInTaskbar = False
            Me.WindowState = Windows.Forms.FormWindowState.Minimized
        Else
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            Me.ShowInTaskbar = True
            Me.WindowState = Windows.Forms.FormWindowState.Normal
        End If

    End Sub

    ''' <summary>
    ''' Sets the text of every menu, popup item, button and radio button through the localisation
    ''' object, each with a French default. Texts that depend on state, such as the verbose button,
    ''' are set later by Formulaire_Agencer.
    ''' </summary>
    Private Sub Formulaire_Localiser()

        '---------------
        ' Menu principal
        '---------------
        mnut_Fichier.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Fichier")
        mnu_Messages.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Afficher les messages du serveur")
        mnu_Evenements.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Afficher les évenements du service")
        mnu_Connexions.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Etat des connexions") & "..."
        mnu_Indexer.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Lancer le programme d'indexation")
        mnu_AfficherJournalActivite.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Voir le journal d'activité") & "..."
        mnu_ModeVerbeux.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Mode verbeux")

        mnu_Configuration.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Configurer") & "..."
        mnu_Quitter.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Fermer")
        mnu_Doc_VAS_Admin.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Voir la documentation administrateur") & " Volume Elnovia Server..."
        mnu_Doc_VAS_User.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Voir la documentation utilisateur") & " Volume Elnovia Server..."
        mnu_APropos.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "A propos de %1...", "Volume Elnovia Server Monitor")

        '---------------
        ' Menu popups
        '---------------
        ts_pop_Console.Text = "Volume Elnovia Server Monitor"
        ts_pop_Config.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Configurer %1...", "Volume Elnovia Server")
        ts_pop_Apropos.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "A propos de %1...", "Volume Elnovia Server Monitor")
        ts_pop_Quitter.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Quitter %1", "Volume Elnovia Server Monitor")

        '---------------
        ' Boutons
        '---------------
        btn_Start.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Démarrer le service")
        btn_Stop.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Arrêter le service")
        btn_Rafraichir.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Rafraîchir")
        btn_Connexions.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Etat des connexions") & "..."
        btn_Journal.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Ouvrir journal complet")
        rad_Messages.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Messages du serveur")
        rad_Evenements.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Evenements du service")

        ' Tooltip
        '---------------
        NotifyIcon.Text = "Volume Elnovia Server Monitor"

    End Sub

    ''' <summary>
    ''' Prepares the window for its first display: the title, the hidden maintenance menu, the
    ''' single list column, the server-message mode and then a first refresh. Formulaire_Agencer has
    ''' to come after that refresh, because the trace flag it displays is only learned from the
    ''' server during the refresh.
    ''' </summary>
    Public Sub Formulaire_Configurer()


        ' Configurer le Tooltip sur system tray icon
        '-------------------------------------------
        Formulaire_Mettre_A_Jour_Titre()


        ' Cacher menus maintenance
        '-------------------------
        mnut_Maint.Visible = False


        ' Creer les colonnes de la grille
        '--------------------------------
        Console_Creer_colonnes_grille()


        ' Choisir le mode d'interrogation
        '--------------------------------
        _Flag_Voir_Evenements_Service = False
        ' Setting Checked in code does not raise the Click event that rad_Messages_Click handles,
        ' so the mode flag is set explicitly just above.
        rad_Messages.Checked = True


        ' Rafraichir le formulaire
        '-------------------------
        Formulaire_Rafraichir()


        ' Agencer le formulaire
        '----------------------
        Formulaire_Agencer()


        ' Focus
        '-------
        If btn_Start.Enabled Then
            ' Focus goes to whichever of Start or Stop Service_Check left enabled. When both are
            ' disabled, Focus on the Stop button returns False and nothing changes.
            btn_Start.Focus()
        Else
            btn_Stop.Focus()
        End If


    End Sub

    ''' <summary>
    ''' Brings the state-dependent parts of the window into line with _Flag_Mode_Trace: the verbose
    ''' marker in the status bar, the verbose button, whose text names the action it will perform,
    ''' and the menu check mark. Call it after any refresh that may have changed the flag.
    ''' </summary>
    Private Sub Formulaire_Agencer()


        ' Affichage de la barre de status
        '-------------------------------
        Formulaire_Mettre_A_Jour_Infos_Barre_Status()


        ' Interrupteur du mode verbeux
        '-------------------------------
        If _Flag_Mode_Trace Then
            btn_Verbeux.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Désactiver mode verbeux")
            mnu_ModeVerbeux.Checked = True
        Else
            btn_Verbeux.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Activer mode verbeux")
            mnu_ModeVerbeux.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the service status and the list for the current view. In event-log mode the
    ''' service is still checked, so the buttons and label stay current, but no TCP query is made.
    ''' In server mode the server is queried only while the service runs or is paused; otherwise
    ''' _Chaine_Messages is emptied and the list is cleared. The controller opened by Service_Check
    ''' is closed in both branches before the list is drawn.
    ''' </summary>
    Public Sub Formulaire_Rafraichir()


        ' Rafraichir la console console
        '------------------------------
        Try

            ' Any exception in the refresh or the drawing is swallowed by the empty Catch. The
            ' connections commands below are still set from whatever flags Service_Check left.
            If _Flag_Voir_Evenements_Service Then


                ' Check service et interroge local sans agir sur la barre de status
                '------------------------------------------------------------------
                Service_Check()
                Service_Close_Controller()


                ' Message = systeme
                '------------------
                Console_Voir_Evenements_Service()

            Else

                ' Check service et interroge serveur si necessaire
                '--------------------------------------------------
                If Service_Check() Then
                    ' Example: with the service Running, Service_Check returns True and the query
                    ' session runs. With it StartPending, the False return clears the messages,
                    ' and the list stays empty until a later refresh finds the service running.
                    Service_Interroger_Serveur_VAS()
                Else
                    _Chaine_Messages = ""
                End If
                Service_Close_Controller()

                ' Message = serveur
                '------------------
                Console_Voir_Messages_Serveur()

            End If

        Catch
        End Try

        ' Afficher les menus / commandes specifiques aux
        ' processus de connexion / messages
        '----------------------------------------------------

        If _Flag_Service_Running Then

            ' Paused counts as running here too, so the connections window is offered for a paused
            ' service.
            mnu_Connexions.Enabled = True
            btn_Connexions.Enabled = True

        Else

            mnu_Connexions.Enabled = False
            btn_Connexions.Enabled = False

        End If

    End Sub

#End Region

#Region "ACTIONS"

    ''' <summary>
    ''' Decides whether the window really closes. The close goes through for a forced stop, a
    ''' Windows shutdown or the tray popup's Quit item. Every other close, including the title bar
    ''' button and the Fermer menu, is cancelled and the window is minimised, which makes
    ''' frmMain_SizeChanged hide it. Both quit flags are cleared afterwards, so the next close
    ''' starts again from the hide-to-tray default.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Intercepter la fermeture
        '--------------------------
        If _Arret_Immediat Then
            Exit Sub
        End If

        If e.CloseReason = CloseReason.WindowsShutDown Then
            Exit Sub
        End If

        If _pop_Quitter_clic Then
            Exit Sub
        End If

        ' Minimiser au tray
        '-----------------
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.ShowInTaskbar = False
        Me.WindowState = Windows.Forms.FormWindowState.Minimized

        ' Annuler la fermeture
        '----------------------
        e.Cancel = True

        ' Reinitialiser flag de clic fermer
        '---------------------------
        _mnu_Quitter_clic = False
        _pop_Quitter_clic = False

    End Sub

    ''' <summary>
    ''' Asks the server to switch verbose mode, then refreshes so the new state is read back from
    ''' the server, and redraws the verbose controls from it. The local flag is never flipped
    ''' directly, so the window shows only what the server reports. When the service is not running
    ''' the connection fails and the flag keeps its old value.
    ''' </summary>
    Private Sub Action_Basculer_Mode_Trace()


        ' Basculer le mode trace
        '-----------------------
        Service_Basculer_Mode_Trace()


        ' Rafraichir le formulaire
        '--------------------------
        Formulaire_Rafraichir()


        ' Agencer le formulaire
        '----------------------
        Formulaire_Agencer()
    End Sub

    ''' <summary>
    ''' Opens the shared activity log in Notepad without waiting for it to close. The folder part is
    ''' created when it is missing, so only an absent file leads to the information box.
    ''' </summary>
    Private Sub Action_Afficher_Journal_Activite()


        ' Reconstituer le nom du journal
        '------------------------------
        Dim Chemin As String
        Dim Titre As String

        ' Log path:
        ' <CommonApplicationData>\<CompanyName>\<ProductName>\Volume_Elnovia_Server_log.txt, built
        ' from the assembly information.
        Chemin = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.CompanyName)
        Chemin = System.IO.Path.Combine(Chemin, My.Application.Info.ProductName)

        ' Dir with the Directory attribute returns an empty string when the folder does not exist.
        If Dir(Chemin, FileAttribute.Directory) = "" Then
            MkDir(Chemin)
        End If

        Chemin = System.IO.Path.Combine(Chemin, "Volume_Elnovia_Server_log.txt")


        ' Si le fichier n'existe pas, afficher la popup
        '----------------------------------------
        If Not My.Computer.FileSystem.FileExists(Chemin) Then
            Titre = _oLocal.GetText(Asy.IdRes, "_#0000", "Journal d'activité")
            MsgBox(_oLocal.GetText(Asy.IdRes, "_#0000", "Le journal d'activité n'a pas encore été créé."), MsgBoxStyle.Information, Titre)
            Exit Sub
        End If


        ' Afficher le fichier log
        '------------------------
        Shell("notepad.exe " & Chemin, AppWinStyle.NormalFocus, False, -1)

    End Sub

    ''' <summary>
    ''' Shows the modal About box. The licence manager object is filled only with zeroed licence
    ''' fields, plus the product name and version text the box displays.
    ''' </summary>
    Private Sub Action_Afficher_Apropos()

        Dim oLicence As CalreVo.Kernel.claLicenceManager

        '--------------------
        ' Charger la Licence
        '--------------------
        oLicence = New CalreVo.Kernel.claLicenceManager

        With oLicence
            .LIC_IL = 0
            .LIC_VL = 0
            .LIC_CLV = "0000"
            .LIC_NbParties = 0
            .LIC_AvecCRCE = False
            .Nom_Produit = "Volume Elnovia Server"
            .Nom_Version = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Resources.Revision & "." & My.Application.Info.Version.Build
            .LIC_CEV = "0000"
            .Texte_Application = "Volume Elnovia Server Monitor"
        End With

        '--------------------
        ' Afficher le fenêtre
        '--------------------
        Dim Frm As New CalreVo.Kernel.frmAPropos(oLicence, False)

        With Frm
            .Texte_Copyright = "2009-" & Today.Year.ToString
            .DicUrl.Add(oLicence.Nom_Produit, "www.vendor.example")
            .Logo = My.Resources.vasm64
            .IconPng = My.Resources.vasm64
        End With

        Frm.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        Frm.Dispose()

    End Sub

    ''' <summary>
    ''' The Revision part comes from a resource string, not from the assembly version, in both the
    ''' title and the About box.
    ''' </summary>
    Private Sub Formulaire_Mettre_A_Jour_Titre()


        ' The title has no Build part; for example "Volume Elnovia Server Monitor 3.2.7".
        Me.Text = "Volume Elnovia Server Monitor " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Resources.Revision

    End Sub

    ''' <summary>
    ''' Touches two status bar panels only: panel 1 is emptied, and panel 3 shows the bracketed
    ''' verbose marker in trace mode only. Panel 0, the port text, is set by Service_Check.
    ''' </summary>
    Public Sub Formulaire_Mettre_A_Jour_Infos_Barre_Status()

        ' Vider l'etiquette upload
        '----------------------
        Me.bar_Status_pan_1.Text = ""

        ' Ajouter l'indicateur de mode verbeux
        '-------------------------------------
        If _Flag_Mode_Trace Then
            Me.bar_Status_pan_3.Text = "[ " & _oLocal.GetText(Asy.IdRes, "_#0000", "VERBEUX") & " ]"
        Else
            Me.bar_Status_pan_3.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Ctrl+F10 leads to the same verbose toggle as the button and the menu item, with the same
    ''' server round trip and refresh.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Mode Control + F10 <--> Ajout de la fenetre de statut
        '-------------------------------------------------------
        If (e.Control) AndAlso (e.KeyCode = Windows.Forms.Keys.F10) Then


            ' Affichage du mode trace
            ' -----------------------
            Action_Basculer_Mode_Trace()

        End If

    End Sub


    ''' <summary>
    ''' Hides the form whenever it is minimised, so a minimised console exists only as the tray
    ''' icon. The tray icon double-click and the popup console item bring it back.
    ''' </summary>
    Private Sub frmMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        If Me.WindowState = Windows.Forms.FormWindowState.Minimized Then
            Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' Opens a new, modeless configuration window on the shared bag each time it is called, in
    ''' modification mode. Erreur_Demarrage is True only when Service_Demarrer finds no usable
    ''' configuration folder. The start attempt is abandoned in that case, not resumed when the
    ''' window closes.
    ''' </summary>
    Public Sub Action_Configurer(ByVal Erreur_Demarrage As Boolean)

        ' Ouvrir une fenetre de configuration
        '------------------------------------
        Dim frmConfig As New frmConfig(_oBag)


        ' Afficher le formulaire en mode modification
        '--------------------------------------------
        frmConfig.Formulaire_Configurer(eModeSaisie.Modification, Erreur_Demarrage)

        ' Afficher
        '------------------------------------
        frmConfig.Show()


    End Sub

    ''' <summary>
    ''' Keeps at most one connections window. An existing one is restored and shown; if that throws,
    ''' for instance because the window was closed and disposed, the reference is dropped and a new
    ''' window is built. Only a newly built window triggers an immediate query, which fills it
    ''' through Afficher_Infos, Ajouter_Connexion and Afficher_Connexions. An existing window is
    ''' updated by the next refresh.
    ''' </summary>
    Private Sub Action_Afficher_connexions()

        ' Le formulaire connexion est-il ouvert
        '-------------------------------------
        If Not _frmConnexions Is Nothing Then
            Try
                With _frmConnexions
                    .WindowState = FormWindowState.Normal
                    .Show()
                End With
            Catch
                _frmConnexions = Nothing
            End Try
        End If


        ' Instancier et ouvrir si necessaire
        '-----------------------------------
        If _frmConnexions Is Nothing Then
            _frmConnexions = New frmConnexions(_oBag)
            _frmConnexions.Show()
            Service_Interroger_Serveur_VAS()
        End If

    End Sub

    ''' <summary>
    ''' Starts the indexing program from the application folder, hidden and without waiting, so the
    ''' console stays usable while it runs.
    ''' </summary>
    Private Sub Action_Indexer()


        ' Ouvrir le programme Vol Indexer
        '--------------------------------
        Shell(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "volume_elnovia_indexer.exe"), AppWinStyle.Hide, False, -1)

    End Sub

    ''' <summary>
    ''' Opens a documentation file with the program Windows associates with it. The path is the
    ''' startup folder, p_Fichier, the localisation language and p_Extension. For example
    ''' "doc\VAS_User_", a language of "de" and ".pdf" give "&lt;startup&gt;\doc\VAS_User_de.pdf".
    ''' If that file is missing, the "fr" file is tried; only when both are missing is a warning
    ''' shown, naming the French path. A failure to start the viewer is ignored.
    ''' </summary>
    Private Sub Action_Ouvrir_Doc(ByVal p_Fichier As String, ByVal p_Extension As String)

        Dim Chemin As String


        ' Composer le chemin par defaut
        '------------------------------
        Chemin = Application.StartupPath & "\" & p_Fichier & _oLocal.Language & p_Extension


        ' Verifier l'existence du fichier
        '--------------------------------
        If My.Computer.FileSystem.FileExists(Chemin) Then


            ' Executer le programme par defaut associe
            '-----------------------------------------
            Try
                Diagnostics.Process.Start(Chemin)
            Catch
            End Try

        Else

            ' Recupere le chemin de la version fr
            ' Afin de voir les maquettes ecrans
            ' avant traduction
            '------------------------------------
            Chemin = Application.StartupPath & "\" & p_Fichier & "fr" & p_Extension
            If My.Computer.FileSystem.FileExists(Chemin) Then


                ' Executer le programme par defaut associe
                '-------------------------------------------
                Try
                    Diagnostics.Process.Start(Chemin)
                Catch
                End Try

            Else

                MsgBox(_oLocal.GetText(Asy.IdRes, "_#0000", "Le fichier de documentation '%1' n'existe pas.", Chemin), MsgBoxStyle.Exclamation, "Volume Elnovia Server Monitor")

            End If
        End If

    End Sub

#End Region

#Region "SERVICE"

    ' ####################################################################################################
    '
    '                                     SERICE
    '
    ' ####################################################################################################

    Public Function Service_Check() As Boolean

        ' Start in a stopped state, until status has been checked
        _Flag_Service_Installe = False
        ' Service_Check resets the three flags, releases any earlier controller, then looks up the
        ' service and sets the Start and Stop buttons, the status label and its colour, and the
        ' port panel from its status. It returns the running flag. The controller it keeps stays
        ' open until Service_Close_Controller, so every caller pairs the two calls.
        _Flag_Service_Running = False
        _Flag_Service_Pending = False

        ' Close old ServiceController, if there is one.
        Service_Close_Controller()

        ' Get Windows services.
        Dim services() As System.ServiceProcess.ServiceController
        Try
            ' If listing the services fails, both buttons are disabled and the exception text is
            ' stored in _Chaine_Messages.
            services = System.ServiceProcess.ServiceController.GetServices()
        Catch E As System.Exception
            lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "L'interrogation des services a échoué.")
            lbl_Statut.BackColor = Drawing.Color.Salmon
            btn_Start.Enabled = False
            btn_Stop.Enabled = False

            _Chaine_Messages = E.ToString
            Service_Check = True

            Exit Function
        End Try

        ' Try to find service name in list of Windows services.
        Dim service As System.ServiceProcess.ServiceController
        ' Matched on DisplayName, not ServiceName, and the text must be exactly
        ' "Volume_Elnovia_Server". The controller found is kept for Service_Demarrer and
        ' Service_Arreter and has to be released with Service_Close_Controller.
        For Each service In services
            If service.DisplayName = "Volume_Elnovia_Server" Then
                _Flag_Service_Installe = True
                _oServiceController = service
                Exit For
            End If
        Next

        ' If installed, check the current status.
        If _Flag_Service_Installe Then
            ' Each status maps to one button pair and one colour. Paused sets the running flag, so
            ' the port panel reads open and the server is queried, yet only Stop is enabled.
            ' StartPending and StopPending disable both buttons and set the pending flag. Any
            ' other status, such as a pause or continue in progress, is treated as pending.
            Select Case _oServiceController.Status
                Case ServiceProcess.ServiceControllerStatus.Stopped
                    btn_Start.Enabled = True
                    btn_Stop.Enabled = False
                    lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service est arrêté.")
                    lbl_Statut.BackColor = Drawing.Color.Salmon
                Case ServiceProcess.ServiceControllerStatus.Paused
                    _Flag_Service_Running = True
                    btn_Start.Enabled = False
                    btn_Stop.Enabled = True
                    lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service est en pause.")
                    lbl_Statut.BackColor = Drawing.Color.Orange
                Case ServiceProcess.ServiceControllerStatus.Running
                    _Flag_Service_Running = True
                    btn_Start.Enabled = False
                    btn_Stop.Enabled = True
                    lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service est démarré.")
                    lbl_Statut.BackColor = Drawing.Color.LightGreen
                Case ServiceProcess.ServiceControllerStatus.StartPending
                    _Flag_Service_Pending = True
                    btn_Start.Enabled = False
                    btn_Stop.Enabled = False
                    lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service est en cours de démarrage.")
                    lbl_Statut.BackColor = Drawing.Color.LightGray
                Case ServiceProcess.ServiceControllerStatus.StopPending
                    _Flag_Service_Pending = True
                    btn_Start.Enabled = False
                    btn_Stop.Enabled = False
                    lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service est en train de s'arrêter.")
                    lbl_Statut.BackColor = Drawing.Color.LightGray
                Case Else
                    _Flag_Service_Pending = True
                    btn_Start.Enabled = False
                    btn_Stop.Enabled = False
                    lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service change de statut.")
                    lbl_Statut.BackColor = Drawing.Color.LightGray
            End Select
        Else
            btn_Start.Enabled = False
            btn_Stop.Enabled = False
            lbl_Statut.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Le service n'est pas installé ou est désactivé.")
            lbl_Statut.BackColor = Drawing.Color.Salmon
        End If

        ' Afficher le statut du port TCP
        '-------------------------------
        If _Flag_Service_Running Then
            ' The port shown is the TCP client's port, which is the settings value read at
            ' start-up or after the last start request.
            bar_Status_pan_0.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Port %1 ouvert", _oClientTCP.Numero_Port)
        Else
            bar_Status_pan_0.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Port fermé")
        End If

        Return _Flag_Service_Running

    End Function

    ''' <summary>
    ''' Closes and forgets the kept controller. When no controller is held it only clears the field,
    ''' so it may be called again after a refresh has already closed it.
    ''' </summary>
    Private Sub Service_Close_Controller()
        If (Not (_oServiceController Is Nothing)) Then
            _oServiceController.Close()
        End If
        _oServiceController = Nothing
    End Sub
    ''' <summary>
    ''' Starts the service only when Service_Check found it installed and it is neither running nor
    ''' starting, so the caller must run Service_Check just before to set the flags and the
    ''' controller. A configuration folder that is unset or does not exist opens the configuration
    ''' window instead. The Start call passes one fixed argument to the service. After a successful
    ''' Start the status is polled, as traced at the loop.
    ''' </summary>
    Private Sub Service_Demarrer()

        Dim Reessai As Integer = 0
        Dim Chaine_Erreur As String
        Dim Start_Arguments() As String = New String() {"-w0"}


        ' Demarrer le service
        ' attention, verification installation et absence execution
        '----------------------------------------------------------
        If _Flag_Service_Installe Then
            If _oServiceController.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                If _oServiceController.Status <> ServiceProcess.ServiceControllerStatus.StartPending Then

                    ' The wait cursor is set and DoEvents lets it appear before the checks and the
                    ' Start call; every exit path below turns it off again.
                    Application.UseWaitCursor = True
                    Application.DoEvents()

                    ' Verifier l'existence d'un repertoire config
                    '--------------------------------------------------
                    If _oBag.GlobalSettings.Elnovia_Config_Directory.ToString.Length = 0 Then
                        Me.Action_Configurer(True)
                        Application.UseWaitCursor = False
                        Application.DoEvents()
                        Exit Sub
                    End If

                    If (Not My.Computer.FileSystem.DirectoryExists(_oBag.GlobalSettings.Elnovia_Config_Directory)) Then
                        Me.Action_Configurer(True)
                        Application.UseWaitCursor = False
                        Application.DoEvents()
                        Exit Sub
                    End If

                    ' Demarrer le service
                    '----------------------
                    Try
                        ' On failure the box asks for an administrator account and adds the system
                        ' error text and any inner message. The method then leaves without
                        ' polling, and the flags keep what Service_Check set.
                        _oServiceController.Start(Start_Arguments)
                    Catch ex As Exception

                        ' Composer le message avec affichage de l'erreur systeme
                        '-------------------------------------------------------
                        Chaine_Erreur = _oLocal.GetText(Asy.IdRes, "_#0000", "Echec du démarrage du service.")
                        Chaine_Erreur = Chaine_Erreur & vbCrLf & "(" & _oLocal.GetText(Asy.IdRes, "_#0000", "Il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur.") & ")"
                        Chaine_Erreur = Chaine_Erreur & vbCrLf & vbCrLf & _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur rencontrée") & " : " & vbCrLf & ex.Message
                        If ex.InnerException IsNot Nothing Then
                            Chaine_Erreur = Chaine_Erreur & "  " & ex.InnerException.Message
                        End If

                        ' Remonter le message serveur
                        '----------------------------
                        MsgBox(Chaine_Erreur, MsgBoxStyle.Critical, btn_Start.Text)

                        ' reinitialisation curseur
                        '-------------------------
                        Application.UseWaitCursor = False
                        Application.DoEvents()

                        ' Sortir
                        '------------------------
                        Exit Sub

                    End Try


                    ' Actualiser le port du serveur
                    '----------------------------------
                    _oClientTCP.Numero_Port = _oBag.GlobalSettings.Elnovia_Listening_port


                    ' Interroger le statut du service
                    '-----------------------------
                    Service_Check()
                    ' Reessai runs from 0 to 5, so the loop makes at most six rounds, about 18
                    ' seconds. Each Thread.Sleep blocks the UI thread for 3 seconds. Each
                    ' Formulaire_Rafraichir calls Service_Check again, which is what clears
                    ' _Flag_Service_Pending and ends the loop early. If the service is still
                    ' pending after the sixth round, the loop just stops and the label keeps
                    ' showing the pending state.
                    Application.DoEvents()

                    ' Boucler tant que le service est en pending
                    '-------------------------------------------
                    While (_Flag_Service_Pending And Reessai <= 5)

                        ' Suspendre quelques instants le thread
                        Threading.Thread.Sleep(3000)

                        ' Rafraichir la console
                        Formulaire_Rafraichir()

                        ' Incrementer le compteur
                        Reessai = Reessai + 1

                    End While


                    ' reinitialisation curseur
                    '-------------------------
                    Application.UseWaitCursor = False
                    Application.DoEvents()

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works like Service_Demarrer for stopping. It acts only on an installed service that is
    ''' neither stopped nor stopping, needs no configuration check, and polls the same way: at most
    ''' six 3-second rounds, until a refresh no longer reports a pending status.
    ''' </summary>
    Private Sub Service_Arreter()

        Dim Reessai As Integer = 0
        Dim Chaine_Erreur As String

        ' Arreter le service
        ' attention, verification installation et absence execution
        '----------------------------------------------------------
        If _Flag_Service_Installe Then
            If _oServiceController.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                If _oServiceController.Status <> ServiceProcess.ServiceControllerStatus.StopPending Then

                    Application.UseWaitCursor = True
                    Application.DoEvents()

                    ' Arreter le service
                    '----------------------
                    Try
                        ' A Stop failure is reported like a start failure, with the Stop button
                        ' text as the box title, and the method returns before polling.
                        _oServiceController.Stop()
                    Catch ex As Exception

                        ' Composer le message avec affichage de l'erreur systeme
                        '-------------------------------------------------------
                        Chaine_Erreur = _oLocal.GetText(Asy.IdRes, "_#0000", "Echec de l'arrêt du service.")
                        Chaine_Erreur = Chaine_Erreur & vbCrLf & "(" & _oLocal.GetText(Asy.IdRes, "_#0000", "Il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur.") & ")"
                        Chaine_Erreur = Chaine_Erreur & vbCrLf & vbCrLf & _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur rencontrée") & " : " & vbCrLf & ex.Message
                        If ex.InnerException IsNot Nothing Then
                            Chaine_Erreur = Chaine_Erreur & "  " & ex.InnerException.Message
                        End If

                        ' Remonter le message serveur
                        '----------------------------
                        MsgBox(Chaine_Erreur, MsgBoxStyle.Critical, btn_Stop.Text)

                        ' reinitialisation curseur
                        '-------------------------
                        Application.UseWaitCursor = False
                        Application.DoEvents()

                        ' Sortir
                        '------------------------
                        Exit Sub

                    End Try

                    ' Interroger le statut du service
                    '-----------------------------
                    Service_Check()
                    Application.DoEvents()

                    ' Boucler tant que le service est en pending
                    '-------------------------------------------
                    While (_Flag_Service_Pending And Reessai <= 5)

                        ' Suspendre quelques instants le thread
                        Threading.Thread.Sleep(3000)

                        ' Rafraichir la console
                        Formulaire_Rafraichir()

                        ' Incrementer le compteur
                        Reessai = Reessai + 1

                    End While

                    ' reinitialisation curseur
                    '-------------------------
                    Application.UseWaitCursor = False
                    Application.DoEvents()

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the trace state from the general information string: the string is split on ';' and
    ''' the fifth field decides. Example: "a;b;c;d;1" turns trace on, and "a;b;c;d;0" or any other
    ''' fifth field turns it off. An empty string or fewer than five fields leaves _Flag_Mode_Trace
    ''' unchanged.
    ''' </summary>
    Private Sub Service_Afficher_Infos(ByVal p_Chaine_Infos As String)


        ' Controle chaine
        '----------------
        If p_Chaine_Infos.Length = 0 Then Exit Sub


        ' Decompose chaine infos
        '-----------------------
        Dim tChamps() As String = p_Chaine_Infos.Split(";"c)


        ' Controle de la conformite du chaine
        '------------------------------------
        If tChamps.GetUpperBound(0) < 4 Then Exit Sub


        ' Affichage du mode verbeux / silencieux
        '---------------------------------------
        If tChamps(4) = "1" Then
            _Flag_Mode_Trace = True
        Else
            _Flag_Mode_Trace = False
        End If

    End Sub

    ''' <summary>
    ''' Sends one request, on its own connection, asking the server for the opposite of the trace
    ''' state last read. It does not change _Flag_Mode_Trace; the caller's refresh reads the new
    ''' state back. Nothing is sent while another query holds the client.
    ''' </summary>
    Private Sub Service_Basculer_Mode_Trace()


        Dim Demande_Serveur As String
        Dim Reponse_Serveur As String


        ' Formuler la chaine de demande pour basculer le mode trace
        '----------------------------------------------------------
        Reponse_Serveur = ""


        ' Interroger le serveur
        ' ---------------------
        If Not _Flag_Interro_en_cours Then

            _Flag_Interro_en_cours = True


            ' Connecter la socket
            '--------------------
            If Not (_oClientTCP.Connexion_Serveur()) Then
                ' A failed connection puts two error fields, the localised text and the client's
                ' error, in front of the message string, each starting with '?'. The list is drawn
                ' from the last field to the first, so they become the bottom rows, above which
                ' the older messages stay.
                _Chaine_Messages = "?" & _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible au service") & _
                        ";?" & _oClientTCP.Message_Erreur & ";" & _Chaine_Messages
                _Flag_Interro_en_cours = False
                Exit Sub
            End If


            ' Formuler la demande
            '--------------------
            Demande_Serveur = CStr(IIf(_Flag_Mode_Trace, "0", "1"))


            ' Passer par protocole pour basculer le mode
            '-------------------------------------------
            If Not (Service_Envoi_Demande_Client("0303007" & Demande_Serveur, _
                    _oClientTCP, _
                    Reponse_Serveur)) Then
                _Chaine_Messages = "?Error attempting to switch trace mode" & _
                        ";" & Reponse_Serveur & ";" & _Chaine_Messages
            End If


            ' Deconnecter
            '------------
            _oClientTCP.Deconnexion_Serveur()

            _Flag_Interro_en_cours = False

        End If


    End Sub


    ''' <summary>
    ''' Runs one full query session on a single connection: general information, then the message
    ''' buffer, then one record per licence, but only when the connections window exists. A failed
    ''' step puts a '?' error in front of _Chaine_Messages, disconnects, clears the busy flag and
    ''' returns, so the later steps are skipped. A call that arrives while another query runs
    ''' returns without doing anything.
    ''' </summary>
    Private Sub Service_Interroger_Serveur_VAS()


        Dim Reponse_Serveur As String
        Dim Index_Connexions As Integer


        ' Interroger le serveur
        ' ---------------------
        Reponse_Serveur = ""
        If Not _Flag_Interro_en_cours Then

            _Flag_Interro_en_cours = True


            ' Connecter la socket
            '--------------------
            If Not (_oClientTCP.Connexion_Serveur()) Then
                _Chaine_Messages = "?" & _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible au service") & _
                        ";?" & _oClientTCP.Message_Erreur & ";" & _Chaine_Messages
                _Flag_Interro_en_cours = False
                Exit Sub
            End If


            ' 1 - Interroger le serveur : Lire les informations
            '--------------------------------------------------
            If Service_Envoi_Demande_Client("0303004", _
                    _oClientTCP, _
                    Reponse_Serveur) Then
                ' The information string is kept, passed to Service_Afficher_Infos for the trace
                ' flag, and passed to the connections window when it is open.
                _Chaine_Infos = Reponse_Serveur
                Service_Afficher_Infos(_Chaine_Infos)
                If Not _frmConnexions Is Nothing Then
                    _frmConnexions.Afficher_Infos(_Chaine_Infos)
                End If
            Else
                ' The error is put in front of the old message string, so earlier messages stay
                ' visible beneath it.
                _Chaine_Messages = "?Error attempting to read general informations" & _
                        ";" & Reponse_Serveur & ";" & _Chaine_Messages
                _oClientTCP.Deconnexion_Serveur()
                _Flag_Interro_en_cours = False
                Exit Sub
            End If


            ' 2 - Interroger le serveur : Lire
            '    le buffer de message serveur
            '--------------------------------------------------
            If Service_Envoi_Demande_Client("0303005", _
                    _oClientTCP, _
                    Reponse_Serveur) Then
                ' An empty buffer keeps the previous messages instead of clearing the list.
                If Reponse_Serveur.Length > 0 Then
                    _Chaine_Messages = Reponse_Serveur
                End If
            Else
                _Chaine_Messages = "?Error attempting to read VAS messages" & _
                        ";" & Reponse_Serveur & ";" & _Chaine_Messages
                _oClientTCP.Deconnexion_Serveur()
                _Flag_Interro_en_cours = False
                Exit Sub
            End If


            ' 3 - Interroger le serveur :
            '    Verifier si il y a des clients connectes
            '------------------------------------------
            If Not _frmConnexions Is Nothing Then


                ' Boucler sur toutes les licences pour lister les connectes
                '-----------------------------------------------------------
                For Index_Connexions = 1 To _oBag.GlobalInfo.Nb_Licences

                    ' The licence index is appended to the request code. With Nb_Licences = 3,
                    ' three requests go out with the suffixes 1, 2 and 3, and each reply is added
                    ' to the window in turn. With no licences the loop is skipped, but the window
                    ' is still told to display.
                    If Service_Envoi_Demande_Client("0303006" & CStr(Index_Connexions), _
                            _oClientTCP, _
                            Reponse_Serveur) Then
                        _Chaine_Connexion = Reponse_Serveur
                        _frmConnexions.Ajouter_Connexion(_Chaine_Connexion)
                    Else
                        _Chaine_Messages = "?Error attempting to read connection information" & _
                                ";" & Reponse_Serveur & ";" & _Chaine_Messages
                        _oClientTCP.Deconnexion_Serveur()
                        _Flag_Interro_en_cours = False
                        Exit Sub
                    End If

                Next

                ' Reinitialiser le tableau de connexion, on a tout lu
                '----------------------------------------------------
                _frmConnexions.Afficher_Connexions()

            End If


            ' Deconnecter
            '------------
            _oClientTCP.Deconnexion_Serveur()

            ' The busy flag is cleared only after disconnecting, here as on every failure path
            ' above.
            _Flag_Interro_en_cours = False

        End If


    End Sub

    ''' <summary>
    ''' Sends one request on an already connected client and returns its reply. A new protocol
    ''' object is made for each call and stamped with the version parts and the user profile
    ''' identifiers before the request is formatted. Every failure, in formatting, sending, reading
    ''' or in the server's reply, returns False with p_Reponse_Serveur starting with '?', which the
    ''' message list shows as an error row. On success the raw reply is returned unchanged.
    ''' </summary>
    Private Function Service_Envoi_Demande_Client(ByVal p_Type_Demande As String, _
            ByRef p_Client As CalreVo.Kernel.ClaTcpClient, _
            ByRef p_Reponse_Serveur As String) As Boolean

        Dim Demande_Client As String = ""
        Dim Message_Erreur As String = ""


        '------------------------------------------------------------------
        ' Creer un objet protocole Client/Elnovia
        '------------------------------------------------------------------
        Dim oProtocoleClientElnovia As New claProtocoleClientElnovia(_oBag.Local, _
                                                Asy.IdRes)

        Call oProtocoleClientElnovia.GestionVersion_Au_Demarrage()

        oProtocoleClientElnovia.VL1 = CType(My.Application.Info.Version.Major, Short)
        oProtocoleClientElnovia.VL2 = CType(My.Application.Info.Version.Minor, Short)
        ' Short.Parse throws if the Revision resource is not a number; the exception is not caught
        ' in this method.
        oProtocoleClientElnovia.VL3 = Short.Parse(My.Resources.Revision)
        oProtocoleClientElnovia.Id_Poste = _oBag.UserProfile.Id_Poste
        oProtocoleClientElnovia.Id_User = _oBag.UserProfile.Id_User
        oProtocoleClientElnovia.Id_GUID = _oBag.UserProfile.Id_GUID


        ' Reinitialisation de la chaine de reponse serveur
        '--------------------------------------------------
        p_Reponse_Serveur = ""

        ' Formatage de la chaine de demande : VUG
        '---------------------------------
        Demande_Client = oProtocoleClientElnovia.Format_Demande_Client(p_Type_Demande)


        ' Verification des erreurs initiales
        '----------------------------------
        If oProtocoleClientElnovia.Gestion_Erreur_Demande_Client(Demande_Client, Message_Erreur) Then
            p_Reponse_Serveur = "?" & Message_Erreur

            Service_Envoi_Demande_Client = False
            Exit Function
        End If


        ' Envoyer la demande client
        '--------------------------
        If Not p_Client.Envoi_Demande_Client(Demande_Client) Then
            p_Reponse_Serveur = "?" & p_Client.Message_Erreur

            Service_Envoi_Demande_Client = False
            Exit Function
        End If


        ' Lire la reponse du serveur
        '---------------------------
        If Not p_Client.Lire_Reponse_Serveur(p_Reponse_Serveur) Then
            p_Reponse_Serveur = "?" & p_Client.Message_Erreur

            Service_Envoi_Demande_Client = False
            Exit Function
        End If


        ' Verifier la reponse serveur
        '----------------------------
        oProtocoleClientElnovia.Gestion_Reponse_Serveur(p_Reponse_Serveur, _
                                                Message_Erreur, False, False)

        If Message_Erreur <> "" Then

            ' Forcer le process de connexion sur une erreur client
            '-----------------------------------------------------
            p_Reponse_Serveur = "?" & Message_Erreur & ";" & p_Reponse_Serveur
            Service_Envoi_Demande_Client = False
            Exit Function

        End If

        Service_Envoi_Demande_Client = True


    End Function

#End Region

#Region "CONSOLE"

    ' ####################################################################################################
    '
    '                                     CONSOLE
    '
    ' ####################################################################################################

    Private Sub Console_Creer_colonnes_grille()

        ' Creer les colonnes de la grille des messages serveur
        '------------------------------------------------------
        Me.lvw_Messages.Columns.Add("-", 1000, HorizontalAlignment.Left)

    End Sub

    ''' <summary>
    ''' Reads the whole Windows Application log and keeps only entries whose Source is exactly
    ''' "Volume_Elnovia_Server", so time grows with the size of that log. On any error the list shows
    ''' only the exception text.
    ''' </summary>
    Public Sub Console_Voir_Evenements_Service()

        ' Afficher les messages
        '---------------------
        Dim oMessageSystem As EventLog = Nothing
        Dim oEntry As EventLogEntry
        Dim oLVI As ListViewItem = Nothing


        ' Initialiser le control list view
        '---------------------------------
        Me.lvw_Messages.SuspendLayout()

        ' The cached message string is cleared, so switching back to server messages always
        ' redraws, even if the server string has not changed.
        _Derniere_chaine_messages = ""
        Me.lvw_Messages.Items.Clear()
        Me.lvw_Messages.Columns(0).Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Journal des Evénements")
        Try


            ' Charge le journal d'evenement application Windows
            '-------------------------------------------------
            oMessageSystem = New EventLog("Application")

            ' Lecture des evenements associes au service
            '-------------------------------------------
            For Index As Integer = 0 To oMessageSystem.Entries.Count - 1

                If oMessageSystem.Entries(Index).Source = "Volume_Elnovia_Server" Then

                    ' Ajouter le message
                    '-------------------
                    oEntry = oMessageSystem.Entries(Index)
                    oLVI = New ListViewItem
                    ' Each row reads as short date, short time, " > " and the event message, the
                    ' same layout as decoded server messages.
                    oLVI.Text = oEntry.TimeGenerated.ToShortDateString & " " & oEntry.TimeGenerated.ToShortTimeString _
                               & " > " & oEntry.Message
                    ' The icons use the same indexes as the server messages: 0 for information and
                    ' success audit, 1 for warning, 2 for error and failure audit.
                    Select Case oEntry.EntryType
                        Case EventLogEntryType.Information
                            oLVI.ImageIndex = 0
                        Case EventLogEntryType.Warning
                            oLVI.ImageIndex = 1
                        Case EventLogEntryType.SuccessAudit
                            oLVI.ImageIndex = 0
                        Case Else
                            oLVI.ImageIndex = 2
                    End Select
                    Me.lvw_Messages.Items.Add(oLVI)

                End If

            Next

            ' Se positionner sur le dernier enregistrement dispo
            '---------------------------------------------------
            If Not oLVI Is Nothing Then
                ' oLVI is the last matching entry in the log's own order, so the view scrolls to
                ' the end of the list.
                oLVI.EnsureVisible()
            End If

        Catch ex As Exception

            ' Afficher message erreur
            '------------------------
            Me.lvw_Messages.Items.Clear()
            Me.lvw_Messages.Columns(0).Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Journal des Evénements")
            oLVI = New ListViewItem
            oLVI.Text = ex.ToString
            Me.lvw_Messages.Items.Add(oLVI)

        Finally
            ' The EventLog is disposed in every path, including the error path.
            If oMessageSystem IsNot Nothing Then oMessageSystem.Dispose()
        End Try

        ' Reactivation de l'affichage
        '----------------------------
        Me.lvw_Messages.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Draws _Chaine_Messages, a ';'-separated list of encoded lines, into the list view. An empty
    ''' string clears the list. A string identical to the last one drawn is skipped, leaving the
    ''' list and its scroll position as they are. Fields are read from the last to the first, so the
    ''' last field becomes the top row; blank decoded lines are dropped. Example:
    ''' "i@10:00&gt;a;!&amp;09:00&gt;b" draws "&lt;yesterday&gt; 09:00 &gt; b" first with the
    ''' warning icon, then "&lt;today&gt; 10:00 &gt; a" with the information icon.
    ''' </summary>
    Public Sub Console_Voir_Messages_Serveur()

        Dim Tableau_Messages() As String
        Dim oLVI As ListViewItem = Nothing
        Dim Dernier_Index As Integer = 0
        Dim New_Index_Image As Integer


        ' Si l'on a ete delestes
        '-----------------------
        If _Chaine_Messages.Length = 0 Then

            Me.lvw_Messages.Items.Clear()
            Me.lvw_Messages.Columns(0).Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Messages du serveur")
            _Derniere_chaine_messages = ""
            Exit Sub
        End If
        If StrComp(_Chaine_Messages, _Derniere_chaine_messages) = 0 Then Exit Sub
        _Derniere_chaine_messages = _Chaine_Messages


        ' Initialiser le control list view
        '---------------------------------
        Me.lvw_Messages.SuspendLayout()

        Me.lvw_Messages.Items.Clear()
        Me.lvw_Messages.Columns(0).Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Messages du serveur")
        _Text_Today = Today.ToShortDateString
        _Text_Yesterday = Today.AddDays(-1).ToShortDateString
        _Text_Connecte = _oLocal.GetText(Asy.IdRes, "_#0000", "connecté")
        _Text_Deconnecte = _oLocal.GetText(Asy.IdRes, "_#0000", "déconnecté")


        ' Separer toutes les lignes du tableau de message
        '------------------------------------------------
        Tableau_Messages = _Chaine_Messages.Split(";"c)


        ' Remplir les informations
        '---------------------
        Dernier_Index = Tableau_Messages.GetUpperBound(0)
        While Dernier_Index >= 0

            oLVI = New ListViewItem
            ' New_Index_Image is passed by reference and set by the decoder. For a field shorter
            ' than two characters the decoder leaves it untouched, so that row reuses the previous
            ' row's icon, or 0 for the first row.
            oLVI.Text = Console_Decompacter_Message(Tableau_Messages(Dernier_Index), New_Index_Image)
            If Not String.IsNullOrWhiteSpace(oLVI.Text) Then
                oLVI.ImageIndex = New_Index_Image
                Me.lvw_Messages.Items.Add(oLVI)
            End If
            Dernier_Index = Dernier_Index - 1

        End While


        ' Se positionner sur le dernier enregistrement dispo
        '---------------------------------------------------
        If Not oLVI Is Nothing Then
            ' oLVI is the item made for the first field, which is drawn last, so EnsureVisible
            ' scrolls the bottom row into view.
            oLVI.EnsureVisible()
        End If

        ' Reactivation de l'affichage
        '----------------------------
        Me.lvw_Messages.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Turns one encoded message into display text and picks its icon. The prefix "ERROR_" or a
    ''' leading '?' gives icon 2, '!' gives 1, and any other first character gives 0; that character
    ''' is removed too. Next, a leading '@' is replaced by today's date, '&amp;' by yesterday's
    ''' date, and '&lt;' is just dropped. Last, the first marker found in the order &gt;+, &gt;-,
    ''' &gt;=, &gt;#, &gt;$ becomes " &gt; " and adds its text; when none is found, every '&gt;'
    ''' becomes " &gt; ".
    ''' </summary>
    Private Function Console_Decompacter_Message(ByVal p_Message As String, ByRef p_ImageIndex As Integer) As String

        Dim Texte_Date_Resolu As String
        Dim Longueur_Message_Recu As Integer
        Dim Chaine As String


        ' Si la commande n'est pas bien formee
        '-------------------------------------
        Longueur_Message_Recu = p_Message.Length
        ' Fields of zero or one character are returned unchanged, with no date or icon change. An
        ' empty field becomes a blank row, which the caller drops.
        If Longueur_Message_Recu < 2 Then
            Return p_Message
        End If


        ' Isoler le 1er octet de commande
        '-------------------------------
        If (p_Message.StartsWith("ERROR_")) Then

            ' Erreur HS
            '-------------------
            p_ImageIndex = 2

            Chaine = p_Message.Substring("ERROR_".Length)

        ElseIf p_Message.StartsWith("?") Then

            ' Erreur
            '-------------------
            p_ImageIndex = 2

            Chaine = p_Message.Substring(1)

        ElseIf p_Message.StartsWith("!") Then

            ' Warning
            '-------------------
            p_ImageIndex = 1

            Chaine = p_Message.Substring(1)

        Else

            ' Info
            '-------------------
            p_ImageIndex = 0

            Chaine = p_Message.Substring(1)

        End If

        If Chaine.StartsWith("@") Then

            ' Date du jour
            '-------------
            Chaine = _Text_Today & " " & Chaine.Substring(1)

        ElseIf Chaine.StartsWith("&") Then

            ' Date de la veille
            '------------------
            Chaine = _Text_Yesterday & " " & Chaine.Substring(1)

        ElseIf Chaine.StartsWith("<") Then

            Chaine = Chaine.Substring(1)

        Else

            Chaine = Chaine

        End If

        ' Example: "!@10:32>+PC7" takes the warning icon, becomes "<today> 10:32>+PC7", and then
        ' "<today> 10:32 > PC7" followed by the localised word for connected.
        If Chaine.IndexOf(">+") > -1 Then

            '   Connexion
            '------------
            Texte_Date_Resolu = Chaine.Replace(">+", " > ") & " " & _Text_Connecte

        ElseIf Chaine.IndexOf(">-") > -1 Then

            '   Deconnexion
            '-----------
            Texte_Date_Resolu = Chaine.Replace(">-", " > ") & " " & _Text_Deconnecte

        ElseIf Chaine.IndexOf(">=") > -1 Then

            '  Connexion max attente
            '-----------------------
            Texte_Date_Resolu = Chaine.Replace(">=", " > ") & " " & _Text_Connecte & ", " & _
                _oLocal.GetText(Asy.IdRes, "_#0000", "Nombre maximal de connexions atteint") & " !"

        ElseIf Chaine.IndexOf(">#") > -1 Then

            '   Connexion refusee
            '----------------
            Texte_Date_Resolu = Chaine.Replace(">#", " > ") & " [604] " & _
                _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion refusée : Toutes les licences sont déjà utilisées")

        ElseIf Chaine.IndexOf(">$") > -1 Then

            '   Demarrage service
            '----------------
            Texte_Date_Resolu = Chaine.Replace(">$", " > ") & _oLocal.GetText(Asy.IdRes, "_#0000", "Service %1 démarré", "Volume_Elnovia_Server")

        Else

            '   Information standard
            '-----------------------
            Texte_Date_Resolu = Chaine.Replace(">", " > ")

        End If

        Return Texte_Date_Resolu

    End Function

    ''' <summary>
    ''' The radio buttons set the view mode and refresh at once. The menu items below do the same
    ''' and also check the matching radio button.
    ''' </summary>
    Private Sub rad_Messages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rad_Messages.Click
        _Flag_Voir_Evenements_Service = False
        Formulaire_Rafraichir()

    End Sub

    Private Sub rad_Evenements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rad_Evenements.Click
        _Flag_Voir_Evenements_Service = True
        Formulaire_Rafraichir()

    End Sub

#End Region

#Region "EVENEMENTS MENUS"

    ' ##########################################################################
    '
    '                           EVENEMENTS MENUS
    '
    ' ##########################################################################

    Private Sub mnu_Messages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Messages.Click
        rad_Messages.Checked = True
        _Flag_Voir_Evenements_Service = False
        Formulaire_Rafraichir()
    End Sub

    Private Sub mnu_Evenements_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Evenements.Click
        rad_Evenements.Checked = True
        _Flag_Voir_Evenements_Service = True
        Formulaire_Rafraichir()
    End Sub

    Private Sub mnu_Connexions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Connexions.Click
        Action_Afficher_connexions()
    End Sub

    Private Sub mnu_AfficherJournalActivite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_AfficherJournalActivite.Click
        Action_Afficher_Journal_Activite()
    End Sub

    Private Sub mnu_Indexer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Indexer.Click
        Action_Indexer()
    End Sub

    Private Sub mnu_Configuration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Configuration.Click
        Action_Configurer(False)
    End Sub

    Private Sub mnu_ModeVerbeux_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ModeVerbeux.Click
        Action_Basculer_Mode_Trace()
    End Sub

    Private Sub mnu_Quitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Quitter.Click
        _mnu_Quitter_clic = True
        Me.Close()
    End Sub

    Private Sub mnu_Doc_VAS_User_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Doc_VAS_User.Click
        ' Both documentation items pass only the folder and the file prefix; Action_Ouvrir_Doc
        ' adds the language and the extension.
        Action_Ouvrir_Doc("doc\" & "VAS_User_", ".pdf")
    End Sub

    Private Sub mnu_Doc_VAS_Admin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Doc_VAS_Admin.Click
        Action_Ouvrir_Doc("doc\" & "VAS_Admin_", ".pdf")
    End Sub

    Private Sub mnu_Apropos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_APropos.Click
        Action_Afficher_Apropos()
    End Sub

    ''' <summary>
    ''' Restoring from the tray undoes what FormClosing and the background start do: fixed dialog
    ''' border, taskbar button and normal state. Show is needed because frmMain_SizeChanged hid the
    ''' form.
    ''' </summary>
    Private Sub NotifyIcon_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon.MouseDoubleClick
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.Show()
        Me.ShowInTaskbar = True
        Me.WindowState = Windows.Forms.FormWindowState.Normal
    End Sub

    Private Sub ts_pop_main_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ts_pop_Console.Click
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.Show()
        Me.ShowInTaskbar = True
        Me.WindowState = Windows.Forms.FormWindowState.Normal
    End Sub

    Private Sub ts_pop_config_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ts_pop_Config.Click
        Action_Configurer(False)
    End Sub

    Private Sub ts_pop_apropos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ts_pop_Apropos.Click
        Action_Afficher_Apropos()
    End Sub

    ''' <summary>
    ''' This is the only command that sets the flag FormClosing lets through, so it is how the
    ''' program is ended from the window.
    ''' </summary>
    Private Sub ts_pop_Quitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ts_pop_Quitter.Click
        _pop_Quitter_clic = True
        Me.Close()
    End Sub


#End Region

#Region "EVENEMENTS BOUTONS"

    ' ####################################################################################################
    '
    '                                     EVENENEMENTS BOUTONS
    '
    ' ####################################################################################################

    Private Sub btn_Start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Start.Click

        ' Verifier l'etat du service
        '-----------------------------------------------------------------------
        Service_Check()

        ' Demarrer le service
        '-----------------------------------------------------------------------
        Service_Demarrer()

        ' Fermer le controlleur de service
        '-----------------------------------------------------------------------
        Service_Close_Controller()

    End Sub

    ''' <summary>
    ''' Service_Check must run first, because Service_Arreter relies on the flags and the controller
    ''' it sets; the controller is closed afterwards. The Start button handler follows the same
    ''' sequence.
    ''' </summary>
    Private Sub btn_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Stop.Click

        ' Verifier l'etat du service
        '-----------------------------------------------------------------------
        Service_Check()

        ' Arreter le service
        '-----------------------------------------------------------------------
        Service_Arreter()

        ' Fermer le controlleur de service
        '-----------------------------------------------------------------------
        Service_Close_Controller()

    End Sub
    ''' <summary>
    ''' A manual refresh of the current view. It does not call Formulaire_Agencer, so the verbose
    ''' button text is updated only by the verbose toggle or the first set-up.
    ''' </summary>
    Private Sub btn_Raffraichir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Rafraichir.Click

        Formulaire_Rafraichir()

    End Sub

    Private Sub btn_Connexions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Connexions.Click
        Action_Afficher_connexions()
    End Sub

    Private Sub btn_Journal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Journal.Click
        Action_Afficher_Journal_Activite()
    End Sub

    Private Sub btn_Verbeux_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Verbeux.Click
        Action_Basculer_Mode_Trace()
    End Sub

#End Region


End Class
