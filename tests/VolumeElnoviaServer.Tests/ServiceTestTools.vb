Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports CalreVo.Kernel
Imports Volume_Elnovia_Server

''' <summary>
''' What the service tests share: the settings file, an env config folder with designs in the CAD
''' stand-in's form, the service object started and stopped as mono-service does it, and a client
''' joined as the monitor's frmMain.Service_Envoi_Demande_Client joins it.
''' </summary>
Friend Module ServiceTestTools

    Friend Function PortLibre() As Integer
        Dim l_Ecoute As New TcpListener(IPAddress.Loopback, 0)
        l_Ecoute.Start()
        Dim l_Port As Integer = CType(l_Ecoute.LocalEndpoint, IPEndPoint).Port
        l_Ecoute.Stop()
        Return l_Port
    End Function

    ''' <summary>
    ''' The file claGlobalSettings.Load reads. Its name comes from Application.ProductName, which under
    ''' a test host depends on the calling assembly: the kernel's own call gives the path.
    ''' </summary>
    Friend Function Chemin_Settings() As String
        Dim l_Xml As New claXmlIniManager
        l_Xml.Load_CommonFolder()
        Return l_Xml.FilePath
    End Function

    Friend Sub Ecrire_Settings(p_Port As String, p_Dossier_Config As String)
        File.WriteAllText(Chemin_Settings(),
            "<?xml version=""1.0"" encoding=""UTF-8""?><sections>" &
            "<section name=""vmc.elnovia""><item key=""vmc.elnovia.listening.port"" value=""" & p_Port & """ />" &
            "<item key=""vmc.elnovia.config.directory"" value=""" & p_Dossier_Config & """ /></section>" &
            "<section name=""cadx""><item key=""cadx.nb_essais_reponse_ok"" value=""2"" />" &
            "<item key=""cadx.temps_attente_entre_essais"" value=""0"" /></section></sections>")
    End Sub

    ''' <summary>
    ''' Config 1 in p_Racine: a standard BOITE.ARD, a study ETUDE.MFG whose embedded design REF1.ARD
    ''' sits in a sub-folder, one ETU overlay, one custom field, images without dimensions and VoluEdit.
    ''' </summary>
    Friend Function Creer_Config(p_Racine As String) As String
        For Each l_Dossier In {"designs/refs", "xml", "img", "voluedit"}
            Directory.CreateDirectory(Path.Combine(p_Racine, l_Dossier))
        Next
        Dim l_Designs = Path.Combine(p_Racine, "designs")
        File.WriteAllLines(Path.Combine(l_Designs, "BOITE.ARD"), {"L=300", "W=200", "D=100", "#NUP=1", "#CFN$=0201",
            "BRD$=SC1", "BDD$=Simple cannelure", "GRAIN=1", "SIDE=0", "DBREC.USRFD.NUM=1",
            "DBREC.USRFD.U1.KEYID=7", "DBREC.USRFD.U1.VAL$=client A", "BOARD DC2=Double cannelure"})
        File.WriteAllLines(Path.Combine(l_Designs, "ETUDE.MFG"), {"#NDESIGNS=1", "#SHTSIZEWG=800", "#SHTSIZEXG=1200",
            "#AREA=480000", "#NUP=2", "[1]", "#W$=ref1.ard", "#NUPD=2"})
        File.WriteAllLines(Path.Combine(l_Designs, "refs", "REF1.ARD"), {"L=120", "W=80", "D=60", "#CFN$=0427"})
        File.WriteAllText(Path.Combine(p_Racine, "elnovia.config.env.1.xml"),
            "<?xml version=""1.0"" encoding=""UTF-8""?><sections>" &
            "<section name=""env""><item key=""nom.env"" value=""Test"" /></section>" &
            "<section name=""elnovia.designs""><item key=""elnovia.standard.directory"" value=""" & l_Designs & """ />" &
            "<item key=""elnovia.mfg.search"" value=""True"" /><item key=""elnovia.mfg.root.directory"" value=""" & l_Designs & """ />" &
            "<item key=""elnovia.ard.search"" value=""True"" /><item key=""elnovia.ard.root.directory"" value=""" & l_Designs & """ /></section>" &
            "<section name=""vmc.elnovia.exchange""><item key=""elnovia.xmldata.directory"" value=""" & Path.Combine(p_Racine, "xml") & """ />" &
            "<item key=""elnovia.image.directory"" value=""" & Path.Combine(p_Racine, "img") & """ />" &
            "<item key=""elnovia.image.without.dim"" value=""True"" />" &
            "<item key=""elnovia.voluedit.image"" value=""True"" /><item key=""elnovia.voluedit.width"" value=""50"" />" &
            "<item key=""elnovia.voluedit.directory"" value=""" & Path.Combine(p_Racine, "voluedit") & """ /></section>" &
            "<section name=""vmc.elnovia.overlays""><item key=""overlays.number"" value=""1"" />" &
            "<item key=""0"" value=""""><data name=""overlay.type"" value=""ETU"" /><data name=""overlay.classe"" value=""2"" /></item></section>" &
            "<section name=""vmc.elnovia.custom.fields""><item key=""custom.fields.number"" value=""1"" />" &
            "<item key=""0"" value=""""><data name=""custom.field.name"" value=""Client"" /><data name=""custom.field.id"" value=""7"" />" &
            "<data name=""custom.field.order.number"" value=""1"" /></item></section></sections>")
        Return p_Racine
    End Function

    Friend Function Dossier_Temporaire() As String
        Dim l_Dossier = Path.Combine(Path.GetTempPath(), "ves_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(l_Dossier)
        Return l_Dossier
    End Function

    ''' <summary>OnStart with the arguments mono-service passes, as the service manager calls it.</summary>
    Friend Function Demarrer_Service(ParamArray p_Args() As String) As claService
        claGlobalInfo.ModeSimulation = False
        claGlobalInfo.ModeSimulationErreur = False
        Dim l_Service As New claService
        GetType(claService).GetMethod("OnStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Service, New Object() {p_Args})
        Return l_Service
    End Function

    Friend Sub Arreter_Service(p_Service As claService)
        GetType(claService).GetMethod("OnStop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p_Service, Nothing)
    End Sub

    ''' <summary>Waits (at most 10 s) until the service answers 000 with OK.</summary>
    Friend Function Attendre_Service(p_Port As Integer) As String
        Dim l_Reponse As String = "?pas de connexion"
        For i = 1 To 50
            Using l_Client As New ClientElnovia(p_Port)
                If l_Client.Connecte Then
                    l_Reponse = l_Client.Demande("0303000")
                    If l_Reponse = "" Then Return l_Reponse
                End If
            End Using
            Threading.Thread.Sleep(200)
        Next
        Return l_Reponse
    End Function

    Friend Function Attendre_Fichier(p_Chemin As String) As Boolean
        For i = 1 To 50
            If File.Exists(p_Chemin) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

End Module

''' <summary>One connection to the service through the kernel's ClaTcpClient and the shared library's protocol class.</summary>
Friend Class ClientElnovia
    Implements IDisposable

    Public ReadOnly Tcp As New ClaTcpClient()
    Public ReadOnly Connecte As Boolean
    Public Poste As String = "POSTE1"
    Public User As String = "user1"
    Public Id_GUID As String = Guid.NewGuid().ToString()

    Public Sub New(p_Port As Integer)
        Tcp.Nom_serveur = "127.0.0.1"
        Tcp.Numero_Port = p_Port
        Connecte = Tcp.Connexion_Serveur()
    End Sub

    ''' <summary>
    ''' As frmMain.Service_Envoi_Demande_Client: the answer's payload when it is OK, else "?" + the
    ''' protocol class's text, then ";" and the raw answer when the server sent one.
    ''' </summary>
    Public Function Demande(p_Type_Demande As String) As String
        Dim l_Protocole As New claProtocoleClientElnovia(New ClaLocalisation(), 0)
        Dim l_Message As String = "", l_Reponse As String = ""
        l_Protocole.GestionVersion_Au_Demarrage()
        l_Protocole.VL1 = 2
        l_Protocole.VL2 = 0
        l_Protocole.VL3 = 5
        l_Protocole.Id_Poste = Poste
        l_Protocole.Id_User = User
        l_Protocole.Id_GUID = Id_GUID
        Dim l_Demande = l_Protocole.Format_Demande_Client(p_Type_Demande)
        If l_Protocole.Gestion_Erreur_Demande_Client(l_Demande, l_Message) Then Return "?" & l_Message
        Return Envoyer_Brut(l_Demande, l_Protocole)
    End Function

    ''' <summary>Sends a request as it is; with a protocol object, checks the answer as Demande does.</summary>
    Public Function Envoyer_Brut(p_Demande As String, Optional p_Protocole As claProtocoleClientElnovia = Nothing) As String
        Dim l_Message As String = "", l_Reponse As String = ""
        If Not Tcp.Envoi_Demande_Client(p_Demande) Then Return "?" & Tcp.Message_Erreur
        If Not Tcp.Lire_Reponse_Serveur(l_Reponse) Then Return "?" & Tcp.Message_Erreur
        If p_Protocole Is Nothing Then Return l_Reponse
        p_Protocole.Gestion_Reponse_Serveur(l_Reponse, l_Message, False, False)
        If l_Message <> "" Then Return "?" & l_Message & ";" & l_Reponse
        Return l_Reponse
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Tcp.Deconnexion_Serveur()
    End Sub
End Class
