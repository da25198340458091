Imports System.Drawing
Imports CalreVo.Kernel

''' <summary>
''' Turns one raw client request string into the server's reply on a claDialogue. It peels
''' fixed-width prefixes off Demande_Client layer by layer (protocol, encryption, software, request
''' code) and appends matching prefixes to Reponse_Serveur.
''' </summary>
Public Class claProtocoleServeurElnovia

#Region "Variables"

    ''' <summary>
    ''' Supplies localisation, the journal, the CAD-X component and the ASCII-to-ANSI conversion
    ''' used by every handler below.
    ''' </summary>
    Private _oBag As claBag
    Private _oLocal As ClaLocalisation

    ''' <summary>
    ''' Holds the licence collection, the console message queue and the code page; handlers read and
    ''' change its state directly.
    ''' </summary>
    Private _oServeurElnovia As claServeurElnovia

    'Cryptage
    Private _Cryptage As Boolean = False


    ''' <summary>
    ''' Overwritten with the client's 36-character GUID whenever a connection request passes its
    ''' 37-character check. Its first four characters also form half of the reply encryption key, so
    ''' an encrypted reply uses whatever value the last connection on this instance stored.
    ''' Format_Reponse_Serveur does not reset it.
    ''' </summary>
    Private _GUID As String = "dtc4e1d6dg5j1q98u1y6f1s872e1c6e6r2fe"
    ''' <summary>
    ''' Per-request state, reset at the start of Format_Reponse_Serveur; holds the two-character
    ''' protocol code of the current request.
    ''' </summary>
    Private _Code_Protocole As String = ""
    Private _Code_Logiciel As String = ""
    ''' <summary>
    ''' Read once in the constructor and echoed back by the server-information request.
    ''' </summary>
    Private _Numero_Version_Serveur As String
    Private _Numero_Update_Serveur As String

    'Buffer de connexion IP : Limiter la taille des messages
    Private _ctBufferSize As Integer = 1024


#End Region

#Region "NEW"

    ''' <summary>
    ''' The bag must already expose Local and GlobalInfo, since both are dereferenced here. The
    ''' version and update strings are captured now, so the server-information reply shows the
    ''' values present at construction.
    ''' </summary>
    Public Sub New(p_Bag As claBag, p_Serveur As claServeurElnovia)
        _oBag = p_Bag
        _oLocal = _oBag.Local

        _oServeurElnovia = p_Serveur

        _Numero_Version_Serveur = _oBag.GlobalInfo.Numero_Version_Serveur
        _Numero_Update_Serveur = _oBag.GlobalInfo.Numero_Update_Serveur

    End Sub

#End Region

#Region "FORMAT REPONSE SERVEUR : Procedure principale"

    Public Sub Format_Reponse_Serveur(ByRef p_Dialogue As claDialogue)

        Dim _msg As String = ""

        ' Clearing the three outputs first means every exit path leaves a defined reply. "?" stays
        ' the message level unless a handler sets another one, such as "I".
        p_Dialogue.Message_Console = ""
        p_Dialogue.Niveau_Message = "?"
        p_Dialogue.Reponse_Serveur = ""

        ' Clearing these stops a previous request's encryption flag or codes from carrying over
        ' into this one; _GUID is not reset here.
        _Code_Protocole = ""
        _Code_Logiciel = ""
        _Cryptage = False

        '-----------[ Vérifier la longueur minimum de la demande ]-------------
        If p_Dialogue.Demande_Client.Length < 10 Then
            ' Every error in this class follows the same pattern. The client gets "ERROR_nnn ("
            ' plus the message converted by f_ASCII_To_ANSI plus ")", while the console gets
            ' "[nnn] " plus the unconverted message. Ten characters is the smallest request
            ' accepted here, which guarantees that the two-character and four-character prefixes
            ' read next exist.
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Chaîne incomplète (%1)", p_Dialogue.Demande_Client)
            'Envoyer ERREUR & Message Console & Abandon
            p_Dialogue.Reponse_Serveur = "ERROR_616 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_Dialogue.Message_Console = "[616] " & _msg
            Exit Sub
        End If


        '-----------[ Code protocole ] -----------------------
        'Lire et retrancher les 2 premiers chiffres de la demande
        _Code_Protocole = p_Dialogue.Demande_Client.Substring(0, 2)
        ' Each layer removes the prefix it has consumed, so the next handler sees Demande_Client
        ' starting at its own field.
        p_Dialogue.Demande_Client = p_Dialogue.Demande_Client.Substring(2)

        ' Only protocol "03" is handled. For example, "03" + "0000" + "03" + "000" reaches the
        ' test request and produces "030000" + "03" + "000OK".
        Select Case _Code_Protocole
            Case "03" : f_protocole_03(p_Dialogue)


            Case Else
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Code Protocole inconnu (%1)", _Code_Protocole)
                'Envoyer ERREUR & Message Console & Abandon
                p_Dialogue.Reponse_Serveur = "ERROR_601 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_Dialogue.Message_Console = "[601] " & _msg
                Exit Sub
        End Select

    End Sub

#End Region

#Region "FORMAT REPONSE SERVEUR : Procedures client 2010"


    ''' <summary>
    ''' Protocol 03 layout after the protocol code: four encryption characters, then a two-character
    ''' software code (possibly encrypted), then the request. The reply starts with "03" plus the
    ''' same four encryption characters echoed back.
    ''' </summary>
    Private Sub f_protocole_03(ByRef p_Dialogue As claDialogue)

        Dim _msg As String = ""
        Dim _Err As String = ""

        '-----------[ Cryptage ] -----------------------

        'Lire les 4 caractères de cryptage
        _msg = p_Dialogue.Demande_Client.Substring(0, 4)
        ' A first character other than "0" turns encryption on for both the request and the reply.
        ' _msg keeps these four characters for the reply prefix.
        _Cryptage = Not _msg.StartsWith("0")
        ' On a decryption failure the helper has already written ERROR_617 into the dialogue, so
        ' leaving here also skips reply encryption.
        If Not f_Decryptage_Demande(p_Dialogue.Demande_Client, _
                                    p_Dialogue.Message_Console, _
                                    p_Dialogue.Reponse_Serveur) Then Exit Sub

        '-----------[ Code Logiciel ] -----------------------
        'Lire et retrancher les 2 premiers chiffres de la demande
        _Code_Logiciel = p_Dialogue.Demande_Client.Substring(0, 2)
        p_Dialogue.Demande_Client = p_Dialogue.Demande_Client.Substring(2)
        ' Assigning rather than appending discards any earlier text. The echoed characters later
        ' supply the first half of the reply encryption key, which f_Cryptage_Reponse reads at
        ' offset 2.
        p_Dialogue.Reponse_Serveur = "03" & _msg

        'Répondre en fonction du logiciel client
        Select Case _Code_Logiciel
            Case "03" : f_logiciel_Volume_Elnovia_Server(p_Dialogue)

            Case Else
                _Err = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Code Logiciel inconnu (%1)", _Code_Logiciel)
                'Envoyer ERREUR
                p_Dialogue.Reponse_Serveur = "ERROR_602 (" & _oBag.f_ASCII_To_ANSI(_Err) & ")"
                p_Dialogue.Message_Console = "[602] " & _Err
        End Select

        '-----------[ Cryptage ] -----------------------
        If _Cryptage Then f_Cryptage_Reponse(p_Dialogue.Reponse_Serveur, p_Dialogue.Message_Console)

    End Sub

