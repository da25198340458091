' Dialog that edits the monitor's settings: the listening port, the shared Elnovia configuration
' directory and whether the program starts with the Windows session. The caller builds it with a
' claBag, calls Formulaire_Configurer to load current values, then shows it and reads
' DialogResult. Closing by OK runs validation and saving inside OnClosing, which cancels the close
' when validation fails; any other close returns Cancel. Port and directory are stored in the
' bag's claGlobalSettings and saved through it, while auto-start is a value under the current
' user's Run registry key. Directory checks query WMI's Win32_MappedLogicalDisk to turn mapped
' drive paths into UNC paths.
Imports System.ComponentModel
Imports System.IO
Imports CalreVo.Kernel
Imports Microsoft.Win32
Imports CalreVo.Controls
Imports System.Runtime.InteropServices

Public Class frmConfig

    Private _FormulaireCharge As Boolean = False  'Le formulaire est chargé
    Private _SaisieEnregistree As Boolean = False  'La saisie a été enregistrée
    Private _ModeSaisie As eModeSaisie  'Mode de saisie
    ''' <summary>
    ''' Set by Formulaire_Configurer; when True the Shown handler runs validation at once so its
    ''' error messages point the user to the faulty setting.
    ''' </summary>
    Private _Erreur_Demarrage As Boolean = False
    ''' <summary>
    ''' Tells OnClosing whether the close came from the OK button, which is the only path that
    ''' validates and saves.
    ''' </summary>
    Private _Btn_OK_clic As Boolean = False  'A-t-on cliqué sur OK ?
    Private _Btn_Escape_clic As Boolean = False  'A-t-on appuyé la touche Echap. ?
    Private _oBag As claBag 'Sac d'objets
    Private _oGlobalSettings As claGlobalSettings
    Private _oLocal As ClaLocalisation

    ''' <summary>
    ''' Registry path of the per-user Run key, opened under HKEY_CURRENT_USER by the DemAuto_*
    ''' methods; the value name is the assembly name.
    ''' </summary>
    Private _DemAuto_Cle As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    ''' <summary>
    ''' Snapshot of whether the auto-start value existed at load time, so saving only writes or
    ''' deletes the registry value when the checkbox state differs from it.
    ''' </summary>
    Private _DemAuto_Existe As Boolean = False
    '------------------------------------------------------------------------------------------------------
    ' Constructeur
    '------------------------------------------------------------------------------------------------------
    Public Sub New(ByVal p_Bag As claBag)
        MyBase.New()
        InitializeComponent()
        _oBag = p_Bag
        _oLocal = _oBag.Local
        _oGlobalSettings = _oBag.GlobalSettings
        _ModeSaisie = eModeSaisie.Inactive
        ' Localisation needs _oLocal, so it must come after the bag fields are assigned.
        Formulaire_Localiser()
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' On a appuyé sur une touche avec le formulaire en avant-plan
    '------------------------------------------------------------------------------------------------------
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        'Touche ESCAPE enfoncée: l'utilisateur quitte 
        If e.KeyCode = Keys.Escape Then
            ' Escape closes through OnClosing without the OK flag, so the result is Cancel unless
            ' a save already succeeded.
            _Btn_Escape_clic = True
            Me.Close()
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Le formulaire est affiché
    '------------------------------------------------------------------------------------------------------
    Private Sub frmConfig_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        'Si cette boîte de dialogue a été affichée à la suite de l'erreur de connexion, 
        'on demande à l'utilisateur de corriger immédiatement les paramètres de l'erreur
        If _Erreur_Demarrage Then
            ' The validation result is ignored; only its message boxes and tab/focus changes
            ' matter here.
            Formulaire_Saisie_Valider()
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Le formulaire est fermé
    '------------------------------------------------------------------------------------------------------
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        'S'il n'y a pas eu demande d'enregistrement (clic sur OK), on retourne au parent le statut de la saisie
        If Not _Btn_OK_clic Then
            'DialogResult => lu par le parent après que l'enfant ait été fermé
            'Le statut de la saisie est donnée par le booléen _SaisieEnregistree via IIf
            Me.DialogResult = IIf(_SaisieEnregistree, DialogResult.OK, DialogResult.Cancel)
        Else  'Clic sur OK : la saisie est enregistrée
            ' Validation and saving happen here so that every OK close goes through them; a False
            ' return keeps the dialog open.
            If Formulaire_Saisie_Enregistrer(Not _Btn_OK_clic) Then
                _SaisieEnregistree = True
                Me.DialogResult = IIf(_SaisieEnregistree, DialogResult.OK, DialogResult.Cancel)
            Else
                'Des erreurs de saisie ont empêché l'enregistrement : on reset le clic OK
                _Btn_OK_clic = False
                'Abandon de la fermeture dans le cas où les données saisies ne sont pas validées
                e.Cancel = True
            End If
        End If
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Le formulaire est localisé
    '------------------------------------------------------------------------------------------------------
    Private Sub Formulaire_Localiser()
        Me.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Configuration de %1", "Volume Elnovia Server")
        btn_OK.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "OK")
        btn_Annuler.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Annuler")
        ong_General.Text = _oLocal.GetText(Asy.IdRes, "_#0000", "Général")
        chk_DemarrageAuto.LabelText = _oLocal.GetText(Asy.IdRes, "_#0000", "Lancement automatique du moniteur au démarrage de Windows")
        chk_Num_Port_Serveur.LabelText = _oLocal.GetText(Asy.IdRes, "_#0000", "Port d'écoute")
        txt_RepertoireElnovia.LabelText = _oLocal.GetText(Asy.IdRes, "_#0000", "Répertoire partagé de configuration Elnovia")
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Agencement des onglets Général
    '------------------------------------------------------------------------------------------------------
    Private Sub Formulaire_Agencer_General()
        ' The port box is editable only while the override checkbox is ticked.
        txt_Num_Port_Serveur.ReadOnly = Not chk_Num_Port_Serveur.Checked
        ' Unticking discards any typed port and shows the default again, so the saved value is
        ' then the default as well.
        If Not chk_Num_Port_Serveur.Checked Then txt_Num_Port_Serveur.Text = claGlobalSettings.LISTENING_PORT_ELNOVIA_SERVER_DEFAUT
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Configuration du formulaire
    '------------------------------------------------------------------------------------------------------
    Public Function Formulaire_Configurer(ByVal p_Mode As eModeSaisie, ByVal p_Erreur_Demarrage As Boolean) As Boolean
        _ModeSaisie = p_Mode
        _Erreur_Demarrage = p_Erreur_Demarrage
        ' Loading sets chk_Num_Port_Serveur.Checked, which raises CheckedChanged and already calls
        ' Formulaire_Agencer_General; the explicit call below covers the case where the state did
        ' not change.
        Formulaire_Saisie_Charger()
        Formulaire_Agencer_General()
        _FormulaireCharge = True
        ' Reset here so a dialog closed without OK reports Cancel through OnClosing.
        _SaisieEnregistree = False
        Return True
    End Function
    '------------------------------------------------------------------------------------------------------
    ' Chargement de la saisie
    '------------------------------------------------------------------------------------------------------
    Private Sub Formulaire_Saisie_Charger()
        ' Reads the registry to decide the checkbox state and remembers it for the comparison made
        ' when saving.
        _DemAuto_Existe = DemAuto_Chercher_Registre()
        chk_DemarrageAuto.Checked = _DemAuto_Existe
        With _oGlobalSettings
            txt_Num_Port_Serveur.BoxText = .Elnovia_Listening_port
            ' The override box is ticked only when the stored port differs from the default, e.g.
            ' a stored default port leaves it unticked and the box read-only.
            chk_Num_Port_Serveur.Checked = Not (.Elnovia_Listening_port = claGlobalSettings.LISTENING_PORT_ELNOVIA_SERVER_DEFAUT)
            txt_RepertoireElnovia.Text = .Elnovia_Config_Directory
        End With
    End Sub
    '------------------------------------------------------------------------------------------------------
    ' Validation de la saisie
    '------------------------------------------------------------------------------------------------------
    Private Function Formulaire_Saisie_Valider() As Boolean
        'Contrôles de saisie
        'Aucune saisie
        If txt_RepertoireElnovia.BoxText.Length = 0 Then
            ' Each failed check switches to the General tab and focuses the directory box before
            ' returning False.
            ongr_Config.SelectedTab = ong_General
            MsgBox(_oLocal.GetText(Asy.IdRes, "_#0000", "Le répertoire partagé de configuration Elnovia doit être renseigné"), MsgBoxStyle.Critical, Me.Text)
            txt_RepertoireElnovia.Focus()
            Return False
        End If
        'Répertoire inexistant ?
        If Not My.Computer.FileSystem.DirectoryExists(txt_RepertoireElnovia.BoxText) Then
            ongr_Config.SelectedTab = ong_General
            ' The typed path is passed as the %1 argument of the localised message.
            MsgBox(_oLocal.GetText(Asy.IdRes, "_#0000", "Le répertoire '%1' n'existe pas", txt_RepertoireElnovia.BoxText), MsgBoxStyle.Critical, Me.Text)
            txt_RepertoireElnovia.Focus()
            Return False
        End If
        'Le répertoire est-il au format UNC ?
        If Not Verifier_Repertoire_Reseau(txt_RepertoireElnovia.BoxText) Then
            ongr_Config.SelectedTab = ong_General
            txt_RepertoireElnovia.Focus()
            Return False
        End If
        ' Verifier_Repertoire_Reseau takes BoxText ByRef; VB copies a ByRef property argument
        ' back, so a mapped-drive path may now have been rewritten in the box to its UNC form.
        Return True
    End Function
    '------------------------------------------------------------------------------------------------------
    ' Enregistrement des données saisies
    '------------------------------------------------------------------------------------------------------
    Private Function Formulaire_Saisie_Enregistrer(ByVal p_Confirmer As Boolean) As Boolean
        ' Nothing is written, neither registry nor settings, unless validation passes.
        If Not Formulaire_Saisie_Valider() Then Return False
        Dim vStatutDemAuto As Boolean
        With _oGlobalSettings
            ' Stays True when no registry change is needed, so the warning below only appears
            ' after a failed write or delete.
            vStatutDemAuto = True
            If chk_DemarrageAuto.Checked Then
                If Not _DemAuto_Existe Then vStatutDemAuto = DemAuto_Sauver_Registre()
            Else
                If _DemAuto_Existe Then vStatutDemAuto = DemAuto_Supprimer_Registre()
            End If
            ' A registry failure only warns; port and directory are still saved and the dialog
            ' still closes with OK.
            If Not vStatutDemAuto Then
                MsgBox(_oLocal.GetText(Asy.IdRes, "_#0000", "L'accès à la base de registre est impossible,%/la modification du démarrage automatique n'a pu être prise en compte"), _
                                             MsgBoxStyle.Exclamation, Me.Text)
            End If
            ' With the override unticked the default port is stored whatever the box shows.
            If chk_Num_Port_Serveur.Checked Then .Elnovia_Listening_port = txt_Num_Port_Serveur.BoxText Else .Elnovia_Listening_port = claGlobalSettings.LISTENING_PORT_ELNOVIA_SERVER_DEFAUT
            .Elnovia_Config_Directory = txt_RepertoireElnovia.BoxText
            .Save()
        End With
        Return True
    End Function

    Public Function DemAuto_Chercher_Registre() As Boolean
        Dim oRegistrery As New ClaRegistryBase
        ' An empty or missing value counts as auto-start being off.
        If String.IsNullOrEmpty(oRegistrery.ReadValue(Registry.CurrentUser, _DemAuto_Cle, My.Application.Info.AssemblyName, "")) Then Return False Else Return True
    End Function

    Public Function DemAuto_Sauver_Registre() As Boolean
        ' Builds the command line with the executable path in quotes (the folder may contain
        ' spaces) followed by the /background switch.
        Dim vAppPath As String = """" & My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe"" /background"
        Dim oRegistrery As New ClaRegistryBase
        Return oRegistrery.WriteValue(Registry.CurrentUser, _DemAuto_Cle, My.Application.Info.AssemblyName, vAppPath)
    End Function

    Public Function DemAuto_Supprimer_Registre() As Boolean
        Dim oRegistrery As New ClaRegistryBase
        Return oRegistrery.DeleteValue(Registry.CurrentUser, _DemAuto_Cle, My.Application.Info.AssemblyName)
    End Function

    Private Sub chk_Num_Port_Serveur_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Num_Port_Serveur.CheckedChanged
        ' Keeps the port box's read-only state and text in step with the checkbox.
        Formulaire_Agencer_General()
    End Sub

    Private Sub btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_OK.Click
        _Btn_OK_clic = True
        Me.Close()
    End Sub

    Private Sub btn_Annuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Annuler.Click
        ' Cancel behaves like Escape: the close does not set the OK flag.
        _Btn_Escape_clic = True
        Me.Close()
    End Sub

    Private Sub txt_RepertoireElnovia_RightButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles txt_RepertoireElnovia.RightButtonClick
        Dim FolderBrowserDialog1 As New FolderBrowserDialog()
        ' The browser opens on the directory currently typed.
        FolderBrowserDialog1.SelectedPath = txt_RepertoireElnovia.BoxText
        FolderBrowserDialog1.Description = _oLocal.GetText(Asy.IdRes, "_#0000", "Choisissez le répertoire partagé de configuration Elnovia")
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' SelectedPath is passed ByRef and copied back, so a mapped-drive choice is stored in
            ' UNC form; a rejected choice leaves the box unchanged.
            If Verifier_Repertoire_Reseau(FolderBrowserDialog1.SelectedPath) Then txt_RepertoireElnovia.BoxText = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Function Chemin_Format_UNC(ByVal p_Repertoire As String) As String
        Dim oSearcher As New System.Management.ManagementObjectSearcher( _
            "SELECT * FROM Win32_MappedLogicalDisk")
        Dim CollMappe As System.Management.ManagementObjectCollection = oSearcher.Get
        Dim ItemMappe As System.Management.ManagementObject
        Dim vDisque As String = ""

        ' The function result starts as the input, so UNC paths and unmatched drives return it
        ' unchanged.
        Chemin_Format_UNC = p_Repertoire
        If p_Repertoire.StartsWith("\\") Then Exit Function

        ' The first two characters are taken as the drive name, e.g. "Z:\Data" gives "Z:".
        vDisque = p_Repertoire.Substring(0, 2)
        Dim vCheminMappe = p_Repertoire.Substring(2)

        For Each ItemMappe In CollMappe
            MsgBox(ItemMappe("Name") & " > " & ItemMappe("Provider"))
            ' Compared against the WMI Name property of each mapped drive.
            If ItemMappe("Name") = vDisque Then
                Chemin_Format_UNC = ItemMappe("ProviderName")
                Exit For
            End If
        Next
    End Function
    '------------------------------------------------------------------------------------------------------------
    ' Vérifie si le répertoire ou le lecteur réseau spécifiés sont accessible
    '------------------------------------------------------------------------------------------------------------
    Public Function Verifier_Repertoire_Reseau(ByRef p_Repertoire As String) As Boolean
        Dim vResultat As Boolean = True
        'Répertoire mappé (de la forme X:\Repertoire) : non accepté
        Dim vRepertoireUNC As String = ""
        'Le chemin n'est pas au format UNC, on contrôle si c'est un chemin mappé
        If Not p_Repertoire.StartsWith("\\") Then
            Try
                ' A False return means the drive is not a mapped network drive, so the local path
                ' is accepted as is.
                If Chemin_Reseau_Mappe(p_Repertoire, vRepertoireUNC) Then
                    ' Nothing signals a mapped drive whose ProviderName is missing; it is rejected
                    ' with a message.
                    If vRepertoireUNC Is Nothing Then
                        vResultat = False
                        MsgBox(_oLocal.GetText(Asy.IdRes, "_#0000", "Vous devez spécifier le répertoire réseau au format UNC (de la forme '\\Serveur\Repertoire')"), _
                               MsgBoxStyle.Exclamation, "Volume Elnovia Server Monitor")
                    Else
                        ' ByRef write-back: the caller's path becomes the UNC form.
                        p_Repertoire = vRepertoireUNC
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        ' Any exception in the WMI lookup or the path parsing is swallowed and leaves the result
        ' True.
        Return vResultat
    End Function
    '------------------------------------------------------------------------------------------------------------
    ' Chemin mappé sur un lecteur réseau ?
    ' Si oui: retourne le chemin UNC (de la forme "\\Serveur\Repertoire")
    '------------------------------------------------------------------------------------------------------------
    Private Function Chemin_Reseau_Mappe(ByVal p_RepertoireMappe As String, ByRef p_RepertoireUNC As String) As Boolean
        ' Using disposes the searcher and its result collection even on the early Return inside
        ' the loop.
        Using oSearcher As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_MappedLogicalDisk")
            Using CollMappe As System.Management.ManagementObjectCollection = oSearcher.Get
                Dim ItemMappe As System.Management.ManagementObject
                Dim vDisqueMappe As String = ""
                Dim vCheminMappe As String = ""
                ' Stays False when no mapped drive matches the path's drive.
                Chemin_Reseau_Mappe = False
                ' Normalises the drive to upper case, e.g. "z:\Config\Elnovia" gives root "z:\"
                ' and then "Z:"; a path without a root yields an empty string and Substring
                ' throws, which the caller catches.
                vDisqueMappe = System.IO.Path.GetPathRoot(p_RepertoireMappe).Substring(0, 2).ToUpper
                ' The remainder after the drive, e.g. "\Config\Elnovia", is appended to the share
                ' path.
                vCheminMappe = p_RepertoireMappe.Substring(2)
                For Each ItemMappe In CollMappe
                    If ItemMappe("Name") = vDisqueMappe Then
                        If ItemMappe("ProviderName") Is Nothing Then
                            p_RepertoireUNC = Nothing  'Répertoire demandé (de la forme X:\Repertoire) mais correspondant à un chemin UNC incorrect (pas de ":")
                        Else
                            ' E.g. ProviderName "\\srv\partage" with remainder "\Config\Elnovia"
                            ' gives "\\srv\partage\Config\Elnovia".
                            p_RepertoireUNC = ItemMappe("ProviderName") & vCheminMappe
                        End If
                        ' True means a mapped drive matched, whether or not a UNC path could be
                        ' built.
                        Return True
                    End If
                Next
            End Using
        End Using
    End Function

End Class
