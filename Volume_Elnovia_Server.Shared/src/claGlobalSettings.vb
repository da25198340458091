' Holds the server-wide settings kept in the common-folder configuration: the listening port, the
' folder of environment files, and the CadX retry count and wait time. Load must run first,
' because it creates the manager that Save and SaveEmptyKeys write through. Values absent from the
' file fall back to constants here. Save leaves the port key empty when it equals the default, so
' the constant keeps applying.
Imports CalreVo.Kernel

Public Class claGlobalSettings
    Private _oXmlManager As claXmlIniManager

    Private Const SECTION_ELNOVIA As String = "vmc.elnovia"
    Private Const SECTION_CADX As String = "cadx"

    Private Const KEY_ELNOVIA_LISTENING_PORT As String = "vmc.elnovia.listening.port"
    Private Const KEY_ELNOVIA_CODEPAGE_UTF8 As String = "vmc.elnovia.codepage.utf-8"
    Private Const KEY_ELNOVIA_CONFIG_DIRECTORY As String = "vmc.elnovia.config.directory"

    Private Const KEY_CADX_NB_ESSAIS_REPONSE_OK As String = "cadx.nb_essais_reponse_ok"
    Private Const KEY_CADX_TEMPS_ATTENTE_ENTRE_ESSAIS As String = "cadx.temps_attente_entre_essais"

    ''' <summary>
    ''' Kept as text because it also serves as the GetValue default; VB converts it when it is
    ''' compared with the Integer port, so 16000 matches.
    ''' </summary>
    Public Const LISTENING_PORT_ELNOVIA_SERVER_DEFAUT As String = "16000"
    Private Const CADX_NB_ESSAIS_REPONSE_OK_DEFAUT As Integer = 120
    Private Const CADX_TEMPS_ATTENTE_ENTRE_ESSAIS_DEFAUT As Integer = 30

    Private _Elnovia_Listening_Port As Integer
    Private _Elnovia_Config_Directory As String = ""

    ''' <summary>
    ''' Set only by Load; Save never writes these two, so they can change only in the file.
    ''' </summary>
    Private _CadX_Nb_Essais_Reponse_OK As Integer
    Private _CadX_Temps_Attente_Entre_Essais As Integer


    Property XmlManager() As claXmlIniManager
        Get
            Return _oXmlManager
        End Get
        Set(ByVal value As claXmlIniManager)
            _oXmlManager = value
        End Set
    End Property

    Property Elnovia_Listening_port() As Integer
        Get
            Return _Elnovia_Listening_Port
        End Get
        Set(ByVal value As Integer)
            _Elnovia_Listening_Port = value
        End Set
    End Property


    Property Elnovia_Config_Directory() As String
        Get
            Return _Elnovia_Config_Directory
        End Get
        Set(ByVal value As String)
            _Elnovia_Config_Directory = value
        End Set
    End Property


    ReadOnly Property CadX_Nb_Essais_Reponse_OK() As Integer
        Get
            Return _CadX_Nb_Essais_Reponse_OK
        End Get
    End Property

    ReadOnly Property CadX_Temps_Attente_Entre_Essais() As Integer
        Get
            Return _CadX_Temps_Attente_Entre_Essais
        End Get
    End Property

    Public Sub Load()
        Dim Valeur_Lue As String

        _oXmlManager = New claXmlIniManager

        _oXmlManager.Load_CommonFolder()

        With _oXmlManager

            ' The text default is converted on assignment to the Integer field, so a missing key
            ' yields port 16000.
            _Elnovia_Listening_Port = .GetValue(SECTION_ELNOVIA, KEY_ELNOVIA_LISTENING_PORT, LISTENING_PORT_ELNOVIA_SERVER_DEFAUT)
            _Elnovia_Config_Directory = .GetValue(SECTION_ELNOVIA, KEY_ELNOVIA_CONFIG_DIRECTORY, "")


            Valeur_Lue = .GetValue(SECTION_CADX, KEY_CADX_NB_ESSAIS_REPONSE_OK, "")
            ' Only a missing or empty value takes the default. A value such as 45s gives 45
            ' through Val, and text with no leading digits gives 0, not 120.
            If String.IsNullOrEmpty(Valeur_Lue) = True Then
                _CadX_Nb_Essais_Reponse_OK = CADX_NB_ESSAIS_REPONSE_OK_DEFAUT
            Else
                _CadX_Nb_Essais_Reponse_OK = CInt(Val(Valeur_Lue))
            End If


            Valeur_Lue = .GetValue(SECTION_CADX, KEY_CADX_TEMPS_ATTENTE_ENTRE_ESSAIS, "")
            If String.IsNullOrEmpty(Valeur_Lue) = True Then
                _CadX_Temps_Attente_Entre_Essais = CADX_TEMPS_ATTENTE_ENTRE_ESSAIS_DEFAUT
            Else
                _CadX_Temps_Attente_Entre_Essais = CInt(Val(Valeur_Lue))
            End If
        End With
    End Sub

    Public Sub Save()

        With _oXmlManager
            ' Writing Nothing for the default port empties the key, so a later change to the
            ' constant takes effect instead of a stored 16000.
            If _Elnovia_Listening_Port = LISTENING_PORT_ELNOVIA_SERVER_DEFAUT Then
                .SetValue(SECTION_ELNOVIA, KEY_ELNOVIA_LISTENING_PORT, Nothing)
            Else
                .SetValue(SECTION_ELNOVIA, KEY_ELNOVIA_LISTENING_PORT, _Elnovia_Listening_Port)
            End If
            .SetValue(SECTION_ELNOVIA, KEY_ELNOVIA_CONFIG_DIRECTORY, _Elnovia_Config_Directory)
            .Save()
        End With

    End Sub
    '
    ' IL faut éviter d'injecter de force une valeur "par defaut" qui va se retrouver dans le fichier de config
    ' C'est mieux de laisser vide le champ, car si la valeur par défaut est modifiée cela va prendre en compte dans le programme...
    '
    Public Sub SaveEmptyKeys()
        Dim Hasbeendone As Boolean = False


        With _oXmlManager
            ' Only the retry-count key is added, and only when it is absent; its empty value reads
            ' back as the default 120 on the next Load. The file is saved only when the key was
            ' added.
            If Not .KeyExists(SECTION_CADX, KEY_CADX_NB_ESSAIS_REPONSE_OK) Then
                .SetValue(SECTION_CADX, KEY_CADX_NB_ESSAIS_REPONSE_OK, "")
                Hasbeendone = True
            End If

            If Hasbeendone Then
                .Save()
            End If
        End With

    End Sub
End Class
