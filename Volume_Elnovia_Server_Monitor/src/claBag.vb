''' <summary>
''' Groups the objects the application passes around as one unit. The constructor calls ReadLanguage
''' on the localisation object before it creates the global info, settings and user profile objects,
''' so the bag is complete as soon as it exists. Each property can read or replace its object.
''' claWinMain.Initialiser_Application receives a bag and keeps references to its Local and
''' GlobalSettings, so replacing either one through this bag after that call does not reach
''' claWinMain.
''' </summary>
Public Class claBag

    Private _oLocal As New CalreVo.Kernel.ClaLocalisation
    Private _oGlobalInfo As claGlobalInfo
    Private _oGlobalSettings As claGlobalSettings
    Private _oUserProfile As claUserProfile

    Public Sub New()
        _oLocal.ReadLanguage()
        _oGlobalInfo = New claGlobalInfo
        _oGlobalSettings = New claGlobalSettings
        _oUserProfile = New claUserProfile
    End Sub

    Public Property Local() As CalreVo.Kernel.ClaLocalisation
        Get
            Return _oLocal
        End Get
        Set(ByVal Value As CalreVo.Kernel.ClaLocalisation)
            _oLocal = Value
        End Set
    End Property

    Public Property UserProfile() As claUserProfile
        Get
            Return _oUserProfile
        End Get
        Set(ByVal Value As claUserProfile)
            _oUserProfile = Value
        End Set
    End Property

    Public Property GlobalInfo() As claGlobalInfo
        Get
            Return _oGlobalInfo
        End Get
        Set(ByVal Value As claGlobalInfo)
            _oGlobalInfo = Value
        End Set
    End Property

    Public Property GlobalSettings() As claGlobalSettings
        Get
            Return _oGlobalSettings
        End Get
        Set(ByVal Value As claGlobalSettings)
            _oGlobalSettings = Value
        End Set
    End Property

End Class
