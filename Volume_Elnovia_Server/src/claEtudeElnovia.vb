''' <summary>
''' Holds the values describing one study as a set of read-write properties, each backed by a
''' private field that starts at zero, False or an empty string, except the manufacturing name,
''' which starts as Nothing. No property validates, derives or links values, so setting one field
''' never changes another, and callers must fill related fields such as the path, file names and XML
''' path consistently themselves.
''' </summary>
Public Class claEtudeElnovia

    ''' <summary>
    ''' Zero until a caller sets it; the setter accepts any integer, including negatives.
    ''' </summary>
    Private _NumConfig As Integer = 0
    Private _TypeEtude As String = ""
    ''' <summary>
    ''' These four flags are independent booleans, all False by default; nothing here stops several
    ''' being True at once, so any exclusivity must be kept by callers.
    ''' </summary>
    Private _Etude As Boolean = False
    Private _Standard As Boolean = False
    Private _Cotations As Boolean = False
    Private _Manufacturing As Boolean = False
    Private _Devis As String = ""
    Private _Sous_Devis As Integer = 0
    Private _Entite As Integer = 0
    ''' <summary>
    ''' Dimensions default to 0.0 and are stored exactly as given, with no unit conversion or range
    ''' check.
    ''' </summary>
    Private _Longueur As Double = 0.0
    Private _Largeur As Double = 0.0
    Private _Hauteur As Double = 0.0
    Private _Qualite As String = ""
    ''' <summary>
    ''' The full path, the two file name forms and the folder are stored separately; setting
    ''' FileNamePath does not fill FileNameAvecExt, FileNameSansExt or Path, so code reading them
    ''' relies on each having been set.
    ''' </summary>
    Private _FileNamePath As String = ""
    Private _Name As String = ""
    Private _FileNameAvecExt As String = ""
    Private _FileNameSansExt As String = ""
    ''' <summary>
    ''' Unlike the other string fields this one has no initializer, so it reads as Nothing until
    ''' assigned; code that calls string methods on it must allow for that.
    ''' </summary>
    Private _Name_Manufacturing As String
    Private _Path As String = ""
    Private _BMPRacine As String = ""
    Private _XMLFileNamePath As String = ""

    Public Property NumConfig() As Integer
        Get
            ' The getter returns by assigning to the property name, the same pattern every getter
            ' in this class uses.
            NumConfig = _NumConfig
        End Get
        Set(ByVal Value As Integer)
            _NumConfig = Value
        End Set
    End Property

    Public Property TypeEtude() As String
        Get
            TypeEtude = _TypeEtude
        End Get
        Set(ByVal Value As String)
            _TypeEtude = Value
        End Set
    End Property
    Public Property Etude() As Boolean
        Get
            Etude = _Etude
        End Get
        Set(ByVal Value As Boolean)
            _Etude = Value
        End Set
    End Property
    Public Property Standard() As Boolean
        Get
            Standard = _Standard
        End Get
        Set(ByVal Value As Boolean)
            _Standard = Value
        End Set
    End Property
    Public Property Cotations() As Boolean
        Get
            Cotations = _Cotations
        End Get
        Set(ByVal Value As Boolean)
            _Cotations = Value
        End Set
    End Property
    Public Property Manufacturing() As Boolean
        Get
            Manufacturing = _Manufacturing
        End Get
        Set(ByVal Value As Boolean)
            _Manufacturing = Value
        End Set
    End Property
    Public Property Devis() As String
        Get
            Devis = _Devis
        End Get
        Set(ByVal Value As String)
            _Devis = Value
        End Set
    End Property
    Public Property Sous_Devis() As Integer
        Get
            Sous_Devis = _Sous_Devis
        End Get
        Set(ByVal Value As Integer)
            _Sous_Devis = Value
        End Set
    End Property
    Public Property Entite() As Integer
        Get
            Entite = _Entite
        End Get
        Set(ByVal Value As Integer)
            _Entite = Value
        End Set
    End Property
    Public Property Longueur() As Double
        Get
            Longueur = _Longueur
        End Get
        Set(ByVal Value As Double)
            _Longueur = Value
        End Set
    End Property
    Public Property Largeur() As Double
        Get
            Largeur = _Largeur
        End Get
        Set(ByVal Value As Double)
            _Largeur = Value
        End Set
    End Property
    Public Property Hauteur() As Double
        Get
            Hauteur = _Hauteur
        End Get
        Set(ByVal Value As Double)
            _Hauteur = Value
        End Set
    End Property
    Public Property Qualite() As String
        Get
            Qualite = _Qualite
        End Get
        Set(ByVal Value As String)
            _Qualite = Value
        End Set
    End Property
    Public Property FileNamePath() As String
        Get
            FileNamePath = _FileNamePath
        End Get
        Set(ByVal Value As String)
            _FileNamePath = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Reading this before any assignment returns Nothing, not an empty string.
    ''' </summary>
    Public Property Name_Manufacturing() As String
        Get
            Name_Manufacturing = _Name_Manufacturing
        End Get
        Set(ByVal Value As String)
            _Name_Manufacturing = Value
        End Set
    End Property
    Public Property FileNameAvecExt() As String
        Get
            FileNameAvecExt = _FileNameAvecExt
        End Get
        Set(ByVal Value As String)
            _FileNameAvecExt = Value
        End Set
    End Property
    Public Property FileNameSansExt() As String
        Get
            FileNameSansExt = _FileNameSansExt
        End Get
        Set(ByVal Value As String)
            _FileNameSansExt = Value
        End Set
    End Property
    Public Property Path() As String
        Get
            Path = _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property
    Public Property BMPRacine() As String
        Get
            BMPRacine = _BMPRacine
        End Get
        Set(ByVal Value As String)
            _BMPRacine = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored independently of FileNamePath; no extension change or path derivation happens here.
    ''' </summary>
    Public Property XMLFileNamePath() As String
        Get
            XMLFileNamePath = _XMLFileNamePath
        End Get
        Set(ByVal Value As String)
            _XMLFileNamePath = Value
        End Set
    End Property

End Class