#Region "Protocole client 2010 : Ateliers"


    ''' <summary>
    ''' Appends the software code "03", then reads a three-character request code into Code_Demande
    ''' and dispatches on it. Each handler either appends "&lt;code&gt;OK" plus its data or replaces
    ''' the whole reply with an error.
    ''' </summary>
    Private Sub f_logiciel_Volume_Elnovia_Server(ByRef p_Dialogue As claDialogue)

        Dim _msg As String = ""

        p_Dialogue.Reponse_Serveur += "03"

        '-----------[ Code Demande ] -----------------------
        'Déterminer la demande de l'utilisateur
        If p_Dialogue.Demande_Client.Length < 3 Then
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Chaîne incomplète (%1)", p_Dialogue.Demande_Client)
            p_Dialogue.Reponse_Serveur = "ERROR_616 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_Dialogue.Message_Console = "[616] " & _msg
            Exit Sub
        End If
        ' Stored on the dialogue rather than locally; what remains of Demande_Client becomes the
        ' request's parameters.
        p_Dialogue.Code_Demande = p_Dialogue.Demande_Client.Substring(0, 3)
        p_Dialogue.Demande_Client = p_Dialogue.Demande_Client.Substring(3)

        '-----------[ DEMANDE USER ] -----------------------
        'Répondre en fonction de la demande client
        Select Case p_Dialogue.Code_Demande
            ' Codes without a case here, such as "003" or anything from "008" to "019", fall
            ' through to ERROR_603.
            Case "000" : f_demande_test(p_Dialogue)
            Case "001" : f_demande_connexion(p_Dialogue)
            Case "002" : f_demande_version_VAS(p_Dialogue)
            Case "004" : f_demande_InfosServer(p_Dialogue)
            Case "005" : f_demande_listeMessages(p_Dialogue)
            Case "006" : f_demande_listeConnectes(p_Dialogue)
            Case "007" : f_demande_modeTrace(p_Dialogue)

            Case "020" : f_demande_genererEtudeElnovia(p_Dialogue)

            Case Else
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Code Requête inconnu (%1)", p_Dialogue.Code_Demande)
                'Envoyer ERREUR
                p_Dialogue.Reponse_Serveur = "ERROR_603 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_Dialogue.Message_Console = "[603] " & _msg
        End Select

    End Sub


    ''' <summary>
    ''' Reports whether the CAD-X component is connected. When it is not, the reply is ERROR_1023
    ''' even though the network exchange itself worked. The parameter text is captured first so that
    ''' the optional code page can be parsed.
    ''' </summary>
    Private Sub f_demande_test(ByRef p_dialogue As claDialogue)

        Dim _msg As String
        Dim _ctListe As Integer
        Dim _CodePage As String = String.Empty

        Dim _Demande As String = p_dialogue.Demande_Client

        'Tester la connexion client/serveur
        If Not _oBag.CadX.Connexion_Elnovia_OK Then
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion réussie") & " " & _
                   _oLocal.GetText(Asy.IdRes, "_#0000", "MAIS") & " " & _
                   _oLocal.GetText(Asy.IdRes, "_#0000", "Le service Volume Elnovia Server n'est pas connecté à l'interface ElnoviaCAD CAD-X")
            p_dialogue.Reponse_Serveur = "ERROR_1023 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1023] " & _msg
        Else

            'Mode Test
            If claGlobalInfo.ModeSimulation Then
                _oBag.CadX.Tester_Composant_CadX()
                _oBag.Journal_AjouterInfo("TEST : Code retour SimCadX = " & CInt(_oBag.CadX.Code_Erreur))
            End If
            'Réponse OK
            p_dialogue.Reponse_Serveur += "000OK"
            p_dialogue.Message_Console = ""


            '------------------------------------------
            'Code page éventuel transmis par le client
            If _Demande.Length >= 3 Then
                ' Optional code page: a two-digit length, then that many characters. For example,
                ' "04UTF8" gives length 4 and code page "UTF8". A length of zero, a non-numeric
                ' length (Val gives 0) or a string shorter than 2 + length leaves the server's
                ' code page unchanged.
                _ctListe = Val(_Demande.Substring(0, 2))
                If _ctListe > 0 AndAlso _Demande.Length >= 2 + _ctListe Then
                    _CodePage = _Demande.Substring(2, _ctListe)
                    _oServeurElnovia.Set_CodePage(_CodePage)
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Version reply: "002OK", then a two-digit length, then version text built from the assembly's
    ''' major and minor numbers and the trimmed Revision resource. For example, "1.4.27" gives
    ''' "002OK061.4.27", so the client can read exactly that many characters.
    ''' </summary>
    Private Sub f_demande_version_VAS(ByRef p_Dialogue As claDialogue)

        Dim _msg As String = ""

        _msg = My.Application.Info.Version.Major.ToString & "." & _
               My.Application.Info.Version.Minor.ToString & "." & _
               My.Resources.Revision.Trim


        '-----------[ REPONSE ] -----------------------
        'Le serveur ajoute au retour la version actuelle de VAS
        p_Dialogue.Reponse_Serveur += "002" & "OK" & _
                                      _msg.Length.ToString("00") & _msg
        p_Dialogue.Message_Console = ""

    End Sub


    ''' <summary>
    ''' Layout after the request code: a 36-character GUID, two digits of origin major, two digits
    ''' of origin minor, three digits of client version, then a two-digit length plus the
    ''' workstation id, then a two-digit length plus the user id. Each stage checks the remaining
    ''' length before reading, and any shortfall gives ERROR_1022.
    ''' </summary>
    Private Sub f_demande_connexion(ByRef p_dialogue As claDialogue)
        '------------------------------------------------
        '-    PROTOCOLE CONNEXION   -
        '------------------------------------------------

        Dim _msg As String = ""         'Message Console
        Dim _orig As String = ""        'Origine du client
        Dim _VolumeEdit As String = ""  'ID Poste
        Dim _Nom As String = ""         'ID Utilisateur
        Dim _MonIdPoste As String = ""  '= poste\utilisateur
        Dim _Ctx_Version As String = ""
        Dim _Longueur As Integer = 0
        Dim _U As String = ""

        '[----]
        Dim _Ctx_A_Ajouter As ClaClientConnecte

        '[----]
        If p_dialogue.Demande_Client.Length < 37 Then
            'Envoyer ERREUR & Message Console & Abandon
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible : Demande incomplète")
            p_dialogue.Reponse_Serveur = "ERROR_1022 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1022] " & _msg
            Exit Sub
        End If
        'GUID du client : 36 premiers caractères
        Me._GUID = p_dialogue.Demande_Client.Substring(0, 36)

        _U = p_dialogue.Demande_Client.Substring(36)
        If _U.Length < 8 Then
            'Envoyer ERREUR & Message Console & Abandon
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible : Demande incomplète")
            p_dialogue.Reponse_Serveur = "ERROR_1022 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1022] " & _msg
            Exit Sub
        Else
            ' Val drops leading zeros: "0102" gives origin "1.2", and "015" gives version "15".
            _orig = Val(_U.Substring(0, 2)) & "." & Val(_U.Substring(2, 2))
            _Ctx_Version = Val(_U.Substring(4, 3))

            _U = _U.Substring(7)
            'U=[longueur]Poste [longueur]Utilisateur
            If _U.Length < 3 Then
                'Envoyer ERREUR & Message Console & Abandon
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible : Demande incomplète")
                p_dialogue.Reponse_Serveur = "ERROR_1022 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1022] " & _msg
                Exit Sub
            End If

            ' Example: the remainder "05PC00104USR1" has length 13 and workstation length 5, so
            ' "PC001" is read, leaving "04USR1". User length 4 needs at least 6 characters, which
            ' are present, giving "USR1" and the id "PC001\USR1".
            _Longueur = Val(_U.Substring(0, 2))
            ' Requires one character beyond the workstation id so the next stage has something to
            ' read; the following check then insists on three.
            If _U.Length < 3 + _Longueur Then
                'Envoyer ERREUR & Message Console & Abandon
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible : Demande incomplète")
                p_dialogue.Reponse_Serveur = "ERROR_1022 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1022] " & _msg
                Exit Sub
            End If

            _VolumeEdit = _U.Substring(2, _Longueur)
            _U = _U.Substring(2 + _Longueur)
            If _U.Length < 3 Then
                'Envoyer ERREUR & Message Console & Abandon
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible : Demande incomplète")
                p_dialogue.Reponse_Serveur = "ERROR_1022 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1022] " & _msg
                Exit Sub
            End If

            _Longueur = Val(_U.Substring(0, 2))
            If _U.Length < 2 + _Longueur Then
                'Envoyer ERREUR & Message Console & Abandon
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion impossible : Demande incomplète")
                p_dialogue.Reponse_Serveur = "ERROR_1022 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1022] " & _msg
                Exit Sub
            End If

            _Nom = _U.Substring(2, _Longueur)
        End If

        'Formatage : Id_Poste=Poste\Utilisateur
        _MonIdPoste = _VolumeEdit & "\" & _Nom
        If _U.Length > 2 + _Longueur Then _U = _U.Substring(2 + _Longueur) Else _U = ""


        '[----]
        'Vérifier la disponibilité du composant ELNOVIA CAD X
        If Not _oBag.CadX.Connexion_Elnovia_OK Then
            'Envoyer ANNULATION (ERREUR) & Message Console & Abandon
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion de %1 refusée", _MonIdPoste) & " : " & _
                   _oLocal.GetText(Asy.IdRes, "_#0000", "Le service Volume Elnovia Server n'est pas connecté à l'interface ElnoviaCAD CAD-X")
            p_dialogue.Reponse_Serveur = "ERROR_1023 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1023] " & _msg
            Exit Sub
        End If


        ' [Mise à jour d'un client déjà connecté]
        For Each _Ctx_A_Ajouter In _oServeurElnovia.Collection_Licences
            'Le poste et l'utilisateur sont-ils déjà présents ?

            If _Ctx_A_Ajouter.Id_poste = _VolumeEdit AndAlso _Ctx_A_Ajouter.Id_user = _Nom Then
                _Ctx_A_Ajouter.Date_heure_derniere_communication = Now
                p_dialogue.Reponse_Serveur += "001OK"
                Exit Sub
            End If
        Next


        ' [ Vérifier que le GUID n'est pas déjà enregistré ]
        Try
            ' [----]
            Dim _ClaTemp As ClaClientConnecte
            _ClaTemp = New ClaClientConnecte
            ' Keyed lookup by GUID. If it succeeds, the GUID belongs to a different
            ' workstation/user pair that is already connected, and the request is refused with
            ' ERROR_1021. If the lookup throws, the empty Catch treats the GUID as free and
            ' execution moves on to the add step.
            _ClaTemp = CType(_oServeurElnovia.Collection_Licences(_GUID), ClaClientConnecte)

            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion de %1 refusée : Poste déjà connecté", _MonIdPoste)
            p_dialogue.Reponse_Serveur = "ERROR_1021 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1021] " & _msg
            Exit Sub

        Catch 'Le GUID n'est pas dans la collection
        End Try

        '[Ajout d'un nouveau client]
        Try
            ' [----]
            Dim _ClaTemp As New ClaClientConnecte
            ' The new entry is stored under its GUID key, which the lookup above relies on. Any
            ' exception while building or adding it gives ERROR_1024.
            _ClaTemp.Ajouter_valeurs(_GUID, _orig, _VolumeEdit, _Nom, _Ctx_Version)
            Me._oServeurElnovia.Collection_Licences.Add(_ClaTemp, _GUID)

            p_dialogue.Reponse_Serveur += "001OK"
            ' The "+" console message with level "I" marks a newly added client, unlike the silent
            ' refresh path above.
            p_dialogue.Message_Console = "+" & _MonIdPoste
            p_dialogue.Niveau_Message = "I"
        Catch

            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Connexion de %1 impossible : Erreur Interne", _MonIdPoste)
            p_dialogue.Reponse_Serveur = "ERROR_1024 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1024] " & _msg
            Exit Sub

        End Try

    End Sub


    ''' <summary>
    ''' Semicolon-separated server info after "004OK": version, update number, a constant "0", the
    ''' number of licence entries, and "1" or "0" for trace mode. For example, "004OK" &amp;
    ''' "5;2;0;3;1" means three entries with tracing on. The dialogue is also marked as coming from
    ''' a monitor client.
    ''' </summary>
    Private Sub f_demande_InfosServer(ByRef p_dialogue As claDialogue)
        ' Informations serveur et enregistrer poste en client Monitor

        Dim _msg As String = ""

        Try
            p_dialogue.Reponse_Serveur += "004OK"
            p_dialogue.Client_est_Monitor = True
            p_dialogue.Reponse_Serveur &= _Numero_Version_Serveur & ";" & _
                                          _Numero_Update_Serveur & ";" & _
                                          "0" & ";" & _
                                          _oServeurElnovia.Collection_Licences.Count & ";" & _
                                          IIf(claGlobalInfo.ModeTrace, "1", "0")

        Catch
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Informations serveur : Erreur interne")
            p_dialogue.Reponse_Serveur = "ERROR_1025 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1025] " & _msg
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Sends the console message queue to a monitor client as one semicolon-separated list after
    ''' "005OK". A line whose text after its first character begins with today's short date and a
    ''' space has that date replaced by "@"; yesterday's date becomes "&amp;". Replace acts on every
    ''' occurrence in the line, not just the leading one.
    ''' </summary>
    Private Sub f_demande_listeMessages(ByRef p_dialogue As claDialogue)

        Dim _msg As String = ""
        ' ToShortDateString uses the current culture, so queued lines must carry dates in that
        ' same format for the shortening to match.
        Dim _Date_J As String = Today.ToShortDateString
        Dim _Date_dJ As String = Today.AddDays(-1).ToShortDateString

        Dim _Ligne_Msg As String
        Dim _List As String = ""

        Try
            p_dialogue.Reponse_Serveur += "005OK"
            p_dialogue.Client_est_Monitor = True

            '----[MESSAGES]----------------------------------
            'Envoyer les messages d'activités
            If _oServeurElnovia.Queue_Messages.Count > 0 Then
                _List = ""
                ' Enumerates while holding the queue's SyncRoot, so code that locks the same
                ' object cannot change the queue during the loop.
                SyncLock _oServeurElnovia.Queue_Messages.SyncRoot
                    For Each _Ligne_Msg In _oServeurElnovia.Queue_Messages
                        ' Substring(1) makes a zero-length queue line throw, which the Catch turns
                        ' into ERROR_1026.
                        If _Ligne_Msg.Substring(1).StartsWith(_Date_J & " ") Then
                            _Ligne_Msg = _Ligne_Msg.Replace(_Date_J & " ", "@")
                        ElseIf _Ligne_Msg.Substring(1).StartsWith(_Date_dJ & " ") Then
                            _Ligne_Msg = _Ligne_Msg.Replace(_Date_dJ & " ", "&")
                        End If

                        ' Prepending each line reverses the enumeration order, so the last line
                        ' enumerated is listed first. The leading ";" is dropped when the list is
                        ' appended.
                        _List = ";" & _Ligne_Msg & _List
                    Next
                End SyncLock
                p_dialogue.Reponse_Serveur += (_List).Substring(1)
                ' The whole reply, prefixes included, is held to _ctBufferSize - 2 = 1022
                ' characters, then trimmed back to the last ";" so no message is sent half-cut.
                ' For example, a 1500-character reply is cut to 1022, and if the last ";" sits at
                ' index 1010 the reply keeps 1010 characters.
                If p_dialogue.Reponse_Serveur.Length > (_ctBufferSize - 2) Then
                    p_dialogue.Reponse_Serveur = p_dialogue.Reponse_Serveur.Substring(0, (_ctBufferSize - 2))
                    If (p_dialogue.Reponse_Serveur.LastIndexOf(";") > -1) Then
                        p_dialogue.Reponse_Serveur = p_dialogue.Reponse_Serveur.Substring(0, p_dialogue.Reponse_Serveur.LastIndexOf(";"))
                    End If
                End If
            End If

            p_dialogue.Message_Console = ""
        Catch
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Liste des messages console : Erreur Interne")
            p_dialogue.Reponse_Serveur = "ERROR_1026 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1026] " & _msg
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Returns one connected client per call. The parameter is a 1-based index into the licence
    ''' collection, and only an index from 1 to Count appends that entry's compacted values. Any
    ''' other value, including a non-numeric one (Val gives 0), returns plain "006OK".
    ''' </summary>
    Private Sub f_demande_listeConnectes(ByRef p_dialogue As claDialogue)

        Dim _msg As String = ""
        Dim _Index As Integer

        'Envoyer la queue des postes connectés
        Try
            p_dialogue.Reponse_Serveur += "006OK"
            p_dialogue.Client_est_Monitor = True

            _Index = Val(p_dialogue.Demande_Client)
            If _Index > 0 AndAlso _Index <= _oServeurElnovia.Collection_Licences.Count Then
                p_dialogue.Reponse_Serveur += CType(_oServeurElnovia.Collection_Licences(_Index), ClaClientConnecte).Compacter_Valeurs
            End If

            p_dialogue.Message_Console = ""
        Catch
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Liste des connexions : Erreur Interne")
            p_dialogue.Reponse_Serveur = "ERROR_1027 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1027] " & _msg
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Only the exact text "1" turns trace mode on; anything else, including an empty parameter,
    ''' turns it off. The flag is shared through claGlobalInfo, so it changes f_Console_Ecrire_Trace
    ''' output and the server-information reply for every dialogue, and the change is written to the
    ''' journal.
    ''' </summary>
    Private Sub f_demande_modeTrace(ByRef p_dialogue As claDialogue)

        p_dialogue.Reponse_Serveur += "007OK"
        p_dialogue.Niveau_Message = "I"
        p_dialogue.Client_est_Monitor = True

        ' basculer sur le mode traceur
        If p_dialogue.Demande_Client = "1" Then
            claGlobalInfo.ModeTrace = True
            p_dialogue.Message_Console = "Mode VERBEUX activé"
        Else
            claGlobalInfo.ModeTrace = False
            p_dialogue.Message_Console = "Mode VERBEUX désactivé"
        End If
        _oBag.Journal_AjouterInfo(p_dialogue.Message_Console)

    End Sub

    ''' <summary>
    ''' Layout: char 0 is a flag ("1" loads the configuration dataset first), char 1 is Standard,
    ''' char 2 is Cotations, chars 3–5 are NumConfig. With Cotations, fields follow from offset 6:
    ''' Devis 8, Sous_Devis 3, Entite 3, Longueur 8, Largeur 8, Hauteur 8, then at offset 44 a
    ''' two-digit size for Qualite at offset 46, with Name taking the rest. Without Cotations, Name
    ''' starts at offset 6.
    ''' </summary>
    Private Sub f_demande_genererEtudeElnovia(ByRef p_dialogue As claDialogue)

        'Ouvrir une étude Elnovia
        Dim _pjElnoviaCAD As New claEtudeElnovia
        Dim _ctSize As Short = 0
        Dim _msg As String = ""

        'Si le composant CAD-X est hors service : On ne peut pas demander une ouverture d'étude Elnovia
        If Not _oBag.CadX.Connexion_Elnovia_OK Then
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible") & " : " & _
                   _oLocal.GetText(Asy.IdRes, "_#0000", "Le service Volume Elnovia Server n'est pas connecté à l'interface ElnoviaCAD CAD-X")
            p_dialogue.Reponse_Serveur = "ERROR_1004 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1004] " & _msg
            Exit Sub

            'Si la demande d'ouverture d'étude Elnovia est mal formée
        ElseIf p_dialogue.Demande_Client.Length < 7 Then
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible : Demande incomplète (%1)", p_dialogue.Demande_Client)
            p_dialogue.Reponse_Serveur = "ERROR_1005 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1005] " & _msg
            Exit Sub

            'Si la demande d'ouverture de standard Elnovia ne peut charger le dataset de config standard
        ElseIf p_dialogue.Demande_Client.Substring(0, 1) = "1" AndAlso Not _oBag.CadX.Charger_Dataset_Config() Then
            _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur fichier config a l'ouverture standard Elnovia : %1", _oBag.CadX.Message)
            p_dialogue.Reponse_Serveur = "ERROR_1019 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
            p_dialogue.Message_Console = "[1019] " & _msg
            Exit Sub
        End If

        '{Standard / Cotations / Numéro de configuration}
        _pjElnoviaCAD.Standard = Not Val(p_dialogue.Demande_Client.Substring(1, 1)) = 0
        _pjElnoviaCAD.Cotations = Not Val(p_dialogue.Demande_Client.Substring(2, 1)) = 0
        _pjElnoviaCAD.NumConfig = Val(p_dialogue.Demande_Client.Substring(3, 3))


        '{L'utilisateur demande l'ouverture avec cotations}
        If _pjElnoviaCAD.Cotations Then
            ' The quality field's size is read once the fixed fields are all there; else it stays 0.
            If p_dialogue.Demande_Client.Length >= 6 + 8 + 3 + 3 + 8 + 8 + 8 + 2 Then _ctSize = Val(p_dialogue.Demande_Client.Substring(6 + 8 + 3 + 3 + 8 + 8 + 8, 2))
            ' Example: with quality size "03" the minimum length is 46 + 3 = 49, Qualite is read
            ' at offsets 46–48 and Name starts at 49. Name may be empty.
            If p_dialogue.Demande_Client.Length < 6 + 8 + 3 + 3 + 8 + 8 + 8 + 2 + _ctSize Then
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Ouverture d'une étude Elnovia impossible : Demande incomplète (%1)", p_dialogue.Demande_Client)
                p_dialogue.Reponse_Serveur = "ERROR_1005 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1005] " & _msg
                Exit Sub
            End If
            _pjElnoviaCAD.Devis = p_dialogue.Demande_Client.Substring(6, 8)
            _pjElnoviaCAD.Sous_Devis = Val(p_dialogue.Demande_Client.Substring(6 + 8, 3))
            _pjElnoviaCAD.Entite = Val(p_dialogue.Demande_Client.Substring(6 + 8 + 3, 3))
            _pjElnoviaCAD.Longueur = Val(p_dialogue.Demande_Client.Substring(6 + 8 + 3 + 3, 8))
            _pjElnoviaCAD.Largeur = Val(p_dialogue.Demande_Client.Substring(6 + 8 + 3 + 3 + 8, 8))
            _pjElnoviaCAD.Hauteur = Val(p_dialogue.Demande_Client.Substring(6 + 8 + 3 + 3 + 8 + 8, 8))

            _pjElnoviaCAD.Qualite = p_dialogue.Demande_Client.Substring(6 + 8 + 3 + 3 + 8 + 8 + 8 + 2, _ctSize)
            _pjElnoviaCAD.Name = p_dialogue.Demande_Client.Substring(6 + 8 + 3 + 3 + 8 + 8 + 8 + 2 + _ctSize)
            ' FileNameAvecExt takes the name exactly as sent in the request.
            _pjElnoviaCAD.FileNameAvecExt = _pjElnoviaCAD.Name

        Else    'Sans cotations

            _pjElnoviaCAD.Name = p_dialogue.Demande_Client.Substring(6)
            _pjElnoviaCAD.FileNameAvecExt = _pjElnoviaCAD.Name

        End If

        'Le document Elnovia est un standard (Non modifiable)
        If _pjElnoviaCAD.Standard Then
            Try
                ' "020OK" is appended before the generation call, so the reply already carries its
                ' success prefix when Standard_Generer receives the dialogue. An exception
                ' replaces the whole reply with ERROR_1006.
                p_dialogue.Reponse_Serveur += "020OK"
                p_dialogue.Message_Console = ""
                _oBag.CadX.Standard_Generer(_pjElnoviaCAD, p_dialogue)

            Catch ex As Exception
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur ouverture standard Elnovia : %1", ex.Message)
                p_dialogue.Reponse_Serveur = "ERROR_1006 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1006] " & _msg
                Exit Sub
            End Try

            'Le document Elnovia est une étude (Modifiable)
        Else
            ' Only non-standard documents are flagged as Etude before Etude_Generer; a failure
            ' there gives ERROR_1011.
            _pjElnoviaCAD.Etude = True
            Try
                p_dialogue.Reponse_Serveur += "020OK"
                p_dialogue.Message_Console = ""
                _oBag.CadX.Etude_Generer(_pjElnoviaCAD, p_dialogue)

            Catch ex As Exception
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur ouverture etude Elnovia : %1", ex.Message)
                p_dialogue.Reponse_Serveur = "ERROR_1011 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_dialogue.Message_Console = "[1011] " & _msg
                Exit Sub
            End Try

        End If

    End Sub

#End Region


#End Region


#Region "fonctions Gestion Codage dialogue Client-serveur"

    ''' <summary>
    ''' In clear mode only the four encryption characters are removed. In encrypted mode the key is
    ''' those four characters followed by a fixed four-character suffix, and the text after them is
    ''' decrypted with ClaCryptographie. Success replaces the request with the plain text; failure
    ''' writes ERROR_617 to both outputs and returns False. It reads _Cryptage, so f_protocole_03
    ''' must set that first.
    ''' </summary>
    Private Function f_Decryptage_Demande(ByRef p_Demande_Client As String, _
                                          ByRef p_message_console As String, _
                                          ByRef p_reponse_serveur As String) As Boolean

        Dim _ret As Boolean
        Dim _msg As String = ""

        '-----------[ Mode clair / mode crypté ] -----------------------

        If Not _Cryptage Then
            'Mode clair : retirer les 4 caractères de cryptage
            p_Demande_Client = p_Demande_Client.Substring(4)
            _ret = True
        Else
            'Clé de décodage : 4 caractères de cryptage + suffixe
            Dim _Passkey As String = p_Demande_Client.Substring(0, 4) & "EGKJ"
            Dim _TextAEncoder As String

            _TextAEncoder = p_Demande_Client.Substring(4)
            Dim _DecodeElnovia As New ClaCryptographie(eDomaineCrypto.Composant_ElnoviaCADX10, _Passkey)
            If _DecodeElnovia.DecrypteChaine(_TextAEncoder) Then
                p_Demande_Client = _DecodeElnovia.ChaineDecryptee
                _ret = True
            Else
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Demande incorrecte")
                p_reponse_serveur = "ERROR_617 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_message_console = "[617] " & _msg
                _ret = False
            End If
        End If

        Return _ret

    End Function

    ''' <summary>
    ''' Encrypts a finished reply in place. The first two characters ("03") stay in clear, and the
    ''' rest is encrypted with a key built from the four echoed encryption characters (offsets 2–5)
    ''' followed by the first four characters of _GUID. Error replies are left untouched; if
    ''' encryption fails the reply becomes ERROR_618.
    ''' </summary>
    Private Sub f_Cryptage_Reponse(ByRef p_reponse_serveur As String, _
                                   ByRef p_message_console As String)

        Dim _CleCodage As String
        Dim _ReponseAEncoder As String
        Dim _msg As String = ""

        If Not p_reponse_serveur.StartsWith("ERROR_") AndAlso _Cryptage Then
            'Clé de codage : 4 caractères de cryptage + début du GUID
            _CleCodage = p_reponse_serveur.Substring(2, 4) & _GUID.Substring(0, 4)
            _ReponseAEncoder = p_reponse_serveur.Substring(2)
            Dim _Coder As New ClaCryptographie(eDomaineCrypto.Composant_ElnoviaCADX10, _CleCodage)
            If _Coder.EncrypteChaine(_ReponseAEncoder) Then
                p_reponse_serveur = p_reponse_serveur.Substring(0, 2) & _Coder.ChaineEncryptee
            Else
                _msg = _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Formatage Réponse")
                p_reponse_serveur = "ERROR_618 (" & _oBag.f_ASCII_To_ANSI(_msg) & ")"
                p_message_console = "[618] " & _msg
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' For "IMG_VOLUEDIT", each entry of Path_Image_Voluedit maps a source image path (key) to a
    ''' BMP destination path (value). Any other Traitement_Differe value sets a bare ERROR_619 in
    ''' the reply, with the localised text going only to the console.
    ''' </summary>
    Public Sub Executer_Traitement_Differe(ByRef p_Dialogue As claDialogue)

        Select Case p_Dialogue.Traitement_Differe
            Case "IMG_VOLUEDIT"
                For Each _Ligne As KeyValuePair(Of String, String) In p_Dialogue.Path_Image_Voluedit
                    f_Console_Ecrire_Trace(claServeurElnovia._ct_Msg_TreadDiffere & "Début Transformation PNG->BMP de : " & _Ligne.Key)
                    Try
                        ' Using disposes the bitmap before the delete below; GDI+ keeps the source
                        ' file locked while a Bitmap loaded from it is alive.
                        Using bmp As New Bitmap(_Ligne.Key)
                            bmp.Save(_Ligne.Value, System.Drawing.Imaging.ImageFormat.Bmp)
                        End Using

                        'Le PNG est devenu un BMP :  on efface l'image temporaire
                        If Not claGlobalInfo.ModeSimulation Then
                            Try
                                My.Computer.FileSystem.DeleteFile(_Ligne.Key)
                            Catch
                            End Try
                        End If
                        f_Console_Ecrire_Trace(claServeurElnovia._ct_Msg_TreadDiffere & "Fin Transformation PNG->BMP : " & _Ligne.Value)

                    Catch ex As Exception
                        ' Errors are logged per image with the destination path, and the loop
                        ' continues with the next entry. These messages reach the journal even
                        ' when tracing is off.
                        f_Console_Ecrire_Journal(claServeurElnovia._ct_Msg_TreadDiffere & "Erreur Transformation PNG->BMP : " & _Ligne.Value & " : " & ex.Message)
                    End Try

                Next

            Case Else
                p_Dialogue.Reponse_Serveur = "ERROR_619"
                p_Dialogue.Message_Console = "[619] " & _
                            _oLocal.GetText(Asy.IdRes, "_#0000", "Erreur protocole : Code Traitement différé inconnu (%1)", p_Dialogue.Traitement_Differe)

        End Select

    End Sub

    ''' <summary>
    ''' Writes to the journal through the bag whatever the trace setting.
    ''' </summary>
    Private Sub f_Console_Ecrire_Journal(ByVal p_Message_Console As String)

        _oBag.Journal_AjouterInfo(p_Message_Console)

    End Sub

    ''' <summary>
    ''' Writes only while trace mode is on, indented by six spaces so trace lines stand apart from
    ''' normal journal entries.
    ''' </summary>
    Private Sub f_Console_Ecrire_Trace(ByVal p_Message_Console As String)

        If claGlobalInfo.ModeTrace Then _oBag.Journal_AjouterInfo("      " & p_Message_Console)

    End Sub

End Class
