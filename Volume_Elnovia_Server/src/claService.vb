<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class claService
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Cleared by every event-log write, whatever its type.
    ''' </summary>
    Private _Flag_Warning_Max_Licences As Boolean = False
    Public _Timer_Timeout As Timers.Timer

#Region " Membres privés "
    ''' <summary>
    ''' Created with the service object, before OnStart, so the log and localisation are available
    ''' from the first step.
    ''' </summary>
    Dim _oBag As New claBag
    Dim _oServeurElnovia As claServeurElnovia
#End Region

    Public Sub New()
        ''  ... nouvelle instance Bag
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' La définition principale du processus.
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Empêchez plusieurs services de pouvoir 
        ' s'exécuter sur le même processus. N'ajoutez pas un service
        ' au tableau ServicesToRun s'il partage le même processus que le service
        ' principal qui s'exécute.


        ServicesToRun = New System.ServiceProcess.ServiceBase() {New claService}

        ' Blocks until the service control manager has stopped the service.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Requise par le Concepteur de composants
    Private components As System.ComponentModel.IContainer

    ' REMARQUE : la procédure suivante est requise par le Concepteur de composants
    ' Elle peut être modifiée à l'aide du Concepteur de composants.  
    ' Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'claService
        '
        Me.CanPauseAndContinue = True
        Me.CanShutdown = True
        Me.ServiceName = "Volume_Elnovia_Server"

    End Sub


#Region " Début du traitement par le service - lancement des threads"

    ''' <summary>
    ''' Order matters here. Parameters are read first, so the trace and simulation flags are set
    ''' before the server constructor reports them. The log is opened before that constructor writes
    ''' to it. Settings are loaded before Serveur_Ouvrir reads the port from them.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Ajoutez ici le code nécessaire pour lancer votre service. La méthode Start() 
        ' définit son mode de fonctionnement.
        f_Analyser_Parametres_lancement(args)

        '' Ouvrir le journal 
        Dim ls_nom_fichier_log As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), My.Application.Info.CompanyName)
        ' The log folder is CommonApplicationData\<CompanyName>\<ProductName>, taken from the
        ' assembly attributes.
        ls_nom_fichier_log = IO.Path.Combine(ls_nom_fichier_log, My.Application.Info.ProductName)
        '' créer le répertoire s'il n'existe pas 
        If Dir(ls_nom_fichier_log, FileAttribute.Directory) = "" Then MkDir(ls_nom_fichier_log)
        '' ajouter le nom du fichier log 
        ls_nom_fichier_log = IO.Path.Combine(ls_nom_fichier_log, "Volume_Elnovia_Server_log.txt")
        _oBag.Journal_Ouvrir(ls_nom_fichier_log)
        ' A line of 80 dashes separates each start in the log file.
        _oBag.Journal_AjouterInfo(StrDup(80, "-"c))
        _oBag.Journal_AjouterInfo("Démarrage du service")

        ' Built even when the name check fails, so OnStop always has a server to close.
        _oServeurElnovia = New claServeurElnovia(_oBag, Me)
        '' lancer les threads
        If f_verifie_nom_application() Then
            ''Remplir la classe globalsettings du bag à partir du fichier VAS.config
            _oBag.GlobalSettings.Load()
            '' compléter les clés manquantes du fichier settings dans config
            _oBag.GlobalSettings.SaveEmptyKeys()
            '' pause en secondes demandé par la ligne de commande
            If claGlobalInfo.Start_Wait > 0 Then
                _oBag.Journal_AjouterInfo(String.Format("Pause de {0} secondes demandée par le paramètre de lancement -w", claGlobalInfo.Start_Wait))
                ' Start_Wait is capped at 20 in f_Analyser_Parametres_lancement, so this sleeps at
                ' most 20000 ms.
                Threading.Thread.Sleep(claGlobalInfo.Start_Wait * 1000)
            End If
            _oServeurElnovia.Serveur_Ouvrir()
            _oBag.Journal_AjouterInfo("Service initialisé")
        End If
    End Sub
    ''' <summary> Interception de l'arret du système : arret du service </summary>
    Protected Overrides Sub onShutdown()
        ' A system shutdown takes the same path as a normal stop.
        Me.OnStop()
    End Sub

    Protected Overrides Sub OnStop()
        ' Ajoutez ici le code de suppression nécessaire pour interrompre votre service.
        _oServeurElnovia.Serveur_Fermer()
        _oServeurElnovia = Nothing

        _oBag.Journal_AjouterInfo("Arrêt du service")
    End Sub

    '' <summary> Gestion des parametres de lancement de Volres </summary>
    Private Sub f_Analyser_Parametres_lancement(ByVal args() As String)
        '' par defaut 
        claGlobalInfo.ModeTrace = False
        '' 1 - verifier les parametres 
        If args.Length > 0 Then
            For Each larg As String In args
                Select Case larg
                    Case "-d"
                        '' affichage détaillé de la console (debug)
                        claGlobalInfo.ModeTrace = True
                    ' The Case compares strings, not numbers. "-w5" matches, and so does "-w1000",
                    ' because "-w1" sorts before "-w9". Val returns 0 for text that is not a
                    ' number.
                    Case "-w0" To "-w999"
                        '' durée de pause avant le lancement en secondes
                        claGlobalInfo.Start_Wait = CInt(Val(larg.Substring(2)))
                        ''arret improbable du service apres un demande de démarrage d'un temps 
                        ''non maitrisé 0 à 999 secondes
                        claGlobalInfo.Start_Wait = Math.Min(claGlobalInfo.Start_Wait, 20)
                    Case "-sim"
                        claGlobalInfo.ModeSimulation = True
                    ' "-simerr" also turns on normal simulation.
                    Case "-simerr"
                        claGlobalInfo.ModeSimulation = True
                        claGlobalInfo.ModeSimulationErreur = True
                End Select

            Next
        End If
    End Sub
