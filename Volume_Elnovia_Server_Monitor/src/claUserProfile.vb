' Records the session identity once, when the profile is created: a new GUID, the machine and user
' names, and a MultiSession flag from the kernel tools. All of them are exposed read-only.
Imports CalreVo.Kernel.SystemTools
Imports System.Environment

Public Class claUserProfile

    ''' <summary>
    ''' Each instance gets its own GUID, so two profiles in the same process never share an Id_GUID.
    ''' </summary>
    Private _Id_GUID As String = System.Guid.NewGuid.ToString
    Private _Id_Poste As String = MachineName
    Private _Id_User As String = UserName
    Private _MultiSession As Boolean = CalreVo.Kernel.SystemTools.MultiSession()


    Public ReadOnly Property Id_GUID() As String
        Get
            Return _Id_GUID
        End Get
    End Property

    Public ReadOnly Property Id_Poste() As String
        Get
            Return _Id_Poste
        End Get
    End Property

    Public ReadOnly Property Id_User() As String
        Get
            Return _Id_User
        End Get
    End Property

    Public ReadOnly Property MultiSession() As Boolean
        Get
            Return _MultiSession
        End Get
    End Property

End Class
