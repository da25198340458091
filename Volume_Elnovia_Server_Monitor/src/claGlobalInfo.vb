''' <summary>
''' Holds fixed service, product, documentation and error-code names. It also holds the shared
''' product version string, which starts empty until claWinMain.Initialiser_Application fills it.
''' claWinMain compares the running assembly name with NOM_PRODUIT. Nb_Licences is an instance value
''' that defaults to zero.
''' </summary>
Public Class claGlobalInfo
    Private Shared _Version_Produit As String = ""
    Public Const NOM_SERVICE As String = "Volume_Elnovia_Server"
    Public Const NOM_SERVICE_ETENDU As String = "Volume Elnovia Server"
    Public Const NOM_PRODUIT As String = "Volume_Elnovia_Server_Monitor"
    Public Const NOM_PRODUIT_ETENDU As String = "Volume Elnovia Server Monitor"
    Public Const DOCUMENTATION_VAS_ADMIN As String = "VAS_Admin_"
    Public Const DOCUMENTATION_VAS_USER As String = "VAS_User_"
    Public Const CODE_ERREUR As String = "ERROR_"
    Public Property Nb_Licences() As Integer = 0

    Public Shared Property Version_Produit() As String
        Get
            Return _Version_Produit
        End Get
        Set(ByVal Value As String)
            _Version_Produit = Value
        End Set
    End Property

End Class