#End Region

#Region " Protection et sécurité du nom program"
    ''' <summary>verifie si le programme a été renommé ou une autre instance est en cours d'exécution</summary>
    Private Function f_verifie_nom_application() As Boolean
        Try
            ' A renamed executable refuses to start the server, while the service itself keeps
            ' running.
            If My.Application.Info.AssemblyName <> "Volume_Elnovia_Server" Then
                Dim ls_message As String

                ls_message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Vous avez renommé l'application!")
                ls_message = ls_message & vbCrLf & _oBag.Local.GetText(Asy.IdRes, "_#0000", "Veuillez rétablir le nom de %1 avant de l'exécuter.", "Volume_Elnovia_Server")
                '' Affichage du message d'erreur dans le journal VAS et journal des evenements windows 
                _oBag.Journal_AjouterWarning(ls_message)
                Journal_Evt_Service_Ecrire_Erreur(ls_message)
                Return False
            Else
                '' Une autre instance d'Elnovia Volres est elle déjà lancée ?
                Dim _proc As Process() = Nothing
                Dim ls_message As String
                Dim _procCurr As Process
                _procCurr = Process.GetCurrentProcess
                '' lister les applications deja lancées
                _proc = System.Diagnostics.Process.GetProcessesByName("Volume_Elnovia_Server")
                If _proc.GetUpperBound(0) > 0 Then
                    '' >0 processes trouvés
                    ls_message = _oBag.Local.GetText(Asy.IdRes, "_#0000", "Le service %1 est déjà lancé !", "Volume_Elnovia_Server") & _proc(0).StartTime & " " & _proc(1).StartTime
                    ''""Affichage du message d'erreur dans le journal VAS et journal des evenements windows 
                    _oBag.Journal_AjouterWarning(ls_message)
                    Journal_Evt_Service_Ecrire_Erreur(ls_message)
                    Return False
                End If
            End If
        Catch ex As Exception
            ' An exception during the check is logged, and the function still returns True, so
            ' startup continues.
            Journal_Evt_Service_Ecrire_Exception(ex, "Internal Error - Verifie_nom_application")
        End Try

        Return True
    End Function
#End Region

#Region " Evénements dans le journal des évènements Windows"
    '''<summary> Écrit dans le journal des évènements de l'observateur d'évènements </summary>
    Public Sub Journal_Evt_Service_Ecrire_Warning(ByVal p_texte As String)
        Journal_Evt_Service_Ecrire_Message(p_texte, EventLogEntryType.Warning)
        '' autoriser l'affichage du prochain warning 
        _Flag_Warning_Max_Licences = False
    End Sub

    '''<summary> Écrit dans le journal des évènements de l'observateur d'évènements </summary>
    Public Sub Journal_Evt_Service_Ecrire_Erreur(ByVal p_texte As String)
        Journal_Evt_Service_Ecrire_Message(p_texte, EventLogEntryType.Error)
        '' autoriser l'affichage du prochain warning 
        _Flag_Warning_Max_Licences = False
    End Sub

    '''<summary> Écrit une exception dans le journal des évènements de l'observateur d'évènements </summary>
    '''<param name="ex">exception à journaliser</param>
    ''' <param name="p_Phase">Libellé dans le journal</param>
    Public Sub Journal_Evt_Service_Ecrire_Exception(ByVal ex As Exception, ByVal p_phase As String)
        Dim ls_message As String
        ls_message = p_phase & " : " & ex.ToString
        Journal_Evt_Service_Ecrire_Message(ls_message, EventLogEntryType.Error)
        '' autoriser l'affichage du prochain warning 
        _Flag_Warning_Max_Licences = False
    End Sub

    '''<summary> Écrit dans le journal des évènements de l'observateur d'évènements </summary>
    '''<param name="p_Texte">message à journaliser</param>
    '''<param name="p_EntryType">Type d'entrée = warning, erreur, info ...</param>
    Private Sub Journal_Evt_Service_Ecrire_Message(ByVal p_Texte As String, ByVal p_EntryType As EventLogEntryType)
        Try
            ' WriteEntry can throw, for example when the log is full. The fallback writes to the
            ' console, and the inner Catch ensures that logging never raises to the caller.
            EventLog.WriteEntry("Volume_Elnovia_Server", p_Texte, p_EntryType)
        Catch ex As Exception
            Try
                '' jamais tué l'application a cause d'un journal d'evenement plein !!!!
                _oServeurElnovia.Console_Ecrire_Warning(_oBag.Local.GetText(Asy.IdRes, "_#0000", "Erreur écriture journal des évènements : %1", ex.Message))
            Catch e1 As Exception
            End Try
        End Try
    End Sub
#End Region

End Class
