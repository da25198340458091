Public Class claGlobalInfo

    'Constantes
    Public Const NOM_SERVICE As String = "Volume_Elnovia_Server"
    Public Const MAX_MESSAGES As Integer = 100
    Public Const CODE_ERREUR As String = "ERROR_"

    'Version du programme
    Private _Numero_Version_Serveur As String
    Private _Numero_Update_Serveur As String

    'Propriété module 
    Private Shared _ModeTrace As Boolean = False
    ''' <summary>
    ''' These switches and Start_Wait are Shared, so one value holds for the whole service process,
    ''' and a change is seen by every instance at once.
    ''' </summary>
    Private Shared _ModeSimulation As Boolean = False
    Private Shared _ModeSimulationErreur As Boolean = False

    'Temps d'attente entre deux tests de communication
    Private Shared _Start_Wait As Integer = 0

    ''' <summary>
    ''' Mode trace du module indique que l'on doit écrire toutes les infos complémentaires dans le log
    ''' </summary>
    Public Shared Property ModeTrace() As Boolean
        Get
            ModeTrace = _ModeTrace
        End Get
        Set(ByVal Value As Boolean)
            _ModeTrace = Value
        End Set
    End Property

    ''' <summary>
    ''' Mode simulation permet de pas supprimer les fichiers d'origine qu'une simulation de remplacement par un BOM est effectuée
    ''' </summary>
    Public Shared Property ModeSimulation() As Boolean
        Get
            ModeSimulation = _ModeSimulation
        End Get
        Set(ByVal Value As Boolean)
            _ModeSimulation = Value
        End Set
    End Property


    Public Shared Property ModeSimulationErreur() As Boolean
        Get
            ModeSimulationErreur = _ModeSimulationErreur
        End Get
        Set(ByVal Value As Boolean)
            _ModeSimulationErreur = Value
        End Set
    End Property

    Public Shared Property Start_Wait() As Integer
        Get
            Start_Wait = _Start_Wait
        End Get
        Set(ByVal Value As Integer)
            _Start_Wait = Value
        End Set
    End Property


    ''' <summary>
    ''' Set only in the constructor, so the value stays fixed for the life of the instance.
    ''' </summary>
    Public ReadOnly Property Numero_Version_Serveur() As String
        Get
            Numero_Version_Serveur = _Numero_Version_Serveur
        End Get
    End Property


    Public ReadOnly Property Numero_Update_Serveur() As String
        Get
            Numero_Update_Serveur = _Numero_Update_Serveur
        End Get
    End Property


    ''' <summary>
    ''' Major and Minor are integers converted to text here, so an assembly version 3.7.x.y gives
    ''' "3" and "7". Build and revision are not kept.
    ''' </summary>
    Sub New()

        '1 Récupération des info ASSEMBLY nécessaires 
        _Numero_Version_Serveur = My.Application.Info.Version.Major
        _Numero_Update_Serveur = My.Application.Info.Version.Minor
    End Sub

End Class
