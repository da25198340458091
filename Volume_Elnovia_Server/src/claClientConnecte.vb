''' <summary>
''' Class contenant l'ensemble des infos d'un client authentifié sur le serveur
''' </summary>
Public Class ClaClientConnecte

    'Stock le GUID du client
    Private _GUID As String
    'Stock le numéro de version du client
    Private _Version As String
    'Stock l'ID_POSTE du client
    Private _Id_poste As String
    'Stock l'ID_user du client
    Private _Id_user As String
    'Stock la date et l'heure de connection au serveur du client
    Private _Date_heure_connection As Date
    'Stock la date et l'heure de dernière requete du client
    Private _Date_heure_derniere_communication As Date
    'Stock le numéro de plan de travail du client
    Private _Numero_SP_client As String

    ''' <summary>
    ''' Ajoute les info suivant d'un client à la liste
    ''' </summary>
    Public Sub Ajouter_valeurs(ByVal p_GUID As String, ByVal p_Version As String, ByVal p_Id_poste As String, ByVal p_Id_user As String, ByVal p_numero_sp_client As String)
        'Recopie des valeurs
        Me._GUID = p_GUID
        ' Every call overwrites all fields and takes both dates from Date.Now, so calling this
        ' again for a known client also resets its connection time. The two Date.Now reads are
        ' separate and may differ by a few ticks.
        Me._Version = p_Version
        Me._Id_poste = p_Id_poste
        Me._Id_user = p_Id_user
        'Le premier passage correspond à la date de connection
        Me._Date_heure_connection = Date.Now
        'Mise à jour de la date de communication
        Me._Date_heure_derniere_communication = Date.Now
        'Numéro de plan de travail du client à ce moment là 
        Me._Numero_SP_client = p_numero_sp_client

    End Sub

    ''' <summary>
    ''' Compactage dans une ligne de string des valeurs stockées pour 
    ''' affichage sur la page des client connecté de la console 
    ''' </summary>
    Public Function Compacter_Valeurs() As String
        ' Fields are joined with ";" in this order: poste, user, version, SP number, connection,
        ' last communication. The GUID is left out. A ";" inside any value shifts the fields when
        ' the line is split, and dates are turned into text in the current culture's format.
        Return (_Id_poste & ";" & _Id_user & ";" & _Version & ";" & _Numero_SP_client & ";" & _Date_heure_connection & ";" & _Date_heure_derniere_communication)
    End Function

    ''' <summary>
    ''' Indique le numéro de SP du client lors de sa validation 
    ''' </summary>
    Public Property numero_sp_client() As String
        Get
            ' Holds the SP number from the last call of Ajouter_valeurs, unless it has been set
            ' here since.
            Return _Numero_SP_client
        End Get
        Set(ByVal value As String)
            _Numero_SP_client = value
        End Set
    End Property

    Public Property GUID() As String
        Get
            GUID = _GUID
        End Get
        Set(ByVal Value As String)
            _GUID = Value
        End Set
    End Property

    Public Property Version() As String
        Get
            Version = _Version
        End Get
        Set(ByVal Value As String)
            _Version = Value
        End Set
    End Property

    Public Property Id_poste() As String
        Get
            Id_poste = _Id_poste
        End Get
        Set(ByVal Value As String)
            _Id_poste = Value
        End Set
    End Property

    Public Property Id_user() As String
        Get
            Id_user = _Id_user
        End Get
        Set(ByVal Value As String)
            _Id_user = Value
        End Set
    End Property

    Public Property Date_heure_connection() As Date
        Get
            Date_heure_connection = _Date_heure_connection
        End Get
        Set(ByVal Value As Date)
            _Date_heure_connection = Value
        End Set
    End Property

    Public Property Date_heure_derniere_communication() As Date
        Get
            Date_heure_derniere_communication = _Date_heure_derniere_communication
        End Get
        Set(ByVal Value As Date)
            _Date_heure_derniere_communication = Value
        End Set
    End Property
End Class
