''' <summary>
''' Classe stockant les informations d'échange entre le client et le serveur
''' </summary>
Public Class claDialogue
    'Demande du client 
    Private _Demande_Origine As String
    Private _Demande_Client As String
    Private _Code_Demande As String
    'Réponse à faire au client
    Private _Reponse_Serveur As String
    'Traitement à effectuer par le serveur 
    Private _Traitement_Differe As String
    'Niveau du message à afficher sur la console coté serveur
    Private _Niveau_Message As String
    Private _Message_Console As String
    'Le client émetteur de cette demande est un client shgather
    Private _Client_est_Monitor As Boolean
    'Dictionnaire des images voluedit envoyé
    Private _Path_Image_Voluedit As Dictionary(Of String, String) = New Dictionary(Of String, String)

    'Contructeur de la classe ClaDialogue
    Sub New(ByVal p_Demande_Client)

        ' The request is stored twice. Demande_Origine has no setter and keeps the text as
        ' received, while Demande_Client may be rewritten during handling. The parameter has no
        ' declared type, so it arrives as Object and is converted to String on assignment.
        _Demande_Origine = p_Demande_Client
        _Demande_Client = p_Demande_Client
        _Code_Demande = ""
        _Traitement_Differe = ""
        _Reponse_Serveur = ""
        _Message_Console = ""
        ' Unlike the other texts, the level starts at "?" rather than empty, so a test for an
        ' empty level never matches a new instance.
        _Niveau_Message = "?"
        _Client_est_Monitor = False
    End Sub
    ''' <summary>
    ''' Indique le data fourni par le client
    ''' </summary>
    Public ReadOnly Property Demande_Origine() As String
        Get
            ' Later changes to Demande_Client never reach this value.
            Demande_Origine = _Demande_Origine
        End Get
    End Property

    ''' <summary>
    ''' Indique le data fourni par le client
    ''' </summary>
    Public Property Demande_Client() As String
        Get
            Demande_Client = _Demande_Client
        End Get
        Set(ByVal Value As String)
            _Demande_Client = Value
        End Set
    End Property

    ''' <summary>
    ''' Indique la réponse à transmettre au client
    ''' </summary>
    Public Property Reponse_Serveur() As String
        Get
            Reponse_Serveur = _Reponse_Serveur
        End Get
        Set(ByVal Value As String)
            _Reponse_Serveur = Value
        End Set
    End Property

    ''' <summary>
    ''' Indique le code de réponse
    ''' </summary>
    Public Property Code_Demande() As String
        Get
            Code_Demande = _Code_Demande
        End Get
        Set(ByVal Value As String)
            _Code_Demande = Value
        End Set
    End Property

    ''' <summary>
    ''' Indique le traitement différé à effectuer par le serveur
    ''' </summary>
    Public Property Traitement_Differe() As String
        Get
            Traitement_Differe = _Traitement_Differe
        End Get
        Set(ByVal Value As String)
            _Traitement_Differe = Value
        End Set
    End Property

    ''' <summary>
    ''' Indique le message à écrire sur la console
    ''' </summary>
    Public Property Message_Console() As String
        Get
            Message_Console = _Message_Console
        End Get
        Set(ByVal Value As String)
            _Message_Console = Value
        End Set
    End Property

    ''' <summary>
    ''' Indique le dernier niveau de message écris sur la console
    ''' </summary>
    Public Property Niveau_Message() As String
        Get
            Niveau_Message = _Niveau_Message
        End Get
        Set(ByVal Value As String)
            _Niveau_Message = Value
        End Set
    End Property

    ''' <summary>
    ''' Dictionnaire des images voluedit qui sont envoyé en direct coté client 
    ''' </summary>
    Public Property Path_Image_Voluedit() As Dictionary(Of String, String)
        Get
            ' Returns the stored dictionary itself, so entries a caller adds change this request's
            ' content.
            Return _Path_Image_Voluedit
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            ' Assigning Nothing replaces the dictionary created with the instance, and the getter
            ' then returns Nothing.
            _Path_Image_Voluedit = value
        End Set
    End Property

    ''' <summary>
    ''' Indique si le client est un Shgather
    ''' </summary>
    Public Property Client_est_Monitor() As Boolean
        Get
            Return _Client_est_Monitor
        End Get
        Set(ByVal value As Boolean)
            _Client_est_Monitor = value
        End Set
    End Property

End Class
