Imports System.IO
Imports CalreVo.Kernel
Imports Volume_Elnovia_Server
Imports Xunit

''' <summary>One service, started with the CAD stand-in on a free loopback port, for every request test.</summary>
Public Class ServiceEnMarche
    Implements IDisposable

    ''' <summary>
    ''' The port is fixed when the fixture is built; the service, the request tests and the monitor
    ''' tests all use it.
    ''' </summary>
    Public ReadOnly Port As Integer = PortLibre()
    ''' <summary>
    ''' A configuration folder created in a fresh temporary directory; the tests later read the
    ''' layouts and images the service writes there.
    ''' </summary>
    Public ReadOnly Config As String = Creer_Config(Dossier_Temporaire())
    Public ReadOnly Service As claService

    Public Sub New()
        ' Written before the service starts, so it reads this port and this folder.
        Ecrire_Settings(Port.ToString(), Config)
        Service = Demarrer_Service("-d", "-w0")
        ' Attendre_Service answers an empty string once the service replies on the port; any other
        ' text describes the failure.
        Dim l_Reponse = Attendre_Service(Port)
        ' Stopped here on failure: Dispose is not called when the constructor throws.
        If l_Reponse <> "" Then Arreter_Service(Service)
        Assert.Equal("", l_Reponse)
    End Sub

    ''' <summary>
    ''' Runs once after every test of the class has finished, since the same instance is shared
    ''' through IClassFixture.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Arreter_Service(Service)
    End Sub
End Class

