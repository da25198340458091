' Opens CAD designs through the CADXLib component on request, either a standard or a study with
' its embedded reference designs. It writes their images and measured values into one XML data
' file per design and reports any failure through the claDialogue it is given.
' Connecter_Serveur_Elnovia must run first: it creates the component and probes a licence, and
' every later design call goes through _oCadx. Standard_Generer and Etude_Generer pick the
' configuration row, derive file names in Construire_Classe_Etude_Elnovia, locate and open the
' design, then hand over to Etude_Creer_Fichier_De_Donnees, which owns the XML writer while
' Etude_Creer_Donnees, the reference walk and Etude_Capturer fill it. Design files are located by
' trying the study's previous XML data, then per-configuration index files cached in memory, then
' a recursive search under a configured root, with several candidate paths checked by
' Chemin_Dans_Repertoire against their folder.
Imports CalreVo.Kernel


''' <summary>
''' Drives one CADX design session per request. The current study, its configuration row and the XML
''' writer live in fields, so one instance must serve one request at a time. A second concurrent
''' call would replace _EtudeElnovia and _RowConfig under the first.
''' </summary>
Public Class claCadX

    ''' <summary>
    ''' Shared context for this instance: it supplies the global settings, the configuration
    ''' dataset, localised texts, the ANSI conversion for client replies and the journal that every
    ''' trace and error line is written to.
    ''' </summary>
    Private _oBag As claBag

    ''' <summary>
    ''' Live CAD component, created only by Creer_Composant_CadX outside simulation. Every open,
    ''' read, rebuild and bitmap call in the generate methods goes through it, so a successful
    ''' Connecter_Serveur_Elnovia must come before Standard_Generer or Etude_Generer.
    ''' </summary>
    Private _oCadx As CADXLib.CadX
    ''' <summary>
    ''' Late-bound simulation object, used only by the licence probe in simulation mode; it stays
    ''' Nothing when its creation fails, and Tester_Composant_CadX then reports code 999.
    ''' </summary>
    Private _oSimCadx As Object

    ''' <summary>
    ''' Becomes True only when the final code of Connecter_Serveur_Elnovia is 0; that method resets
    ''' it to False at the start of each connection, and nothing else in the class writes it.
    ''' </summary>
    Private _Connexion_Elnovia_OK As Boolean = False

    ''' <summary>
    ''' XML writer for the study being processed. Etude_Creer_Fichier_De_Donnees creates it,
    ''' Etude_Creer_Donnees and Etude_Creer_Reference write sections into it, and it is set back to
    ''' Nothing after saving, so those writers work only while that method is running.
    ''' </summary>
    Private _oXmlManager As CalreVo.Kernel.claXmlIniManager
    ''' <summary>
    ''' Cached "index" section of the last ARD-type index file, mapping a lower-cased design file
    ''' name to its directory; _Path_Dico_ARD names the file it came from and must match before the
    ''' cache is used.
    ''' </summary>
    Private _Dico_ARD As Dictionary(Of String, String)
    ''' <summary>
    ''' Same cache for every name that does not end in .ARD, filled from the MFG-type index file
    ''' named in _Path_Dico_MFG.
    ''' </summary>
    Private _Dico_MFG As Dictionary(Of String, String)
    ''' <summary>
    ''' Empty means no usable ARD cache. A lookup for another index file, such as another
    ''' configuration number or the STD index, reloads the cache in place of the current one, so
    ''' only one ARD-type index is held at a time.
    ''' </summary>
    Private _Path_Dico_ARD As String = ""
    Private _Path_Dico_MFG As String = ""
    ''' <summary>
    ''' Last write times of the index files behind the two caches, written by
    ''' Charger_Dictionnaire_Indexation each time it parses an index of that kind, even when reading
    ''' the index section then fails.
    ''' </summary>
    Private _Date_Fichier_Dico As Date = Nothing
    Private _Date_Fichier_Dico_MFG As Date = Nothing

    ''' <summary>
    ''' Configuration row chosen from the study's NumConfig at the start of each generate call; it
    ''' supplies the directory roots, search flags and image options that every later step reads.
    ''' </summary>
    Private _RowConfig As dsConfigElnovia0.CONFIG_ELNOVIARow
    ''' <summary>
    ''' Replaced by the caller's object on each generate call. The helpers fill its derived fields
    ''' in place (file names, XML path, TypeEtude, Manufacturing), so the caller sees those values
    ''' after the call returns.
    ''' </summary>
    Private _EtudeElnovia As claEtudeElnovia = New claEtudeElnovia


    ''' <summary>
    ''' Directory in which the previous reference was found. Etude_Creer_Donnees seeds it with the
    ''' study's own folder before walking the references, and each reference found by a search moves
    ''' it, so the next reference is tried there first.
    ''' </summary>
    Private _Design_ARD_Path As String = ""
    ''' <summary>
    ''' Reference file name to directory, read from the study's previous XML data file. It is
    ''' cleared and refilled only when the study itself is found through that file, and the
    ''' reference walk uses it as its second place to look.
    ''' </summary>
    Private _ARD_Files As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Filled by GetCADVersion right after the component is created and exposed by Version_Elnovia.
    ''' </summary>
    Private _Version_Elnovia As String = ""

    ''' <summary>
    ''' Last error text; it is set by Connecter_Serveur_Elnovia and Charger_Dataset_Config, and the
    ''' generate methods embed it in ERROR_1020 when a configuration reload fails.
    ''' </summary>
    Private _Message As String = ""
    ''' <summary>
    ''' Last licence probe or connection code; -1 means no probe has completed yet or an exception
    ''' ended the connection attempts.
    ''' </summary>
    Private _Code_Erreur As Short = -1

    ' Retour Data Call
    Private Const SUCCESS As Integer = 0
    Private Const SUCCESSWITHINFO As Integer = 1
    ''' <summary>
    ''' Connecter_Serveur_Elnovia retries on the values 2 and 10, the same as NOTLICENSED and
    ''' PROCESSINGERROR.
    ''' </summary>
    Private Const NOTLICENSED As Integer = 2
    Private Const INVALIDDATA As Integer = 3
    Private Const CODEUNKNOWN As Integer = 4
    Private Const DESIGNNOTOPEN As Integer = 5
    Private Const WRONGDESIGNTYPE As Integer = 6
    Private Const DESIGNEXISTS As Integer = 7
    Private Const CADDBDISABLED As Integer = 8
    Private Const PROCESSINGCANCELLED As Integer = 9
    Private Const PROCESSINGERROR As Integer = 10
    Private Const INVALIDDATATYPE As Integer = 11

    Private Const NODATA As Integer = -2
    '----------------------------------------------------------------------------------------
    ' constructeur
    '----------------------------------------------------------------------------------------
    Public Sub New(ByVal p_Bag As claBag)
        ' Only stores the context; no component exists until Connecter_Serveur_Elnovia calls
        ' Creer_Composant_CadX.
        _oBag = p_Bag
    End Sub
    '----------------------------------------------------------------------------------------
    ' Connexion à elnovia
    '----------------------------------------------------------------------------------------
    Private Sub Creer_Composant_CadX()

        ' Each call builds a new component and replaces the field, which is how the retry loop in
        ' Connecter_Serveur_Elnovia starts again from a fresh instance.
        If claGlobalInfo.ModeSimulation Then

            Try
                ' Created by ProgID through late binding, so simulation needs no compiled
                ' reference to that library; any creation failure is swallowed and leaves the
                ' field Nothing.
                _oSimCadx = CreateObject("SimCadXLib.SimCadX")

            Catch
                _oSimCadx = Nothing

            End Try


        Else
            ' An exception thrown while creating the real component is not caught here; it reaches
            ' the Try in Connecter_Serveur_Elnovia and stops all remaining attempts.
            _oCadx = New CADXLib.CadX
            _oCadx.SetInteractiveMode(2)
            ' The version is filled only here, so Version_Elnovia stays empty in simulation.
            _oCadx.GetCADVersion(_Version_Elnovia)
        End If


    End Sub
    '----------------------------------------------------------------------------------------
    Public Sub Tester_Composant_CadX()


        ' The probe's only output is _Code_Erreur, which Connecter_Serveur_Elnovia reads right
        ' after the call.
        If claGlobalInfo.ModeSimulation Then

            If _oSimCadx Is Nothing Then
                ' 999 is neither 0 nor one of the retried codes 2 and 10, so the Case Else in
                ' Connecter_Serveur_Elnovia turns it into 0 and ends the attempts.
                _Code_Erreur = 999
            Else
                ' Late bound, so OpenDesign is resolved at run time; its code drives the same
                ' retry decision as the real component's, and no CloseDesign call follows.
                _Code_Erreur = _oSimCadx.OpenDesign("TEST_LICENCE", 0)
            End If

            ' Written on every simulated probe, so each retry adds another line to the journal.
            _oBag.Journal_AjouterInfo("*** SIMULATION ***")

        Else
            ' Opening this name serves as the licence probe, and its return code decides whether
            ' Connecter_Serveur_Elnovia retries. The design is closed only when it opened.
            _Code_Erreur = _oCadx.OpenDesign("TEST_LICENCE", 0)

            ' A failed open leaves nothing to close; the code itself is kept for the caller.
            If _Code_Erreur = 0 Then _oCadx.CloseDesign()

        End If


    End Sub
    '----------------------------------------------------------------------------------------
    Public Function Connecter_Serveur_Elnovia() As Boolean

        ' Attempt counter, milliseconds to wait between attempts, and attempts left before the
        ' component is created again.
        Dim v_Compteur As Integer = 0
        Dim v_Attente_Timeout As Integer = 0
        Dim v_Nb_Reset As Integer = 0


        Dim v_Type_Message As String


        ' The setting is in seconds and Thread.Sleep takes milliseconds: for example 3 becomes
        ' 3000.
        v_Attente_Timeout = _oBag.GlobalSettings.CadX_Temps_Attente_Entre_Essais * 1000
        ' State from any earlier connection is cleared, so properties read after this call
        ' describe only this one.
        _Code_Erreur = -1
        _Message = ""
        _Connexion_Elnovia_OK = False

        Try
            ' When the configured number of attempts is 0 or less the loop never runs,
            ' _Code_Erreur stays -1, and the method returns False with an empty message.
            For v_Compteur = 1 To _oBag.GlobalSettings.CadX_Nb_Essais_Reponse_OK
                ' A component is created on the first attempt; the counter is then set to 5 and
                ' decreases on each following attempt, reaching 0 after five more, so creation
                ' happens on attempts 1, 7, 13 and so on, with the existing instance reused in
                ' between.
                If v_Nb_Reset = 0 Then
                    Creer_Composant_CadX()
                    v_Nb_Reset = 5 'tous les 5 essais
                    v_Type_Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "création composant cadX")
                Else
                    v_Nb_Reset -= 1
                    v_Type_Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "requête  composant cadX")
                End If
                ' The probe runs on every attempt, whether the component was just created or
                ' reused.
                Tester_Composant_CadX()
                ' Only 2 and 10 lead to another attempt: their empty cases fall through to the
                ' journal line and the wait. 0 ends the loop as it is, and any other code is
                ' rewritten to 0, so it also counts as connected.
                Select Case _Code_Erreur
                    Case 0 'OK
                        Exit For
                    Case 2 '"Pas de licence dispo"
                    Case 10 '"Pas de license serveur"
                    Case Else
                        _Code_Erreur = 0
                        Exit For
                End Select
                ' Shows which action was tried (creation or reuse) and the code that caused the
                ' retry.
                _oBag.Journal_AjouterInfo(String.Concat("......", v_Type_Message, " : erreur ", _Code_Erreur))

                ' The wait also happens after the last failing attempt, before the loop ends.
                Threading.Thread.Sleep(v_Attente_Timeout)
            Next

        Catch ex As Exception
            ' An exception stops the remaining attempts; its text becomes the message and -1 the
            ' code, so the result is False.
            _Message = "(Exception) " & ex.Message
            _Code_Erreur = -1
        End Try


        ' Only code 0 sets the connection flag. Codes 2 and 10 get a localised message; -1 keeps
        ' either the exception text or an empty message.
        Select Case _Code_Erreur
            Case 0
                _Connexion_Elnovia_OK = True
                Return _Connexion_Elnovia_OK

            Case 2
                _Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Aucune licence Elnovia disponible")

            Case 10
                _Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Serveur de licence artioslm inaccessible")

        End Select

        Return _Connexion_Elnovia_OK

    End Function
    '----------------------------------------------------------------------------------------
    Public ReadOnly Property Message() As String
        Get
            ' Text of the last connection or configuration-load failure; empty after a successful
            ' connection.
            Return _Message
        End Get
    End Property
    '----------------------------------------------------------------------------------------
    Public ReadOnly Property Code_Erreur() As Short
        Get
            Return _Code_Erreur
        End Get
    End Property
    '----------------------------------------------------------------------------------------
    Public ReadOnly Property Connexion_Elnovia_OK() As Boolean
        Get
            Return _Connexion_Elnovia_OK
        End Get
    End Property
    '----------------------------------------------------------------------------------------
    Public ReadOnly Property Version_Elnovia() As String
        Get
            Return _Version_Elnovia
        End Get
    End Property
    '----------------------------------------------------------------------------------------
    ' Chargement des données des xml
    '----------------------------------------------------------------------------------------
    Public Function Charger_Dataset_Config() As Boolean
        ' claDataConfigElnovia reads the files of the configured directory into the shared dataset
        ' held by the bag, which every later FindByNUM_CONFIG and DataView in this class uses.
        Dim v_dConfig As New claDataConfigElnovia(_oBag.GlobalSettings.Elnovia_Config_Directory)

        f_Console_Ecrire_Journal(claServeurElnovia._ct_Msg_TreadCadX & "Chargement des configurations du dossier : " & _oBag.GlobalSettings.Elnovia_Config_Directory)

        ' On failure the loader's text is kept in _Message, which the generate methods place in
        ' their ERROR_1020 reply.
        If v_dConfig.Load(_oBag.dsConfigElnovia) = False Then
            _Message = v_dConfig.ErrorMsg
            f_Console_Ecrire_Journal(claServeurElnovia._ct_Msg_TreadCadX & _Message)
            Return False
        End If

        ' One journal line per configuration row, giving its number and environment name.
        For Each v_RowConfig As dsConfigElnovia0.CONFIG_ELNOVIARow In _oBag.dsConfigElnovia.CONFIG_ELNOVIA.Rows
            f_Console_Ecrire_Journal(claServeurElnovia._ct_Msg_TreadCadX & "configuration #" & v_RowConfig.NUM_CONFIG & " : " & v_RowConfig.NOM_ENV)
        Next

        Return True
    End Function
    '----------------------------------------------------------------------------------------
    ' Générer un standard
    '----------------------------------------------------------------------------------------
    Public Sub Standard_Generer(ByVal p_EtudeElnovia As claEtudeElnovia, ByRef p_dialogue As claDialogue)
        'Appel service

        Dim v_Num_Etat As Short = 0
        Dim v_Msg As String = ""
        Dim v_Msg_Client As String = ""

        ' The caller's study object becomes the current study; the row is then looked up by its
        ' NumConfig in the dataset loaded by Charger_Dataset_Config.
        _EtudeElnovia = p_EtudeElnovia
        _RowConfig = _oBag.dsConfigElnovia.CONFIG_ELNOVIA.FindByNUM_CONFIG(_EtudeElnovia.NumConfig)

        ' A missing row triggers one reload of the configuration files before giving up:
        ' ERROR_1020 when the reload fails, ERROR_1001 when the row is still absent afterwards.
        ' Each error sets both the client reply, passed through f_ASCII_To_ANSI, and the console
        ' text carrying the same number in brackets.
        If _RowConfig Is Nothing Then

            v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible : Configuration %1 non trouvée", _EtudeElnovia.NumConfig)
            f_Console_Ecrire_Journal(v_Msg)

            v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Rechargement des configurations")
            f_Console_Ecrire_Journal(v_Msg)

            If Not Me.Charger_Dataset_Config() Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Erreur fichier config : %1", _Message)
                p_dialogue.Reponse_Serveur = String.Concat("ERROR_1020 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_dialogue.Message_Console = "[1020] " & v_Msg
                Return
            End If

            ' Second lookup after the reload, so a configuration added to the files after start-up
            ' is found on its first use.
            _RowConfig = _oBag.dsConfigElnovia.CONFIG_ELNOVIA.FindByNUM_CONFIG(_EtudeElnovia.NumConfig)
            If _RowConfig Is Nothing Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible : Configuration %1 non trouvée", _EtudeElnovia.NumConfig)
                p_dialogue.Reponse_Serveur = String.Concat("ERROR_1001 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_dialogue.Message_Console = "[1001] " & v_Msg
                Return
            End If
        End If

        ' Construction classe etude elnovia --------------------------------------------------------------
        Construire_Classe_Etude_Elnovia()

        ' Recherche du standard -------------------------------------------------------------------------
        ' chemin du fichier
        If Rechercher_Emplacement_Standard(_EtudeElnovia.Path, _EtudeElnovia.FileNameAvecExt) Then
            ' Rechercher_Emplacement_Standard updated Path and FileNameAvecExt by reference, so
            ' this combination is the file that was actually found.
            _EtudeElnovia.FileNamePath = IO.Path.Combine(_EtudeElnovia.Path, _EtudeElnovia.FileNameAvecExt)

            f_Console_Ecrire_Trace("Début CadX.OpenDesign 1 : " & _EtudeElnovia.FileNamePath)
            Try
                ' A thrown exception gives ERROR_1014 and a non-zero return gives ERROR_1002 with
                ' the component's own error text; in both cases nothing further runs.
                v_Num_Etat = _oCadx.OpenDesign(_EtudeElnovia.FileNamePath, False)
            Catch ex As Exception
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Erreur CadX OpenDesign Standard : %1", ex.Message)
                p_dialogue.Reponse_Serveur = String.Concat("ERROR_1014 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_dialogue.Message_Console = "[1014] " & v_Msg
                Return
            End Try

            f_Console_Ecrire_Trace("Fin   CadX.OpenDesign")
            If v_Num_Etat <> SUCCESS Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture du standard Elnovia %1 : %2", _EtudeElnovia.Name, _oCadx.GetErrorMsg)
                p_dialogue.Reponse_Serveur = String.Concat("ERROR_1002 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_dialogue.Message_Console = "[1002] " & v_Msg
                Return
            End If

            ' ****************** Début Etude avec cotations ************************

            ' ****************** Début Longueur, largeur, hauteur *****************
            If _EtudeElnovia.Cotations Then
                ' With quotes, the request's length, width and height go into the L, W and D
                ' variables, and the board grade is set, before one RebuildDesign, so the rebuild
                ' uses all the final values.
                _oCadx.SetNumericVariable("L", _EtudeElnovia.Longueur)
                _oCadx.SetNumericVariable("W", _EtudeElnovia.Largeur)
                _oCadx.SetNumericVariable("D", _EtudeElnovia.Hauteur)

                ' ****************** Début Qualité carton *****************
                v_Num_Etat = _oCadx.SetBoardByCode(_EtudeElnovia.Qualite)
                ' An unknown grade leaves the design's board unchanged and appends a note to BDD$.
                ' That text is later written as lib_qualite_carton_elnovia, so the client sees
                ' which grade was missing.
                If v_Num_Etat <> SUCCESS Then
                    ' The current text of BDD$ is read first so the note is appended to it rather
                    ' than replacing it.
                    v_Msg_Client = Etude_Lire_donnee("A", "BDD$")
                    v_Msg_Client = v_Msg_Client & " (" & _oBag.Local.GetText(Asy.IdRes, "_#0000", "%1 non trouvé", _EtudeElnovia.Qualite) & ")"
                    _oCadx.SetTextVariable("BDD$", v_Msg_Client)
                End If
                ' ****************** Fin Qualité carton *****************

                f_Console_Ecrire_Trace("Début CadX.RebuildDesign")
                ' Only runs with quotes; without them the standard is captured and measured as
                ' stored.
                _oCadx.RebuildDesign(0)
                f_Console_Ecrire_Trace("Fin   CadX.RebuildDesign")
            End If
            ' ****************** Fin Longueur, largeur, hauteur *****************

            ' ****************** Début Fichier Données *****************
            Try
                ' Writes the XML data file and the images. Any exception from it, including a path
                ' refused by Chemin_Dans_Repertoire, gives ERROR_1007; on success the dialogue's
                ' reply fields are left as the caller set them.
                Etude_Creer_Fichier_De_Donnees(p_dialogue)
            Catch ex As Exception
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture du standard Elnovia %1 : Erreur interne %2", _EtudeElnovia.Name, ex.Message)
                p_dialogue.Reponse_Serveur = String.Concat("ERROR_1007 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_dialogue.Message_Console = "[1007] " & v_Msg
            End Try
            ' ****************** Fin Fichier Données *****************

        Else
            ' Reached when the XML data, the STD index and the tree under STD_ROOT_DIRECTORY all
            ' failed to locate the standard.
            v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture du standard Elnovia %1 : Standard non trouvé dans le répertoire paramétré", _EtudeElnovia.Name)

            p_dialogue.Reponse_Serveur = String.Concat("ERROR_1006 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
            p_dialogue.Message_Console = "[1006] " & v_Msg

        End If

    End Sub
    '----------------------------------------------------------------------------------------
    ' Générer une étude
    '----------------------------------------------------------------------------------------
    Public Sub Etude_Generer(ByVal p_EtudeElnovia As claEtudeElnovia, ByRef p_Dialogue As claDialogue)
        'Appel service

        Dim v_Num_Etat As Short = 0
        Dim v_Msg As String = ""
        Dim v_PathVoluEdit As String

        ' Same takeover of the study and configuration lookup as in Standard_Generer.
        _EtudeElnovia = p_EtudeElnovia
        _RowConfig = _oBag.dsConfigElnovia.CONFIG_ELNOVIA.FindByNUM_CONFIG(_EtudeElnovia.NumConfig)

        ' Same reload-then-retry as in Standard_Generer, with the same codes 1020 and 1001.
        If _RowConfig Is Nothing Then
            v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible : Configuration %1 non trouvée", _EtudeElnovia.NumConfig)
            f_Console_Ecrire_Journal(v_Msg)

            v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Rechargement des configurations")
            f_Console_Ecrire_Journal(v_Msg)

            If Not Me.Charger_Dataset_Config() Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Erreur fichier config : %1", _Message)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1020 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_Dialogue.Message_Console = "[1020] " & v_Msg
                Return
            End If

            _RowConfig = _oBag.dsConfigElnovia.CONFIG_ELNOVIA.FindByNUM_CONFIG(_EtudeElnovia.NumConfig)
            If _RowConfig Is Nothing Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible : Configuration %1 non trouvée", _EtudeElnovia.NumConfig)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1001 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_Dialogue.Message_Console = "[1001] " & v_Msg
                Return
            End If
        End If

        ' In simulation the method returns right after the configuration lookup, without touching
        ' the CAD component, with fixed image names in VOLUEDIT_DIRECTORY: the PNG path is the key
        ' and the BMP path the value, and "IMG_VOLUEDIT" marks the deferred processing.
        If claGlobalInfo.ModeSimulation Then
            v_PathVoluEdit = IO.Path.Combine(_RowConfig.VOLUEDIT_DIRECTORY, "simulation.voluedit.png")
            p_Dialogue.Path_Image_Voluedit.Add(v_PathVoluEdit, IO.Path.Combine(_RowConfig.VOLUEDIT_DIRECTORY, "simulation.voluedit.bmp"))
            p_Dialogue.Traitement_Differe = "IMG_VOLUEDIT"
            Return
        End If


        ' Construction classe etude elnovia --------------------------------------------------------------
        Construire_Classe_Etude_Elnovia()

        ' Recherche de l'étude -------------------------------------------------------------------------

        ' chemin de l'étude dans le fichier de donnees XML
        If Rechercher_Emplacement_Etude(_EtudeElnovia.Path, _EtudeElnovia.FileNameAvecExt) Then

            ' Rebuilt from the name actually found, which replaces the guess made in
            ' Construire_Classe_Etude_Elnovia when the request had no extension: "BOX" found as
            ' "BOX.ARD" gives BOX.ARD.xml in XMLDATA_DIRECTORY.
            _EtudeElnovia.XMLFileNamePath = IO.Path.Combine(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.FileNameAvecExt & ".xml")
            _EtudeElnovia.FileNamePath = IO.Path.Combine(_EtudeElnovia.Path, _EtudeElnovia.FileNameAvecExt)

            f_Console_Ecrire_Trace("Début CadX.OpenDesign 2 : " & _EtudeElnovia.FileNamePath)
            Try
                ' A thrown exception gives ERROR_1015 and a non-zero return gives ERROR_1009.
                v_Num_Etat = _oCadx.OpenDesign(_EtudeElnovia.FileNamePath, False)
            Catch ex As Exception
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Erreur CadX OpenDesign Etude : %1", ex.Message)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1015 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_Dialogue.Message_Console = "[1015] " & v_Msg
                Return
            End Try

            f_Console_Ecrire_Trace("Fin   CadX.OpenDesign")
            If v_Num_Etat <> SUCCESS Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture de l'étude Elnovia %1 : %2", _EtudeElnovia.Name, _oCadx.GetErrorMsg)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1009 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_Dialogue.Message_Console = "[1009] " & v_Msg
                Return
            End If

            ' ****************** Début Fichier Données *****************
            Try
                ' Exceptions from the data file, the reference walk or the captures give
                ' ERROR_1010; errors the reference walk reports itself are already in the dialogue
                ' and throw nothing.
                Etude_Creer_Fichier_De_Donnees(p_Dialogue)
            Catch ex As Exception
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture de l'étude Elnovia %1 : Erreur interne %2", _EtudeElnovia.Name, ex.Message)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1010 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
                p_Dialogue.Message_Console = "[1010] " & v_Msg
            End Try
            ' ****************** Fin Fichier Données *****************

        Else
            ' Reached when the XML data, the index files and the directory search all failed; the
            ' message names both the study and the path last tried.
            v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "L'étude Elnovia %1 n'existe pas OU le service n'a pas accès à %2", _EtudeElnovia.Name, _EtudeElnovia.Path)
            p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1012 (", _oBag.f_ASCII_To_ANSI(v_Msg), ")")
            p_Dialogue.Message_Console = "[1012] " & v_Msg
        End If

    End Sub
    '----------------------------------------------------------------------------------------
    ' Création du fichier de données
    '----------------------------------------------------------------------------------------
    Private Sub Etude_Creer_Fichier_De_Donnees(ByRef p_dialogue As claDialogue)

        Dim v_FI_XML As IO.FileInfo

        ' The FileInfo is built before the load and save. Its times are first read in
        ' Etude_Creer_Donnees, before Save, so they describe the file as it stood before this run.
        v_FI_XML = New IO.FileInfo(_EtudeElnovia.XMLFileNamePath)

        f_Console_Ecrire_Trace("Construction fichier XML")
        ' A data-file name that resolves outside XMLDATA_DIRECTORY stops the whole step before
        ' anything is read or written; the caller's catch turns it into an internal-error reply.
        If Not Chemin_Dans_Repertoire(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.XMLFileNamePath) Then
            Throw New UnauthorizedAccessException(_EtudeElnovia.XMLFileNamePath)
        End If
        ' A fresh writer for each run, so no sections carry over from another study.
        _oXmlManager = New CalreVo.Kernel.claXmlIniManager

        ' The existing data file is read first, so sections rewritten by SetData replace their
        ' earlier content, while custom_fields is removed outright.
        _oXmlManager.Load_ThisPath(_EtudeElnovia.XMLFileNamePath)

        _oXmlManager.DeleteSection("custom_fields")

        'faire une seule fois
        _oXmlManager.SetValue("query", "design_id", _EtudeElnovia.FileNameSansExt)
        ' The query section records the design name without extension and the time of this run, in
        ' ISO form.
        _oXmlManager.SetValue("query", "query_datetime", CalreVo.Kernel.DateTimeTools.DateTimeToISO(Now))

        ' The file is saved only when the data build returns True; after a reference error the
        ' file on disk keeps its earlier content, although the images already written stay in
        ' place.
        If Etude_Creer_Donnees(v_FI_XML, p_dialogue) Then
            f_Console_Ecrire_Trace("Sauvegarde fichier XML")
            _oXmlManager.Save()
        Else
            f_Console_Ecrire_Trace("fichier XML NON sauvegardé")
        End If

        ' Cleared so no later call can write into a writer that belongs to a finished study.
        _oXmlManager = Nothing

    End Sub

    Private Function Etude_Creer_Donnees(ByVal p_fichierXML As IO.FileInfo, ByRef p_dialogue As claDialogue) As Boolean

        Dim v_Data As New Dictionary(Of String, String)
        Dim v_NbReferences As Integer = 0 'On démarre à 0 : Si 0, c'est que l'étude n'a pas de ref au sein d'elle-même
        Dim v_Image_Name As String = ""
        Dim v_Thumbnail_Name As String = ""
        Dim v_VoluEdit_Name_BMP As String = ""
        Dim v_VoluEdit_Name_PNG As String = ""
        Dim v_Type_Etude As String = ""
        Dim v_Design_Type As Integer = 0

        Dim v_CannelureV As String = ""
        Dim v_CoteExt As String = ""
        Dim v_NbPoses As Integer = 0

        Dim v_Laize_Brute As Integer 'LAIZE
        Dim v_Coupe_Brute As Integer 'COUPE
        Dim v_Surface_Brute As Integer
        Dim v_surface As Integer
        Dim v_surfacereelle As Integer
        Dim v_TauxSurface As Double = 0.0
        Dim v_TauxSurfaceReelle As Double = 0.0
        Dim v_Gutterx As Double = 0.0
        Dim v_Guttery As Double = 0.0


        ' Reset on every run. Design type 1 gives "ARD" and 3 gives "MFG" with Manufacturing set;
        ' any other value leaves the type empty and Manufacturing False.
        _EtudeElnovia.Manufacturing = False

        _oCadx.GetDesignType(v_Design_Type)

        Select Case v_Design_Type
            Case 1
                v_Type_Etude = "ARD"
            Case 3
                v_Type_Etude = "MFG"
                _EtudeElnovia.Manufacturing = True
                ' Etude_Capturer uses this name without extension to name the VoluEdit images of
                ' the layout and of each reference.
                _EtudeElnovia.Name_Manufacturing = _EtudeElnovia.FileNameSansExt
        End Select

        ' Capture d'écran
        Etude_Capturer(_EtudeElnovia.FileNameAvecExt, 0, v_Image_Name, v_Thumbnail_Name, v_VoluEdit_Name_PNG, v_VoluEdit_Name_BMP)

        ' A PNG name exists only when the configuration asks for VoluEdit images; the pair is
        ' passed to the client for deferred processing.
        If v_VoluEdit_Name_PNG.Length > 0 Then
            p_dialogue.Path_Image_Voluedit.Add(v_VoluEdit_Name_PNG, v_VoluEdit_Name_BMP) 'à transmettre au client
            p_dialogue.Traitement_Differe = "IMG_VOLUEDIT"
        End If

        ' on récupère le nombre de références contenues dans le fichier Etude
        v_NbReferences = Val(Etude_Lire_donnee("N", "#NDESIGNS"))

        ' GRAIN and SIDE of the open layout, already turned into the "0"/"1" values written below.
        Traduire_Donnees(v_CannelureV, v_CoteExt)


        ' ****************** Début Laize brute, coupe brute, surface *****************
        v_Laize_Brute = Val(Etude_Lire_donnee("N", "#SHTSIZEWG"))
        v_Coupe_Brute = Val(Etude_Lire_donnee("N", "#SHTSIZEXG"))
        ' Gross sheet area, width times cut; for example 1000 by 800 gives 800000.
        v_Surface_Brute = v_Laize_Brute * v_Coupe_Brute
        v_surface = Val(Etude_Lire_donnee("N", "#AREA"))
        v_surfacereelle = Val(Etude_Lire_donnee("N", "#AREAH"))
        ' Waste rates are computed only when the divisor is non-zero and otherwise stay 0.0. With
        ' gross 800000 and net 600000 the first is 0.25; with net 600000 and real 540000 the
        ' second is 0.1.
        If v_Surface_Brute <> 0 Then v_TauxSurface = (v_Surface_Brute - v_surface) / v_Surface_Brute
        If v_surface <> 0 Then v_TauxSurfaceReelle = (v_surface - v_surfacereelle) / v_surface
        v_NbPoses = Val(Etude_Lire_donnee("N", "#NUP"))
        v_Gutterx = Val(Etude_Lire_donnee("N", "#GUTTERX"))
        v_Guttery = Val(Etude_Lire_donnee("N", "#GUTTERY"))
        ' Without embedded references the layout has no spacing between items, so both gutters are
        ' written as 0.
        If v_NbReferences = 0 Then
            v_Gutterx = 0.0
            v_Guttery = 0.0
        End If

        ' ****************** Fin Laize brute, coupe brute, surface *****************

        v_Data.Clear()
        ' The dictionary holds strings: Integer and Double values added below are converted with
        ' the current culture, unlike the dotted text from Etude_Lire_donnee, and Add throws on a
        ' repeated key.
        v_Data.Add("design_file_name", _EtudeElnovia.FileNameAvecExt)
        v_Data.Add("design_path", _EtudeElnovia.Path)
        v_Data.Add("design_type", v_Type_Etude)
        v_Data.Add("design_etude_standard", _EtudeElnovia.TypeEtude)
        v_Data.Add("design_creation_datetime", CalreVo.Kernel.DateTimeTools.DateTimeToISO(p_fichierXML.CreationTime))
        v_Data.Add("design_update_datetime", CalreVo.Kernel.DateTimeTools.DateTimeToISO(p_fichierXML.LastWriteTime))

        v_Data.Add("image_file_name", v_Image_Name)
        v_Data.Add("thumbnail_file_name", v_Thumbnail_Name)
        v_Data.Add("image_path", _RowConfig.IMAGE_DIRECTORY)

        v_Data.Add("part_number", "")
        v_Data.Add("revision", _oCadx.GetDesignRevision().ToString)
        ' Read back next time by Rechercher_Etude_Dans_Donnees_XML to know how many design_data
        ' sections to scan.
        v_Data.Add("nb_references", v_NbReferences)

        ' Quote fields are written only for quoted standards, matching the request values used to
        ' build the file name.
        If _EtudeElnovia.Cotations Then v_Data.Add("standard.devis", _EtudeElnovia.Devis)
        If _EtudeElnovia.Cotations Then v_Data.Add("standard.sous_devis", _EtudeElnovia.Sous_Devis)
        If _EtudeElnovia.Cotations Then v_Data.Add("standard.entite", _EtudeElnovia.Entite)

        v_Data.Add("cannelure_verticale", v_CannelureV)
        v_Data.Add("cote_exterieur_visible", v_CoteExt)

        v_Data.Add("unite", Etude_Lire_donnee("A", "#UNITAB$"))
        v_Data.Add("laize_brute", v_Laize_Brute)
        v_Data.Add("coupe_brute", v_Coupe_Brute)

        v_Data.Add("couteau_a_couteau_en_x", Etude_Lire_donnee("N", "#CUTSIZEX"))
        v_Data.Add("couteau_a_couteau_en_y", Etude_Lire_donnee("N", "#CUTSIZEY"))

        v_Data.Add("laize_nette", Etude_Lire_donnee("N", "#MANSIZEWG"))
        v_Data.Add("coupe_nette", Etude_Lire_donnee("N", "#MANSIZEXG"))
        ' BDD$ may carry the "not found" note added by Standard_Generer when the requested board
        ' was unknown.
        v_Data.Add("code_qualite_carton_elnovia", Etude_Lire_donnee("A", "BRD$"))
        v_Data.Add("lib_qualite_carton_elnovia", Etude_Lire_donnee("A", "BDD$"))
        v_Data.Add("nb_poses", v_NbPoses)

        'Permet de gérer un trou U+C37, L+R
        If v_NbPoses > 0 Then
            ' Row and column counts are read only when the number of items is positive; otherwise
            ' "0" is written without asking the component.
            v_Data.Add("nb_rangs_poussee", Etude_Lire_donnee("N", "#NBACK"))
            v_Data.Add("nb_colonnes", Etude_Lire_donnee("N", "#NCROSS"))
        Else
            v_Data.Add("nb_rangs_poussee", "0")
            v_Data.Add("nb_colonnes", "0")
        End If

        ' Integer values as computed above, so fractions of area have already been rounded away.
        v_Data.Add("surface_nette", v_surface)
        v_Data.Add("pourcentage_gache_surface_nette", Etude_Lire_donnee("N", "#WASTESHT"))
        v_Data.Add("surface_nette_reelle", v_surfacereelle)
        v_Data.Add("pourcentage_gache_surface_nette_reelle", Etude_Lire_donnee("N", "#WASTEHSHT"))
        v_Data.Add("surface_brute", v_Surface_Brute)
        v_Data.Add("longueur_filets_coupant", Etude_Lire_donnee("N", "LENTYPE(1)"))
        v_Data.Add("longueur_all_rules", Etude_Lire_donnee("N", "#LENRULE"))
        v_Data.Add("longueur_all_rules_expanded", Etude_Lire_donnee("N", "#LENRULEEXP"))
        v_Data.Add("longueur_insolation", Etude_Lire_donnee("N", "#DIEBLEN"))
        v_Data.Add("longueur_couteaux", Etude_Lire_donnee("N", "#LENCHOP"))
        v_Data.Add("longueur_pelliculage", Etude_Lire_donnee("N", "#LENSTRIP"))
        v_Data.Add("prise_de_pinces", Etude_Lire_donnee("N", "#SHTTRIMT"))
        v_Data.Add("fin_de_pression", Etude_Lire_donnee("N", "#SHTTRIMB"))
        v_Data.Add("blanc_cote_gauche", Etude_Lire_donnee("N", "#SHTTRIML"))
        v_Data.Add("blanc_cote_droit", Etude_Lire_donnee("N", "#SHTTRIMR"))
        v_Data.Add("espace_entre_poses_en_x", v_Gutterx)
        v_Data.Add("espace_entre_poses_en_y", v_Guttery)
        v_Data.Add("double_coupe", Etude_Lire_donnee("N", "#DKNIFE"))
        v_Data.Add("taux_dechet_article", v_TauxSurface)
        v_Data.Add("taux_dechet_client", v_TauxSurfaceReelle)

        ' ****************** Début Champs Paramétrables *****************
        Etude_Creer_Champs_Parametrables(True, v_Data)
        ' ****************** Fin Champs Paramétrables *****************

        _oXmlManager.SetData("layout_data", "0", v_Data)

        ' création des références
        If v_NbReferences = 0 Then
            ' With no embedded references the layout itself is written as reference 1, with its
            ' own path, name, images and item count, so design_data always holds at least one
            ' section while nb_references stays 0.
            Etude_Creer_Reference(1, _EtudeElnovia.Path, _EtudeElnovia.FileNameAvecExt, v_Image_Name, v_Thumbnail_Name, v_NbPoses)
            Return True
        Else
            ' The walk starts in the study's own folder.
            _Design_ARD_Path = _EtudeElnovia.Path
            ' Its result decides whether the data file is saved.
            Return Etude_Parcourir_References(v_NbReferences, p_dialogue)
        End If


    End Function

    Private Function Etude_Parcourir_References(ByVal p_NbReferences As Integer, ByRef p_Dialogue As claDialogue) As Boolean

        ' Working values for one reference; each pass overwrites them, and v_OK becomes False at
        ' the first error.
        Dim v_Num_Reference As Integer = 0
        Dim v_Design_Name_ARD As String = ""
        Dim v_Design_Path_ARD As String = ""
        Dim v_Design_Full_Name_Path As String = ""
        Dim v_Image_Name As String = ""
        Dim v_Thumbnail_Name As String = ""
        Dim v_Nb_Poses As Integer = 0
        Dim v_Found As Boolean = False
        Dim v_Message As String = ""
        Dim v_Num_Etat As Short
        Dim v_VoluEdit_Name_BMP As String = ""
        Dim v_VoluEdit_Name_PNG As String = ""
        Dim v_OK As Boolean = True

        'On positionne sur chaque design et on traite
        For v_Num_Reference = 1 To p_NbReferences

            ' Selects reference n inside the open study; the #W$ and #NUPD reads that follow are
            ' taken as that reference's file name and item count.
            If _oCadx.SetCodeForEmbDesign(v_Num_Reference, True) <> SUCCESS Then
                v_Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Positionnement sur la référence %1 de l'étude Elnovia : %2", v_Num_Reference, _oCadx.GetErrorMsg)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1003 (", _oBag.f_ASCII_To_ANSI(v_Message), ")")
                p_Dialogue.Message_Console = "[1003] " & v_Message
                v_OK = False
                Exit For
            End If

            v_Found = False

            ' Upper-cased; the same form is written as design_ard_file_name, so later runs find it
            ' as a key in _ARD_Files, while the index lookups lower-case it themselves.
            v_Design_Name_ARD = Etude_Lire_donnee("A", "#W$").ToUpper

            'Veut dire qu'il y a plusieurs poses dans le design (semble-t'il)
            v_Nb_Poses = Val(Etude_Lire_donnee("N", "#NUPD"))

            ' 'on regarde dans le repertoire de l'étude
            If _Design_ARD_Path.Length > 0 Then
                ' First place: the folder of the study or of the previous reference.
                If IO.File.Exists(IO.Path.Combine(_Design_ARD_Path, v_Design_Name_ARD)) Then
                    v_Design_Path_ARD = _Design_ARD_Path
                    v_Found = True
                    f_Console_Ecrire_Trace("Référence " & v_Num_Reference & " trouvée directement : " & v_Design_Path_ARD)
                End If
            End If


            If v_Found = False Then
                ' on regarde dans les ARD trouvés dans l'fichier XML 
                If _ARD_Files.TryGetValue(v_Design_Name_ARD, v_Design_Path_ARD) AndAlso v_Design_Path_ARD.Length > 0 AndAlso IO.File.Exists(IO.Path.Combine(v_Design_Path_ARD, v_Design_Name_ARD)) Then
                    v_Found = True
                    f_Console_Ecrire_Trace("Référence " & v_Num_Reference & " trouvée dans le tableau en mémoire : " & v_Design_Path_ARD)
                End If

                ' on regarde dans les indexations 
                If v_Found = False Then
                    ' Third place: the ARD index of this configuration. A failed lookup leaves the
                    ' path at ARD_ROOT_DIRECTORY, which is where the tree search below then
                    ' starts.
                    v_Design_Path_ARD = _RowConfig.ARD_ROOT_DIRECTORY        'répertoire de base des standards
                    v_Found = Rechercher_Etude_Dans_Indexation("ARD", v_Design_Path_ARD, v_Design_Name_ARD)
                    If v_Found Then f_Console_Ecrire_Trace("Référence " & v_Num_Reference & " trouvée dans les répertoires : " & v_Design_Path_ARD)
                End If

                ' on cherche dans toute l'arborescence au cas ou ce serait un design non listé dans un index
                If v_Found = False Then
                    ' Fourth place: a search of the whole tree under ARD_ROOT_DIRECTORY.
                    v_Found = Rechercher_Etude_Avec_Extension(v_Design_Path_ARD, v_Design_Name_ARD)
                End If

                ' Si non trouvé --> erreur
                If v_Found = False Then
                    v_Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Référence %1 introuvable de l'étude Elnovia : %2", v_Num_Reference, v_Design_Name_ARD)
                    p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1016 (", _oBag.f_ASCII_To_ANSI(v_Message), ")")
                    p_Dialogue.Message_Console = "[1016] " & v_Message
                    v_OK = False
                    Exit For
                Else
                    ' Only a reference found through steps two to four moves the starting folder
                    ' for the next reference.
                    _Design_ARD_Path = v_Design_Path_ARD
                End If

            End If


            v_Design_Full_Name_Path = IO.Path.Combine(v_Design_Path_ARD, v_Design_Name_ARD)

            f_Console_Ecrire_Trace("Début CadX.OpenDesign 3 : " & v_Design_Full_Name_Path)
            ' Opening the reference replaces the study in the component; there is no Try here, so
            ' an exception goes to the caller's catch as an internal error.
            v_Num_Etat = _oCadx.OpenDesign(v_Design_Full_Name_Path, False)

            f_Console_Ecrire_Trace("Fin   CadX.OpenDesign")
            If v_Num_Etat <> SUCCESS Then
                v_Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ouverture de la référence %1 de l'étude Elnovia : %2", v_Num_Reference, _oCadx.GetErrorMsg)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1017 (", _oBag.f_ASCII_To_ANSI(v_Message), ")")
                p_Dialogue.Message_Console = "[1017] " & v_Message
                v_OK = False
                Exit For
            End If

            ' Capture d'écran
            Etude_Capturer(v_Design_Name_ARD, v_Num_Reference, v_Image_Name, v_Thumbnail_Name, v_VoluEdit_Name_PNG, v_VoluEdit_Name_BMP)

            If v_VoluEdit_Name_PNG.Length > 0 Then
                p_Dialogue.Path_Image_Voluedit.Add(v_VoluEdit_Name_PNG, v_VoluEdit_Name_BMP)
                p_Dialogue.Traitement_Differe = "IMG_VOLUEDIT"
            End If

            ' Reads the reference's own values while it is the open design.
            Etude_Creer_Reference(v_Num_Reference, v_Design_Path_ARD, v_Design_Name_ARD, v_Image_Name, v_Thumbnail_Name, v_Nb_Poses)

            f_Console_Ecrire_Trace("Début CadX.OpenDesign 4 : " & _EtudeElnovia.FileNamePath)
            'Réouverture de l'étude, sinon ref suivantes écrasées
            If _oCadx.OpenDesign(_EtudeElnovia.FileNamePath, False) <> SUCCESS Then
                v_Message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Ré-Ouverture de l'étude Elnovia : %1", _oCadx.GetErrorMsg)
                p_Dialogue.Reponse_Serveur = String.Concat("ERROR_1018 (", _oBag.f_ASCII_To_ANSI(v_Message), ")")
                p_Dialogue.Message_Console = "[1018] " & v_Message
                v_OK = False
                Exit For
            End If
            f_Console_Ecrire_Trace("Fin   CadX.OpenDesign")
        Next

        ' False after the first error, whose text is already in the dialogue; the caller then
        ' skips saving the data file.
        Etude_Parcourir_References = v_OK

    End Function
    '----------------------------------------------------------------------------------------
    '
    '----------------------------------------------------------------------------------------
    Private Sub Etude_Creer_Reference(ByVal p_NumReference As Integer, ByVal p_Design_Path As String, ByVal p_Design_Name As String, ByVal p_Image_Name As String, ByVal p_Thumbnail_Name As String, ByVal p_Nb_Poses As Integer)

        Dim v_Data As New Dictionary(Of String, String)
        Dim v_CannelureV As String = ""
        Dim v_CoteExt As String = ""

        ' GRAIN and SIDE of the design currently open, which for a reference is the reference
        ' itself.
        Traduire_Donnees(v_CannelureV, v_CoteExt)

        v_Data.Clear()
        v_Data.Add("design_ard_file_name", p_Design_Name)
        v_Data.Add("design_ard_path", p_Design_Path)
        v_Data.Add("image_file_name", p_Image_Name)
        v_Data.Add("thumbnail_file_name", p_Thumbnail_Name)
        v_Data.Add("image_path", _RowConfig.IMAGE_DIRECTORY)

        v_Data.Add("part_number", "")
        ' Revision of the open design, so each reference carries its own.
        v_Data.Add("revision", _oCadx.GetDesignRevision().ToString)

        v_Data.Add("code_ecma_fefco", Etude_Lire_donnee("A", "#CFN$"))
        v_Data.Add("longueur", Etude_Lire_donnee("N", "L"))
        v_Data.Add("largeur", Etude_Lire_donnee("N", "W"))
        v_Data.Add("hauteur", Etude_Lire_donnee("N", "D"))
        ' Passed in by the caller: #NUPD of the reference, or #NUP of the layout when the study
        ' itself is written as reference 1.
        v_Data.Add("nb_poses", p_Nb_Poses)
        v_Data.Add("cannelure_verticale", v_CannelureV)
        v_Data.Add("cote_exterieur_visible", v_CoteExt)
        v_Data.Add("laize_nette", Etude_Lire_donnee("N", "#MANSIZEWG"))
        v_Data.Add("coupe_nette", Etude_Lire_donnee("N", "#MANSIZEXG"))
        v_Data.Add("surface_nette", Etude_Lire_donnee("N", "#AREA"))
        v_Data.Add("surface_nette_reelle", Etude_Lire_donnee("N", "#AREAH"))


        ' Appends the custom fields enabled for designs, with their own numbering starting at 1.
        Etude_Creer_Champs_Parametrables(False, v_Data)

        ' Section named after the reference number, 1 to n, which
        ' Rechercher_Etude_Dans_Donnees_XML reads back.
        _oXmlManager.SetData("design_data", p_NumReference, v_Data)

    End Sub

    Private Sub Etude_Creer_Champs_Parametrables(ByVal For_Layout As Boolean, ByRef p_Data As Dictionary(Of String, String))

        Dim v_dvConfig_Champs As New DataView
        Dim i_field As Integer = 0
        Dim v_RowChamp As dsConfigElnovia0.CONFIG_CHAMPSRow

        Dim v_NomSectionXML As String
        Dim v_dico_Elnovia As New Dictionary(Of Int16, String)

        Dim v_key_id As String = ""
        Dim v_key_val As String = ""
        Dim v_iidd As Int16 = 0
        Dim v_ichamp As String = ""
        Dim v_NbChamps As Integer
        Dim v_Msg As String = ""

        ' Number of user fields stored in the open design; each has a key ID and a text value read
        ' in the loop below.
        v_NbChamps = _oCadx.ReturnNumericVariable("DBREC.USRFD.NUM")

        For i_field = 1 To v_NbChamps

            v_key_id = "DBREC.USRFD.U" & i_field & ".KEYID"
            v_key_val = "DBREC.USRFD.U" & i_field & ".VAL$"

            v_iidd = _oCadx.ReturnNumericVariable(v_key_id)
            v_ichamp = _oCadx.ReturnTextVariable(v_key_val)
            ' Add throws when two user fields share a key ID; that exception reaches the generate
            ' method's catch and stops the data file.
            v_dico_Elnovia.Add(v_iidd, v_ichamp)

            If claGlobalInfo.ModeTrace Then
                v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Champ utilisateur No %1 : %2 = %3", i_field.ToString, v_iidd.ToString, v_ichamp)
                f_Console_Ecrire_Journal(v_Msg)
            End If
        Next

        ' Rows of the current configuration, sorted by NUM_ORDER, that are enabled for the layout
        ' or for a design: for configuration 3 and a layout the filter is "NUM_CONFIG = 3 AND
        ' FOR_LAYOUT = True".
        v_dvConfig_Champs.Table = _oBag.dsConfigElnovia.CONFIG_CHAMPS
        v_dvConfig_Champs.Sort = _oBag.dsConfigElnovia.CONFIG_CHAMPS.NUM_ORDERColumn.ColumnName
        v_dvConfig_Champs.RowFilter = _oBag.dsConfigElnovia.CONFIG_CHAMPS.NUM_CONFIGColumn.ColumnName & " = " & _RowConfig.NUM_CONFIG

        If For_Layout Then
            v_dvConfig_Champs.RowFilter &= " AND " & _oBag.dsConfigElnovia.CONFIG_CHAMPS.FOR_LAYOUTColumn.ColumnName & " = True"
        Else
            v_dvConfig_Champs.RowFilter &= " AND " & _oBag.dsConfigElnovia.CONFIG_CHAMPS.FOR_DESIGNColumn.ColumnName & " = True"
        End If

        ' The count goes in before the fields, so a reader knows how many name/value/zone triplets
        ' follow.
        p_Data.Add("custom_field_number", v_dvConfig_Champs.Count)

        For j As Integer = 0 To v_dvConfig_Champs.Count - 1

            v_RowChamp = v_dvConfig_Champs.Item(j).Row

            ' A non-zero ID_ELNOVIA takes the value from the user fields, or an empty value with a
            ' journal line if absent. Zero reads CODE_ELNOVIA as a design code instead.
            If v_RowChamp.ID_ELNOVIA <> 0 Then
                If Not v_dico_Elnovia.TryGetValue(v_RowChamp.ID_ELNOVIA, v_ichamp) Then
                    v_ichamp = ""
                    v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Champ utilisateur non trouvé : %1", v_RowChamp.ID_ELNOVIA.ToString)
                    f_Console_Ecrire_Journal(v_Msg)
                End If
            Else
                v_ichamp = Etude_Lire_donnee_Parametrable(v_RowChamp.CODE_ELNOVIA)
            End If

            ' Numbered by position in the sorted view, starting at 1: the second row gives
            ' custom_field_2_name, custom_field_2_value and custom_field_2_zone_volume.
            v_NomSectionXML = "custom_field_" & (j + 1) & "_"

            p_Data.Add(v_NomSectionXML & "name", v_RowChamp.NOM_CHAMP)
            p_Data.Add(v_NomSectionXML & "value", v_ichamp)
            p_Data.Add(v_NomSectionXML & "zone_volume", v_RowChamp.ZONE_VOLUME)
        Next

    End Sub
    '----------------------------------------------------------------------------------------
    '
    '----------------------------------------------------------------------------------------
    Public Function Etude_Lire_donnee_Parametrable(ByVal p_Code_Donnee As String) As String
        Dim v_Type_Donnee As String = "A"
        Dim v_keyvalue() As String
        Dim v_Type As String
        ' A code of the form "CODE:num" is read as a number and "CODE:txt", or any other suffix,
        ' as text; without a colon, or with more than one so the split gives other than two parts,
        ' the whole string is read as a text code. For example "#AREA:num" reads #AREA as a
        ' number.
        If p_Code_Donnee.Contains(":") Then
            v_keyvalue = p_Code_Donnee.Split(CChar(":"))
            If v_keyvalue.Length = 2 Then
                p_Code_Donnee = v_keyvalue(0)
                v_Type = v_keyvalue(1).ToLower
                Select Case v_Type
                    Case "num"
                        v_Type_Donnee = "N"
                    Case "txt"
                        v_Type_Donnee = "A"
                    Case Else
                        v_Type_Donnee = "A"
                End Select
            End If
        End If
        Return Etude_Lire_donnee(v_Type_Donnee, p_Code_Donnee)
    End Function


    Public Function Etude_Lire_donnee(ByVal p_Type_Donnee As String, ByVal p_Code_Donnee As String) As String

        Dim v_valeur_num As Double = 0.0
        Dim v_valeur_num_str As String = ""
        Dim v_valeur_str As String = ""

        Dim v_Result As String = ""

        Dim v_Msg As String = ""

        ' "N" reads a numeric code; any other type string reads a text code.
        Select Case p_Type_Donnee
            Case "N"
                If _oCadx.GetNumericCode(p_Code_Donnee, v_valeur_num) = SUCCESS Then
                    ' At least one integer digit, exactly three decimals and no group separator;
                    ' the comma swap makes the text independent of the culture's decimal
                    ' separator, so 1234.5 always gives "1234.500".
                    v_valeur_num_str = Format(v_valeur_num, "###########0.000")

                    v_Result = Replace(v_valeur_num_str, ",", ".")
                Else
                    ' A missing code gives an empty string plus a journal line, never an
                    ' exception; numeric callers then see 0 through Val.
                    v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Donnée paramètrable numérique non trouvée : %1", p_Code_Donnee)
                    f_Console_Ecrire_Journal(v_Msg)
                End If
            Case Else
                If _oCadx.GetTextCode(p_Code_Donnee, v_valeur_str) = SUCCESS Then
                    v_Result = v_valeur_str
                Else
                    v_Msg = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Donnée paramètrable texte non trouvée : %1", p_Code_Donnee)
                    f_Console_Ecrire_Journal(v_Msg)
                End If
        End Select

        Return v_Result

    End Function
    '----------------------------------------------------------------------------------------
    ' 
    '----------------------------------------------------------------------------------------
    Private Sub Traduire_Donnees(ByRef p_Cann_Verticale As String, ByRef p_Cote_Exterieur As String)
        ' Both values are read as text and turned into client flags below.
        p_Cann_Verticale = Etude_Lire_donnee("A", "GRAIN")
        p_Cote_Exterieur = Etude_Lire_donnee("A", "SIDE")

        ' Only the text "1" keeps the grain flag at 1; any other value, including an empty one for
        ' a missing code, gives "0".
        If p_Cann_Verticale = "1" Then
            p_Cann_Verticale = "1" 'aligné avec le standard
        Else
            p_Cann_Verticale = "0"
        End If

        ' The side flag is inverted: "1" becomes "0" and anything else, including an empty value,
        ' becomes "1".
        If p_Cote_Exterieur = "1" Then
            p_Cote_Exterieur = "0" ' non visible = 0
        Else
            p_Cote_Exterieur = "1" 'visible = 1
        End If
    End Sub
    '----------------------------------------------------------------------------------------
    ' Rechercher l'emplacement d'une étude standard
    ' Paramètre :       Chemin du fichier à rechercher
    '                   Entrée : Chemin source
    '                   Sortie : Chemin cible
    '                   Nom fichier (pas d'extension en entrée)
    '                   Sortie nom fichier + extension
    ' Retourne :        True si trouvé
    '                   False si non trouvé
    Private Function Rechercher_Emplacement_Standard(ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean
        ' Tried in order: the standard's previous XML data, the STD index of this configuration,
        ' then a tree search. Standard names already end in .ARD, so the STD index is held in the
        ' ARD cache and alternating with the ARD index reloads it.
        Dim v_Found As Boolean = False

        'Dans le fichier XML
        v_Found = Rechercher_Etude_Dans_Donnees_XML(p_Design_Path, p_Design_Name)

        ' Dans les index
        If Not v_Found Then
            v_Found = Rechercher_Etude_Dans_Indexation("STD", p_Design_Path, p_Design_Name)
        End If

        'Dans le répertoire standard
        If Not v_Found Then
            ' The path is reset here because the XML step assigns the directory it read even when
            ' the file was not found there.
            p_Design_Path = _RowConfig.STD_ROOT_DIRECTORY        'répertoire de base des standards
            v_Found = Rechercher_Etude_Avec_Extension(p_Design_Path, p_Design_Name)
        End If

        Return v_Found

    End Function
    '----------------------------------------------------------------------------------------
    ' Rechercher l'emplacement d'une étude
    ' Paramètre :       Chemin du fichier à rechercher
    '                   Entrée : Chemin source
    '                   Sortie : Chemin cible
    '                   Nom fichier (pas d'extension en entrée)
    '                   Sortie nom fichier + extension
    ' Retourne :        True si trouvé
    '                   False si non trouvé
    Private Function Rechercher_Emplacement_Etude(ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean
        ' After the XML data, the extension of the name decides where to look: .MFG and .ARD each
        ' use their own index and root, and a name without either tries the MFG and ARD indexes
        ' and then both roots.
        Dim v_Found As Boolean = False

        'Dans le fichier XML
        f_Console_Ecrire_Trace("Avant recherche dans fichier XML : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
        v_Found = Rechercher_Etude_Dans_Donnees_XML(p_Design_Path, p_Design_Name)
        f_Console_Ecrire_Trace("Après recherche dans fichier XML : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
        If Not v_Found Then
            ' Extension_Automatique has already added an extension when exactly one search flag is
            ' set, so Case Else covers names left bare.
            Select Case IO.Path.GetExtension(p_Design_Name).ToUpper
                Case ".MFG"
                    ' Dans l'index .MFG
                    f_Console_Ecrire_Trace("Avant recherche dans indexation : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    v_Found = Rechercher_Etude_Dans_Indexation("MFG", p_Design_Path, p_Design_Name)
                    f_Console_Ecrire_Trace("Après recherche dans indexation : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    If Not v_Found Then
                        'Dans le répertoire .MFG
                        p_Design_Path = _RowConfig.MFG_ROOT_DIRECTORY        'répertoire de base des MFG
                        f_Console_Ecrire_Trace("Avant recherche dans répertoire MFG : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                        v_Found = Rechercher_Etude_Avec_Extension(p_Design_Path, p_Design_Name)
                        f_Console_Ecrire_Trace("Après recherche dans répertoire MFG : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    End If
                Case ".ARD"

                    ' Dans l'index .ARD
                    f_Console_Ecrire_Trace("Avant recherche dans indexation : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    v_Found = Rechercher_Etude_Dans_Indexation("ARD", p_Design_Path, p_Design_Name)
                    f_Console_Ecrire_Trace("Après recherche dans indexation : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    If Not v_Found Then
                        'Dans le répertoire .ARD
                        p_Design_Path = _RowConfig.ARD_ROOT_DIRECTORY        'répertoire de base des ARD
                        f_Console_Ecrire_Trace("Avant recherche dans répertoire ARD : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                        v_Found = Rechercher_Etude_Avec_Extension(p_Design_Path, p_Design_Name)
                        f_Console_Ecrire_Trace("Après recherche dans répertoire ARD : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    End If

                Case Else
                    ' Dans l'index
                    f_Console_Ecrire_Trace("Avant recherche dans indexation : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    v_Found = Rechercher_Etude_Dans_Indexation("", p_Design_Path, p_Design_Name)
                    f_Console_Ecrire_Trace("Après recherche dans indexation : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    If Not v_Found Then
                        'Dans les répertoires .MFG et .ARD
                        f_Console_Ecrire_Trace("Avant recherche dans répertoire MFG/ARD : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                        ' Takes its roots from the configuration itself and sets both path and
                        ' name on success.
                        v_Found = Rechercher_Etude_Sans_Extension(p_Design_Path, p_Design_Name)
                        f_Console_Ecrire_Trace("Après recherche dans répertoire MFG/ARD : " & Now.Minute & ":" & Now.Second & "'" & Now.Millisecond)
                    End If
            End Select
        End If

        Return v_Found
    End Function
    '----------------------------------------------------------------------------------------
    'Rechercher l'ensemble des fichiers ard
    '----------------------------------------------------------------------------------------
    Private Function Rechercher_Etude_Dans_Donnees_XML(ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean

        Dim v_Design_Path As String = ""
        Dim v_Design_Name As String = ""
        Dim v_Nombre_Design As Integer
        Dim v_StrNbRef As String = ""
        Dim v_oXmlManagerRead As CalreVo.Kernel.claXmlIniManager
        Dim v_DicData As Dictionary(Of String, String)
        Dim v_NumRef As Integer

        Dim v_Found As Boolean = False

        ' The previous data file is used only when it exists and lies inside XMLDATA_DIRECTORY;
        ' otherwise the method reports not found and leaves both arguments unchanged.
        If IO.File.Exists(_EtudeElnovia.XMLFileNamePath) AndAlso Chemin_Dans_Repertoire(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.XMLFileNamePath) Then

            ' récupération des différents répertoires ARD dans le fichier XML s'il existe ! Evite parcours d'arbo.
            v_oXmlManagerRead = New CalreVo.Kernel.claXmlIniManager
            v_oXmlManagerRead.Load_ThisPath(_EtudeElnovia.XMLFileNamePath)

            ' The layout section holds the design's stored name and folder from the last run.
            v_DicData = v_oXmlManagerRead.GetData("layout_data", "0")

            ' For a quoted standard the data file is named after the quote, so the requested
            ' standard name is kept and only the stored folder is reused.
            If _EtudeElnovia.Standard And _EtudeElnovia.Cotations Then
                v_Design_Name = p_Design_Name
            Else
                If Not v_DicData.TryGetValue("design_file_name", v_Design_Name) Then
                    v_Design_Name = ""
                End If
            End If

            If Not v_DicData.TryGetValue("design_path", v_Design_Path) Then
                v_Design_Path = ""
            End If
            ' The stored folder is returned even when the check below fails, which is why later
            ' steps reset the path before searching.
            p_Design_Path = v_Design_Path

            ' Found only when the stored folder is not empty, the file exists there, and the
            ' combined path stays inside that folder.
            If v_Design_Path.Length > 0 AndAlso IO.File.Exists(IO.Path.Combine(v_Design_Path, v_Design_Name)) AndAlso Chemin_Dans_Repertoire(v_Design_Path, IO.Path.Combine(v_Design_Path, v_Design_Name)) Then

                p_Design_Name = v_Design_Name
                v_Found = True

            End If

            If v_Found Then

                If Not v_DicData.TryGetValue("nb_references", v_StrNbRef) Then
                    v_StrNbRef = "0"
                End If
                ' Val gives 0 for a missing or non-numeric count, so no design_data section is
                ' read.
                v_Nombre_Design = Val(v_StrNbRef)

                ' The reference map is rebuilt only here, after the study is found.
                _ARD_Files.Clear()
                v_DicData.Clear()

                For v_NumRef = 1 To v_Nombre_Design

                    ' Sections are named "1" to n, as written by Etude_Creer_Reference.
                    v_DicData = v_oXmlManagerRead.GetData("design_data", v_NumRef.ToString)

                    If Not v_DicData.TryGetValue("design_ard_file_name", v_Design_Name) Then
                        v_Design_Name = ""
                    End If

                    If Not v_DicData.TryGetValue("design_ard_path", v_Design_Path) Then
                        v_Design_Path = ""
                    End If

                    ' Entries whose file no longer exists in the stored folder are left out, so
                    ' the reference walk goes on to the index and tree search for them.
                    If v_Design_Path.Length > 0 AndAlso IO.File.Exists(IO.Path.Combine(v_Design_Path, v_Design_Name)) Then
                        ' Keyed by file name, mapping to the directory. When two references in
                        ' the file name the same design, the last directory is kept.
                        _ARD_Files(v_Design_Name) = v_Design_Path
                    End If


                Next

            End If

            v_oXmlManagerRead = Nothing

        End If

        If v_Found Then
            f_Console_Ecrire_Trace("Etude trouvée dans fichier XML : " & p_Design_Path & "\" & p_Design_Name)
        Else
            f_Console_Ecrire_Trace("Etude non trouvée dans fichier XML : " & p_Design_Path & "\" & p_Design_Name)
        End If

        Return v_Found

    End Function
    '----------------------------------------------------------------------------------------
    ' Indexation des fichiers
    '----------------------------------------------------------------------------------------
    Private Function Rechercher_Etude_Dans_Indexation(ByVal p_Extension As String, ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean

        Dim v_Design_Name_MFG As String = ""
        Dim v_Design_Name_ARD As String = ""
        Dim v_Design_Name_Index As String = ""
        Dim v_FilePath_XML As String = ""
        Dim v_Found As Boolean = False

        ' With an extension the index file is "index.<ext>.<NumConfig>.xml" in the configuration
        ' directory, for example index.ARD.2.xml, and the name is used as given.
        If p_Extension.Length > 0 Then

            v_Design_Name_Index = "index." & p_Extension & "." & _EtudeElnovia.NumConfig & ".xml"
            v_FilePath_XML = IO.Path.Combine(_oBag.GlobalSettings.Elnovia_Config_Directory, v_Design_Name_Index)
            v_Found = Rechercher_Etude_Dictionnaire_Indexation(v_FilePath_XML, p_Design_Path, p_Design_Name)

        Else

            ' A bare name is tried as name.MFG in the MFG index, then as name.ARD in the ARD
            ' index; the extension is added to p_Design_Name only when that lookup succeeds.
            v_Design_Name_Index = "index.MFG." & _EtudeElnovia.NumConfig & ".xml"
            v_FilePath_XML = IO.Path.Combine(_oBag.GlobalSettings.Elnovia_Config_Directory, v_Design_Name_Index)
            v_Design_Name_MFG = p_Design_Name & ".MFG"

            v_Found = Rechercher_Etude_Dictionnaire_Indexation(v_FilePath_XML, p_Design_Path, v_Design_Name_MFG)
            If Not v_Found Then

                v_Design_Name_Index = "index.ARD." & _EtudeElnovia.NumConfig & ".xml"
                v_FilePath_XML = IO.Path.Combine(_oBag.GlobalSettings.Elnovia_Config_Directory, v_Design_Name_Index)
                v_Design_Name_ARD = p_Design_Name & ".ARD"

                v_Found = Rechercher_Etude_Dictionnaire_Indexation(v_FilePath_XML, p_Design_Path, v_Design_Name_ARD)
                If v_Found Then p_Design_Name = v_Design_Name_ARD
            Else
                p_Design_Name = v_Design_Name_MFG
            End If
        End If

        If v_Found Then
            f_Console_Ecrire_Trace("Etude trouvée dans indexation : " & p_Design_Path & "\" & p_Design_Name)
        Else
            f_Console_Ecrire_Trace("Etude non trouvée dans indexation : " & p_Design_Path & "\" & p_Design_Name)
        End If

        Rechercher_Etude_Dans_Indexation = v_Found

    End Function
    '
    Private Function Rechercher_Etude_Dictionnaire_Indexation(ByVal p_FilePath_XML As String, ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean

        Dim v_Design_Path As String = ""
        Dim v_Found As Boolean = False

        ' The cache is chosen by the name's extension: .ARD uses the ARD cache and any other name
        ' the MFG cache.
        If IO.Path.GetExtension(p_Design_Name).ToUpper = ".ARD" Then


            ' The cache is loaded only when it belongs to another index file; this non-forced load
            ' always parses the file if it exists.
            If _Path_Dico_ARD <> p_FilePath_XML Then
                Charger_Dictionnaire_Indexation(p_FilePath_XML, p_Design_Name, False)
            End If

            If _Path_Dico_ARD = p_FilePath_XML Then
                ' Keys are compared in lower case. On a miss the index is reloaded in forced mode
                ' and searched once more, which finds designs added to an index rewritten since
                ' the last load.
                If Not _Dico_ARD.TryGetValue(p_Design_Name.ToLower, v_Design_Path) Then
                    Charger_Dictionnaire_Indexation(p_FilePath_XML, p_Design_Name, True)
                    If _Path_Dico_ARD = p_FilePath_XML Then
                        If Not _Dico_ARD.TryGetValue(p_Design_Name.ToLower, v_Design_Path) Then
                            v_Design_Path = ""
                        End If
                    End If
                End If
            End If

        Else

            If _Path_Dico_MFG <> p_FilePath_XML Then
                Charger_Dictionnaire_Indexation(p_FilePath_XML, p_Design_Name, False)
            End If

            ' Same load, lookup and forced-reload sequence as for ARD, on the MFG cache.
            If _Path_Dico_MFG = p_FilePath_XML Then
                If Not _Dico_MFG.TryGetValue(p_Design_Name.ToLower, v_Design_Path) Then
                    Charger_Dictionnaire_Indexation(p_FilePath_XML, p_Design_Name, True)
                    If _Path_Dico_MFG = p_FilePath_XML Then
                        If Not _Dico_MFG.TryGetValue(p_Design_Name.ToLower, v_Design_Path) Then
                            v_Design_Path = ""
                        End If
                    End If
                End If
            End If

        End If

        ' An index hit counts only if the file is still in the indexed directory; the caller's
        ' path changes only then.
        If v_Design_Path.Length > 0 AndAlso IO.File.Exists(IO.Path.Combine(v_Design_Path, p_Design_Name)) Then
            p_Design_Path = v_Design_Path
            v_Found = True
        End If


        Return v_Found

    End Function
    ' Charger un fichier xml d'indexation des designs
    Private Sub Charger_Dictionnaire_Indexation(ByVal p_FilePath_XML As String, ByVal p_Design_Name As String, ByVal p_Reload As Boolean)

        Dim v_Data As CalreVo.Kernel.claXmlIniManager
        Dim v_FI_XML As IO.FileInfo
        Dim v_Date_Fichier As DateTime

        ' A missing index file leaves both caches and their paths as they were.
        If IO.File.Exists(p_FilePath_XML) Then

            v_FI_XML = New IO.FileInfo(p_FilePath_XML)
            v_Date_Fichier = v_FI_XML.LastWriteTime

            ' A forced reload after a missed lookup happens only when the index file's last write
            ' time differs from the one stored for its cache. A file not rewritten since the last
            ' load is not reread.
            If (Not p_Reload) OrElse (p_Reload AndAlso v_Date_Fichier <> If(IO.Path.GetExtension(p_Design_Name).ToUpper = ".ARD", _Date_Fichier_Dico, _Date_Fichier_Dico_MFG)) Then

                v_Data = New CalreVo.Kernel.claXmlIniManager
                Try
                    ' A file that fails to load leaves the cache, its path and its date untouched.
                    v_Data.Load_ThisPath(p_FilePath_XML)
                Catch
                    v_Data = Nothing
                    Return
                End Try
                '-------------------------------------------------------------------------

                If IO.Path.GetExtension(p_Design_Name).ToUpper = ".ARD" Then

                    Try
                        ' The whole dictionary is replaced; if reading the section fails the path
                        ' is cleared, so the next lookup loads the file again.
                        _Dico_ARD = v_Data.GetDictionaryOfItemsInSection("index")
                        _Path_Dico_ARD = p_FilePath_XML
                    Catch ex As Exception
                        _Path_Dico_ARD = ""
                    End Try
                    ' Each cache keeps the last write time of the index it loaded.
                    _Date_Fichier_Dico = v_Date_Fichier

                Else

                    Try
                        _Dico_MFG = v_Data.GetDictionaryOfItemsInSection("index")
                        _Path_Dico_MFG = p_FilePath_XML
                    Catch ex As Exception
                        _Path_Dico_MFG = ""
                    End Try
                    _Date_Fichier_Dico_MFG = v_Date_Fichier

                End If

                ' Purge mémoire pour index. Car déjà chargé dans le dictionnaire
                v_Data = Nothing
            End If
        End If

    End Sub
    '----------------------------------------------------------------------------------------
    ' Etude_Rechercher_Avec_Extension
    ' Paramètres : Chemin du fichier à rechercher
    '              Entrée : Chemin source
    '              Sortie : Chemin cible
    '              Nom fichier (pas d'extension en entrée)
    '             Sortie nom fichier + extension
    ' Retourne : True si trouvé
    '           False si non trouvé
    Private Function Rechercher_Etude_Avec_Extension(ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean
        Dim v_Found As Boolean = False

        ' First the name is tried directly in the given folder; a hit there keeps the path
        ' unchanged and skips the tree search.
        If Not (IO.File.Exists(IO.Path.Combine(p_Design_Path, p_Design_Name)) AndAlso Chemin_Dans_Repertoire(p_Design_Path, IO.Path.Combine(p_Design_Path, p_Design_Name))) Then

            Try
                ' The name is used as a search pattern, so "*" or "?" in it match other files.
                ' The whole tree is listed before the first match is taken, and the order is
                ' not defined when several subfolders hold the name. A denied folder is skipped, and
                ' so is a match that ".." puts outside the folder searched; any other exception,
                ' such as an empty or missing root, counts as not found.
                Dim v_Files As New List(Of String)
                Lister_Fichiers(p_Design_Path, p_Design_Name, v_Files)
                For Each v_File As String In v_Files
                    ' The directory of the first match replaces the path; the name itself is left
                    ' unchanged.
                    p_Design_Path = IO.Path.GetDirectoryName(v_File)
                    v_Found = True
                    Exit For
                Next
            Catch ex As Exception
            End Try

        Else
            v_Found = True
        End If

        If v_Found Then
            f_Console_Ecrire_Trace("Etude trouvée dans répertoire : " & p_Design_Path & "\" & p_Design_Name)
        Else
            f_Console_Ecrire_Trace("Etude non trouvée dans répertoire : " & p_Design_Path & "\" & p_Design_Name)
        End If

        Return v_Found

    End Function

    ''' <summary>
    ''' Recursive listing: the matching files of a folder are added before its subfolders are
    ''' visited, so within one branch a shallower file comes first. A folder denied at either call
    ''' is skipped together with all its subfolders.
    ''' </summary>
    Private Sub Lister_Fichiers(ByVal p_Repertoire As String, ByVal p_Nom As String, ByVal p_Liste As List(Of String))
        Try
            ' Each match is kept only if its full path stays inside the folder being listed.
            p_Liste.AddRange(IO.Directory.GetFiles(p_Repertoire, p_Nom, IO.SearchOption.TopDirectoryOnly).Where(Function(v_Fichier) Chemin_Dans_Repertoire(p_Repertoire, v_Fichier)))
            For Each v_Sous_Repertoire As String In IO.Directory.GetDirectories(p_Repertoire)
                Lister_Fichiers(v_Sous_Repertoire, p_Nom, p_Liste)
            Next
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub
    '----------------------------------------------------------------------------------------
    ' Etude_Rechercher_Sans_Extension
    ' Paramètres : Chemin du fichier à rechercher
    '              Entrée : Chemin source
    '              Sortie : Chemin cible
    '              Nom fichier (pas d'extension en entrée)
    '             Sortie nom fichier + extension
    ' Retourne : True si trouvé
    '           False si non trouvé
    Private Function Rechercher_Etude_Sans_Extension(ByRef p_Design_Path As String, ByRef p_Design_Name As String) As Boolean

        Dim v_Design_Name_MFG As String = ""
        Dim v_Design_Name_ARD As String = ""
        Dim v_Design_Path_MFG As String = ""
        Dim v_Design_Path_ARD As String = ""
        Dim v_Found As Boolean = False

        ' The MFG name is searched under MFG_ROOT_DIRECTORY first; only if it is not found is the
        ' ARD name searched under ARD_ROOT_DIRECTORY, so MFG wins when both exist. "BOX" becomes
        ' "BOX.MFG" or "BOX.ARD".
        v_Design_Name_MFG = p_Design_Name & ".MFG"
        v_Design_Name_ARD = p_Design_Name & ".ARD"

        v_Design_Path_MFG = _RowConfig.MFG_ROOT_DIRECTORY
        v_Design_Path_ARD = _RowConfig.ARD_ROOT_DIRECTORY

        IO.Path.Combine(_RowConfig.MFG_ROOT_DIRECTORY, v_Design_Name_MFG)
        IO.Path.Combine(_RowConfig.ARD_ROOT_DIRECTORY, v_Design_Name_ARD)

        Dim v_Found_MFG As Boolean
        Dim v_Found_ARD As Boolean

        ' Searches on local copies of the roots, so the caller's path and name change only on
        ' success.
        v_Found_MFG = Rechercher_Etude_Avec_Extension(v_Design_Path_MFG, v_Design_Name_MFG)

        If Not v_Found_MFG Then
            v_Found_ARD = Rechercher_Etude_Avec_Extension(v_Design_Path_ARD, v_Design_Name_ARD)
            If v_Found_ARD Then
                p_Design_Path = v_Design_Path_ARD
                p_Design_Name = p_Design_Name & ".ARD"
            End If
        Else
            p_Design_Path = v_Design_Path_MFG
            p_Design_Name = p_Design_Name & ".MFG"
        End If

        Return v_Found_MFG Or v_Found_ARD
    End Function

    ''' <summary>
    ''' Adds .MFG or .ARD only when the name has neither and exactly one of MFG_SEARCH and
    ''' ARD_SEARCH is set: with MFG only, "BOX" becomes "BOX.MFG". With both or neither the name
    ''' comes back as it was.
    ''' </summary>
    Private Function Extension_Automatique(ByVal p_Design_Name As String)

        If IO.Path.GetExtension(p_Design_Name).ToUpper <> ".MFG" And IO.Path.GetExtension(p_Design_Name).ToUpper <> ".ARD" Then

            If _RowConfig.MFG_SEARCH And Not _RowConfig.ARD_SEARCH Then
                p_Design_Name &= ".MFG"
            ElseIf Not _RowConfig.MFG_SEARCH And _RowConfig.ARD_SEARCH Then
                p_Design_Name &= ".ARD"
            End If

        End If
        Return p_Design_Name

    End Function
    '----------------------------------------------------------------------------------------
    '
    '----------------------------------------------------------------------------------------
    Private Sub Etude_Capturer(ByVal p_Design_Name As String, ByVal p_NumReference As Integer, ByRef p_Image_Name As String, ByRef p_Thumbnail_Name As String, ByRef p_VoluEdit_Name_PNG As String, ByRef p_VoluEdit_Name_BMP As String)

        Dim v_dvConfig_Overlays As New DataView
        Dim v_RowOverlay As dsConfigElnovia0.CONFIG_OVERLAYSRow
        Dim v_Full_Name_Path As String = ""
        Dim v_Filename_Base As String = ""
        Dim v_Filename_Base_Etude As String = ""
        Dim v_Filename_Base_Devis As String = ""
        Dim v_ZoomType As Integer = 0

        Dim v_Serveur_Date As String = ""

        ' All output names start empty, so the caller's test on the PNG length is false when no
        ' VoluEdit image is made.
        v_Filename_Base = ""
        p_Image_Name = ""
        p_Thumbnail_Name = ""
        v_Filename_Base_Devis = ""
        p_VoluEdit_Name_BMP = ""
        p_VoluEdit_Name_PNG = ""

        'Calcul le nom des fichiers images
        If _EtudeElnovia.Etude Then

            ' For studies the base keeps the design's extension, while the VoluEdit base does not:
            ' with root "x.", "BOX.MFG" gives images "x.BOX.MFG.png", and manufacturing VoluEdit
            ' names "x.BOX" for the layout and "x.BOX.2" for reference 2.
            v_Filename_Base = _EtudeElnovia.BMPRacine & p_Design_Name

            If _EtudeElnovia.Manufacturing Then
                If p_NumReference = 0 Then
                    v_Filename_Base_Etude = _EtudeElnovia.BMPRacine & _EtudeElnovia.Name_Manufacturing
                Else
                    v_Filename_Base_Etude = _EtudeElnovia.BMPRacine & _EtudeElnovia.Name_Manufacturing & "." & p_NumReference
                End If
            Else

                v_Filename_Base_Etude = _EtudeElnovia.BMPRacine & IO.Path.GetFileNameWithoutExtension(p_Design_Name)
            End If
        Else
            ' With quotes, BMPRacine already holds the full base (see
            ' Construire_Classe_Etude_Elnovia). Without quotes, "standard." plus "BOX" gives
            ' "standard.BOX.png".
            If _EtudeElnovia.Cotations Then
                v_Filename_Base = _EtudeElnovia.BMPRacine
            Else
                v_Filename_Base = _EtudeElnovia.BMPRacine & IO.Path.GetFileNameWithoutExtension(p_Design_Name)
            End If

            ' For standards the VoluEdit name uses the same base as the images.
            v_Filename_Base_Etude = v_Filename_Base

        End If

        ' Three names are always derived from the base: full image, thumbnail and quote image.
        p_Thumbnail_Name = v_Filename_Base & ".thumbnail.png"
        p_Image_Name = v_Filename_Base & ".png"
        v_Filename_Base_Devis = v_Filename_Base & ".devis.png"

        ' All four image names, including the dimensions image, are checked before any file is
        ' written, so a name resolving outside IMAGE_DIRECTORY stops the capture with nothing
        ' saved.
        For Each v_Nom_Image As String In New String() {p_Image_Name, p_Thumbnail_Name, v_Filename_Base_Devis, v_Filename_Base & ".cotes.png"}
            v_Full_Name_Path = IO.Path.Combine(_RowConfig.IMAGE_DIRECTORY, v_Nom_Image)
            If Not Chemin_Dans_Repertoire(_RowConfig.IMAGE_DIRECTORY, v_Full_Name_Path) Then
                Throw New UnauthorizedAccessException(v_Full_Name_Path)
            End If
        Next

        ' The full-size image without dimensions is saved only when the configuration asks for it,
        ' at 1200 by 1200.
        If _RowConfig.IMAGE_WITHOUT_DIM Then
            v_Full_Name_Path = IO.Path.Combine(_RowConfig.IMAGE_DIRECTORY, p_Image_Name)
            f_Console_Ecrire_Trace("Début CadX.SaveAsBitmap : " & v_Full_Name_Path)
            _oCadx.SaveAsBitmap(2, v_Full_Name_Path, 1200, 1200, 5, , , 1, 100)
        End If

        v_Full_Name_Path = IO.Path.Combine(_RowConfig.IMAGE_DIRECTORY, p_Thumbnail_Name)
        f_Console_Ecrire_Trace("Fin   CadX.SaveAsBitmap")
        f_Console_Ecrire_Trace("Début CadX.SaveAsBitmap : " & v_Full_Name_Path)
        ' The thumbnail is always saved, at 160 by 160.
        _oCadx.SaveAsBitmap(2, v_Full_Name_Path, 160, 160, 5, , , 0, 100)
        f_Console_Ecrire_Trace("Fin   CadX.SaveAsBitmap")

        ' Le logo ne s'affiche pas dans la manufacturing
        v_Full_Name_Path = IO.Path.Combine(_RowConfig.IMAGE_DIRECTORY, v_Filename_Base_Devis)
        f_Console_Ecrire_Trace("Fin   CadX.SaveAsBitmap")
        f_Console_Ecrire_Trace("Début CadX.SaveAsBitmap : " & v_Full_Name_Path)
        ' The quote image is always saved, at 442 by 256.
        _oCadx.SaveAsBitmap(2, v_Full_Name_Path, 442, 256, 5, , , 0, 100)
        f_Console_Ecrire_Trace("Fin   CadX.SaveAsBitmap")


        ' Cotations
        If _EtudeElnovia.Etude Or _EtudeElnovia.Cotations Then

            v_dvConfig_Overlays.Table = _oBag.dsConfigElnovia.CONFIG_OVERLAYS
            v_dvConfig_Overlays.Sort = _oBag.dsConfigElnovia.CONFIG_OVERLAYS.CLASSE_OVERLAYColumn.ColumnName
            ' For configuration 2 and a study the filter reads "NUM_CONFIG = 2 AND TYPE_OVERLAY =
            ' 'ETU'".
            v_dvConfig_Overlays.RowFilter = _oBag.dsConfigElnovia.CONFIG_OVERLAYS.NUM_CONFIGColumn.ColumnName & " = " & _RowConfig.NUM_CONFIG _
                    & " AND " & _oBag.dsConfigElnovia.CONFIG_OVERLAYS.TYPE_OVERLAYColumn.ColumnName & " = '" & _EtudeElnovia.TypeEtude & "'"

            For v_ComptLayer As Integer = 0 To v_dvConfig_Overlays.Count - 1
                v_RowOverlay = v_dvConfig_Overlays.Item(v_ComptLayer).Row
                f_Console_Ecrire_Trace("Début CadX.SetOverlayClass")
                _oCadx.SetOverlayClass(v_RowOverlay.CLASSE_OVERLAY, 1)

            Next

            f_Console_Ecrire_Trace("Début CadX.PlotDesign")
            _oCadx.PlotDesign()

            v_Full_Name_Path = IO.Path.Combine(_RowConfig.IMAGE_DIRECTORY, v_Filename_Base & ".cotes.png")
            f_Console_Ecrire_Trace("Début CadX.SaveAsBitmap : " & v_Full_Name_Path)
            _oCadx.SaveAsBitmap(2, v_Full_Name_Path, 1200, 1200, 5, , , 1, 100)
            f_Console_Ecrire_Trace("Fin   CadX.SaveAsBitmap")

        End If

        ' Capture VoluEdit aux tailles VoluStyl50x50, 100x100
        If _RowConfig.VOLUEDIT_IMAGE Then

            ' An underscore followed by seventeen digits, down to milliseconds, makes each
            ' temporary PNG name distinct, while the BMP name in VOLUEDIT_DIRECTORY has no stamp
            ' and is the same for every run on one study.
            v_Serveur_Date = Now.ToString("_yyyyMMddHHmmssfff")
            p_VoluEdit_Name_PNG = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, v_Filename_Base_Etude & v_Serveur_Date & ".voluedit.png")
            p_VoluEdit_Name_BMP = IO.Path.Combine(_RowConfig.VOLUEDIT_DIRECTORY, v_Filename_Base_Etude & ".voluedit.bmp")
            If Not Chemin_Dans_Repertoire(My.Computer.FileSystem.SpecialDirectories.Temp, p_VoluEdit_Name_PNG) Then
                Throw New UnauthorizedAccessException(p_VoluEdit_Name_PNG)
            End If
            If Not Chemin_Dans_Repertoire(_RowConfig.VOLUEDIT_DIRECTORY, p_VoluEdit_Name_BMP) Then
                Throw New UnauthorizedAccessException(p_VoluEdit_Name_BMP)
            End If
            f_Console_Ecrire_Trace("Début CadX.SaveAsBitmap : " & p_VoluEdit_Name_PNG)
            If My.Computer.FileSystem.FileExists(p_VoluEdit_Name_PNG) Then My.Computer.FileSystem.DeleteFile(p_VoluEdit_Name_PNG)
            ' VOLUEDIT_WIDTH is used for both width and height, so the image is square.
            _oCadx.SaveAsBitmap(2, p_VoluEdit_Name_PNG, _RowConfig.VOLUEDIT_WIDTH, _RowConfig.VOLUEDIT_WIDTH, 5, , , 1, 100)
            f_Console_Ecrire_Trace("Fin   CadX.SaveAsBitmap")

        End If


    End Sub
    '----------------------------------------------------------------------------------------
    ' Construire classe Etude elnovia
    ' Etude_Construire_Fichier_Xml
    '----------------------------------------------------------------------------------------
    Private Sub Construire_Classe_Etude_Elnovia()

        Dim v_Devis As String = ""
        Dim v_Id_XML As String = ""
        Dim v_FilePathXML As String = ""

        ' For studies the extension, type and data file path are derived here, before the design
        ' is located.
        If _EtudeElnovia.Etude Then
            'Mettre à jour le filepath
            ' ETUDE ou MANUFACTURING
            _EtudeElnovia.FileNameAvecExt = Extension_Automatique(_EtudeElnovia.Name)
            _EtudeElnovia.FileNameSansExt = IO.Path.GetFileNameWithoutExtension(_EtudeElnovia.FileNameAvecExt)

            ' switch ARD / MFG
            _EtudeElnovia.TypeEtude = "ETU"

            ' With a known extension the data file is the design name plus ".xml". Without one,
            ' "<name>.MFG.xml" is used if present, otherwise "<name>.ARD.xml", whether or not that
            ' file exists.
            Select Case IO.Path.GetExtension(_EtudeElnovia.FileNameAvecExt).ToUpper
                Case ".MFG"
                    _EtudeElnovia.XMLFileNamePath = System.IO.Path.Combine(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.FileNameAvecExt & ".xml")
                Case ".ARD"
                    _EtudeElnovia.XMLFileNamePath = System.IO.Path.Combine(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.FileNameAvecExt & ".xml")
                Case Else
                    v_FilePathXML = System.IO.Path.Combine(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.FileNameSansExt & ".MFG.xml")
                    If Not System.IO.File.Exists(v_FilePathXML) Then
                        v_FilePathXML = System.IO.Path.Combine(_RowConfig.XMLDATA_DIRECTORY, _EtudeElnovia.FileNameSansExt & ".ARD.xml")
                    End If
                    _EtudeElnovia.XMLFileNamePath = v_FilePathXML

            End Select

        Else
            ' STANDARD
            _EtudeElnovia.TypeEtude = "STD"
            ' Standards always get the .ARD extension and type "STD".
            _EtudeElnovia.FileNameSansExt = _EtudeElnovia.Name
            _EtudeElnovia.FileNameAvecExt = _EtudeElnovia.Name & ".ARD"
            If _EtudeElnovia.Cotations Then
                ' The quote, sub-quote and entity are joined by dots: quote Q12, sub-quote 3 and
                ' entity 10 give image root "devis.Q12.3.10" and data file "devis.Q12.3.10.xml".
                v_Devis = _EtudeElnovia.Devis & "." & Format(_EtudeElnovia.Sous_Devis, "##0") & "." & Format(_EtudeElnovia.Entite, "##0")
                _EtudeElnovia.BMPRacine = "devis." & v_Devis
                v_Id_XML = "devis." & v_Devis & ".xml"
            Else
                ' Without quotes the image root is "standard." and the data file
                ' "standard.<name>.xml".
                _EtudeElnovia.BMPRacine = "standard."
                v_Id_XML = "standard." & _EtudeElnovia.FileNameSansExt & ".xml"
            End If
            _EtudeElnovia.XMLFileNamePath = System.IO.Path.Combine(_RowConfig.XMLDATA_DIRECTORY, v_Id_XML)
        End If

        f_Console_Ecrire_Trace("Chemin fichier XML : " & _EtudeElnovia.XMLFileNamePath)

    End Sub
    '----------------------------------------------------------------------------------------
    Private Sub f_Console_Ecrire_Journal(ByVal p_Message_Console As String)
        ' Journal lines are written whatever the trace mode, unlike f_Console_Ecrire_Trace.
        _oBag.Journal_AjouterInfo(p_Message_Console)
    End Sub

    ''' <summary>
    ''' Both paths are made absolute, which resolves any "..". The base gets a trailing separator so
    ''' "C:\Img" does not accept "C:\Images\a.png", and the test ignores case. An empty or null base
    ''' means the current directory, and the base path itself is not accepted.
    ''' </summary>
    Private Function Chemin_Dans_Repertoire(ByVal p_Repertoire As String, ByVal p_Chemin As String) As Boolean
        Dim v_Base As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(p_Repertoire), ".", p_Repertoire))
        Dim v_Chemin As String = IO.Path.GetFullPath(p_Chemin)
        If Not v_Base.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then v_Base &= IO.Path.DirectorySeparatorChar
        Return v_Chemin.StartsWith(v_Base, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub f_Console_Ecrire_Trace(ByVal p_Message_Console As String)
        ' Trace lines appear only in trace mode, indented by six spaces under the journal lines.
        If claGlobalInfo.ModeTrace Then
            _oBag.Journal_AjouterInfo("      " & p_Message_Console)
        End If
    End Sub
    '----------------------------------------------------------------------------------------

End Class