''' <summary>Each request of the protocol, sent by the shared library's client class over the kernel's ClaTcpClient.</summary>
<Collection("Service")>
Public Class ProtocoleTests
    Implements IClassFixture(Of ServiceEnMarche)

    ''' <summary>
    ''' Shared by every test of the class, so client counts, messages and the trace state carry over
    ''' between tests.
    ''' </summary>
    Private ReadOnly _Service As ServiceEnMarche

    Public Sub New(p_Service As ServiceEnMarche)
        _Service = p_Service
    End Sub

    ''' <summary>
    ''' Each client gets a random eight-character workstation name, so its registration never
    ''' clashes with one from another test.
    ''' </summary>
    Private Function Client() As ClientElnovia
        Dim l_Client As New ClientElnovia(_Service.Port)
        l_Client.Poste = "P" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.True(l_Client.Connecte)
        Return l_Client
    End Function

    Private Function Nb_Clients(p_Client As ClientElnovia) As Integer
        ' Field 3 of the 004 answer is the number of registered clients.
        Return CInt(p_Client.Demande("0303004").Split(";"c)(3))
    End Function

    ''' <summary>
    ''' Reads one item of one section from a layout file under Config\xml; by default item "0" of
    ''' "layout_data".
    ''' </summary>
    Private Function Lire_Layout(p_Fichier As String, Optional p_Section As String = "layout_data", Optional p_Item As String = "0") As Dictionary(Of String, String)
        Dim l_Xml As New claXmlIniManager
        l_Xml.Load_ThisPath(Path.Combine(_Service.Config, "xml", p_Fichier))
        Return l_Xml.GetData(p_Section, p_Item)
    End Function

    <Fact>
    Public Sub Demande000_SwitchesTheConnectionToUtf8()
        Using l_Client = Client()
            l_Client.User = "Frédéric"
            ' The switch must happen before registration so that the accented user name is sent in
            ' UTF-8.
            Assert.Equal("", l_Client.Demande("0303000" & "04UTF8"))
            ' The client's own connection switches too, so both ends encode alike from here on.
            l_Client.Tcp.CodePageUTF8 = True
            Assert.Equal("", l_Client.Demande("0303001"))
            ' Rows of 006 are numbered from 1, so the index equal to the count is the client just
            ' registered.
            Dim l_Ligne = l_Client.Demande("0303006" & Nb_Clients(l_Client))
            ' The accented name comes back intact, which shows that the UTF-8 switch applied in
            ' both directions.
            Assert.StartsWith(l_Client.Poste & ";Frédéric;2.0;5;", l_Ligne)
        End Using
    End Sub

    <Fact>
    Public Sub Demande001_RegistersOnceAndRefusesAKnownGuid()
        Using l_Client = Client()
            Dim l_Avant = Nb_Clients(l_Client)
            Assert.Equal("", l_Client.Demande("0303001"))
            ' A second 001 with the same GUID and workstation is accepted but not counted again,
            ' hence the count rises by only 1.
            Assert.Equal("", l_Client.Demande("0303001"))
            Assert.Equal(l_Avant + 1, Nb_Clients(l_Client))
            ' The same GUID from a different workstation is refused with 1021.
            l_Client.Poste &= "B"
            Assert.Contains(";ERROR_1021", l_Client.Demande("0303001"))
        End Using
    End Sub

    <Fact>
    Public Sub Demande002_SendsTheVersion()
        Using l_Client = Client()
            Assert.Equal("052.0.5", l_Client.Demande("0303002"))
        End Using
    End Sub

    <Fact>
    Public Sub Demandes004And007_ReportAndSwitchTheTrace()
        Using l_Client = Client()
            ' Switches the trace off first so the whole 004 answer can be compared exactly: field
            ' 4 is 0.
            Assert.Equal("", l_Client.Demande("0303007" & "0"))
            Assert.Equal("2;0;0;" & Nb_Clients(l_Client) & ";0", l_Client.Demande("0303004"))
            Assert.Equal("", l_Client.Demande("0303007" & "1"))
            Assert.EndsWith(";1", l_Client.Demande("0303004"))
        End Using
    End Sub

    <Fact>
    Public Sub Demande005_ListsMessagesNewestFirstCutToTheBuffer()
        Using l_Client = Client()
            Assert.Equal("", l_Client.Demande("0303001"))
            Dim l_Messages = l_Client.Demande("0303005").Split(";"c)
            Assert.StartsWith("I@", l_Messages(0))
            Assert.EndsWith(">+" & l_Client.Poste & "\user1", l_Messages(0))
            ' A line of an older day keeps its date, even when its text holds today's.
            Dim l_Ligne = "I" & Today.AddDays(-3).ToShortDateString() & " 10:00>Rapport du " & Today.ToShortDateString() & " pret"
            ' Pushed straight into the server's queue, bypassing the protocol.
            CType(Membre(_Service.Service, "_oServeurElnovia"), claServeurElnovia).Queue_Messages.Enqueue(l_Ligne)
            ' The next 005 returns the injected line first and unchanged, its older date kept.
            Assert.Equal(l_Ligne, l_Client.Demande("0303005").Split(";"c)(0))
            ' Forty trace switches add enough entries that the list reaches its size limit.
            For i = 1 To 40
                l_Client.Demande("0303007" & "1")
            Next
            Dim l_Liste = l_Client.Demande("0303005")
            ' The answer must stay between 900 and 1022 - 13 = 1009 characters, and every entry
            ' must still contain ">", so entries are dropped whole rather than cut in the middle.
            Assert.InRange(l_Liste.Length, 900, 1022 - 13)
            Assert.All(l_Liste.Split(";"c), Sub(l) Assert.Contains(">", l))
        End Using
    End Sub

    <Fact>
    Public Sub Demande006_IsEmptyOutsideTheList()
        Using l_Client = Client()
            ' Index 0 and the count plus one are both outside the 1-based rows and give an empty
            ' answer.
            Assert.Equal("", l_Client.Demande("0303006" & "0"))
            Assert.Equal("", l_Client.Demande("0303006" & (Nb_Clients(l_Client) + 1)))
        End Using
    End Sub

    <Fact>
    Public Sub Demande020_Standard_WritesDataImagesAndVoluEdit()
        Using l_Client = Client()
            ' Standard request with the name BOITE.
            Assert.Equal("", l_Client.Demande("0303020" & "010" & "001" & "BOITE"))
        End Using
        Dim l_Data = Lire_Layout("standard.BOITE.xml")
        Assert.Equal("BOITE.ARD", l_Data("design_file_name"))
        Assert.Equal("client A", l_Data("custom_field_1_value"))
        Assert.Equal("1", l_Data("cannelure_verticale"))
        Dim l_Img = Path.Combine(_Service.Config, "img")
        Using l_Image As New Drawing.Bitmap(Path.Combine(l_Img, "standard.BOITE.devis.png"))
            ' The quotation image must be exactly 442 by 256 pixels.
            Assert.Equal(New Drawing.Size(442, 256), l_Image.Size)
        End Using
        Assert.True(File.Exists(Path.Combine(l_Img, "standard.BOITE.png")))
        ' Without dimensions, no dimensioned image is written (compare the request with dimensions
        ' below).
        Assert.False(File.Exists(Path.Combine(l_Img, "standard.BOITE.cotes.png")))
        ' The voluedit bitmap may arrive after the answer, so its file is awaited.
        Assert.True(Attendre_Fichier(Path.Combine(_Service.Config, "voluedit", "standard.BOITE.voluedit.bmp")))
    End Sub

    <Fact>
    Public Sub Demande020_StandardWithDimensions_SetsThemAndTheBoard()
        Using l_Client = Client()
            ' Quotation DEV00001, 2 and 1, then three eight-character dimensions and a
            ' length-prefixed board code "03" + "DC2"; the layout file is named after these
            ' fields, giving devis.DEV00001.2.1.
            Assert.Equal("", l_Client.Demande("0303020" & "011" & "001" & "DEV00001" & "002" & "001" &
                                              "00300.50" & "00200.00" & "00100.00" & "03DC2" & "BOITE"))
        End Using
        Assert.Equal("Double cannelure", Lire_Layout("devis.DEV00001.2.1.xml")("lib_qualite_carton_elnovia"))
        ' "00300.50" is stored as "300.500".
        Assert.Equal("300.500", Lire_Layout("devis.DEV00001.2.1.xml", "design_data", "1")("longueur"))
        Assert.True(File.Exists(Path.Combine(_Service.Config, "img", "devis.DEV00001.2.1.cotes.png")))
    End Sub

    <Fact>
    Public Sub Demande020_Study_FindsItsReferenceAndWritesEachImage()
        Using l_Client = Client()
            ' The study is first requested with "000", then with "001" and a quotation whose
            ' dimensions are all zero and whose board code is empty ("00").
            Assert.Equal("", l_Client.Demande("0303020" & "000" & "001" & "ETUDE"))
            Assert.Equal("", l_Client.Demande("0303020" & "001" & "001" & "DEV00002" & "001" & "001" &
                                              "00000000" & "00000000" & "00000000" & "00" & "ETUDE"))
        End Using
        Dim l_Data = Lire_Layout("ETUDE.MFG.xml")
        Assert.Equal("MFG", l_Data("design_type"))
        Assert.Equal("DEV00002", l_Data("standard.devis"))
        ' (800 x 1200 - 480000) / (800 x 1200)
        Assert.Equal(CStr(0.5), l_Data("taux_dechet_article"))
        Dim l_Reference = Lire_Layout("ETUDE.MFG.xml", "design_data", "1")
        Assert.Equal("REF1.ARD", l_Reference("design_ard_file_name"))
        ' The reference design is found in the designs\refs folder of the configuration directory.
        Assert.Equal(Path.Combine(_Service.Config, "designs", "refs"), l_Reference("design_ard_path"))
        Assert.Equal("120.000", l_Reference("longueur"))
        Dim l_Img = Path.Combine(_Service.Config, "img")
        Assert.True(File.Exists(Path.Combine(l_Img, "ETUDE.MFG.cotes.png")))
        Assert.True(File.Exists(Path.Combine(l_Img, "REF1.ARD.thumbnail.png")))
        Assert.True(Attendre_Fichier(Path.Combine(_Service.Config, "voluedit", "ETUDE.1.voluedit.bmp")))
    End Sub

    <Fact>
    Public Sub ErrorAnswers_OfTheEnvelopeAndOfRequest020()
        Using l_Client = Client()
            ' Each raw frame differs in one place from "030abc03000": too short (616), a different
            ' first field (601), a different second field (602), request number 999 (603), or a
            ' body that is not base64 (617).
            Assert.StartsWith("ERROR_616", l_Client.Envoyer_Brut("030abc03"))
            Assert.StartsWith("ERROR_616", l_Client.Envoyer_Brut("030abc0300"))
            Assert.StartsWith("ERROR_601", l_Client.Envoyer_Brut("040abc03000"))
            Assert.StartsWith("ERROR_602", l_Client.Envoyer_Brut("030abc04000"))
            Assert.StartsWith("ERROR_603", l_Client.Envoyer_Brut("030abc03999"))
            Assert.StartsWith("ERROR_617", l_Client.Envoyer_Brut("03abcd" & "pas du base64!"))
            ' Requests 020 whose fields end too early give 1005; in the third the board code
            ' announces 3 characters ("03") but has only 2.
            Assert.Contains(";ERROR_1005", l_Client.Demande("0303020" & "01"))
            Assert.Contains(";ERROR_1005", l_Client.Demande("0303020" & "011" & "001" & "DEV00001"))
            Assert.Contains(";ERROR_1005", l_Client.Demande("0303020" & "011" & "001" & "DEV00001" & "002" & "001" &
                                                           "00300.50" & "00200.00" & "00100.00" & "03DC"))
            ' Field "009" in place of "001" gives 1001.
            Assert.Contains(";ERROR_1001", l_Client.Demande("0303020" & "010" & "009" & "BOITE"))
            ' An unknown standard name gives an answer starting with "?" that holds 1006, while an
            ' unknown study gives 1012.
            Dim l_Reponse = l_Client.Demande("0303020" & "010" & "001" & "ABSENT")
            Assert.StartsWith("?", l_Reponse)
            Assert.Contains("ERROR_1006", l_Reponse)
            Assert.Contains(";ERROR_1012", l_Client.Demande("0303020" & "000" & "001" & "ABSENT"))
        End Using
    End Sub

End Class
