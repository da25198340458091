Imports System.IO
Imports Volume_Elnovia_Server
Imports Xunit

''' <summary>The service started and stopped as mono-service does it (tests of the service share one collection).</summary>
<Collection("Service")>
Public Class ServiceTests

    <Fact>
    Public Sub Service_StartsListensAnswers000AndStops()
        ' PortLibre returns a port that a loopback listener was just given and released.
        ' Ecrire_Settings writes it, with the config folder, to the file claGlobalSettings.Load
        ' reads, setting CadX to 2 tries and no wait.
        Dim l_Port = PortLibre()
        Dim l_Config = Creer_Config(Dossier_Temporaire())
        Ecrire_Settings(l_Port.ToString(), l_Config)

        ' Demarrer_Service clears both simulation flags, then invokes the non-public OnStart by
        ' reflection with these arguments.
        Dim l_Service = Demarrer_Service("-d", "-w0")
        Try
            ' An empty result means request 000 got OK with no payload within the 50 tries, 200 ms
            ' apart.
            Assert.Equal("", Attendre_Service(l_Port))
        Finally
            ' This is in Finally so that OnStop runs even when the wait fails.
            Arreter_Service(l_Service)
        End Try

        Using l_Client As New ClientElnovia(l_Port)
            ' Once the service is stopped, nothing listens on the port, so a new connection fails.
            Assert.False(l_Client.Connecte)
        End Using
        Dim l_Log = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Publisher", "Volume Elnovia Server", "Volume_Elnovia_Server_log.txt")
        Dim l_Lignes = File.ReadAllLines(l_Log)
        ' OnStop must leave its stop message as the last line of the log.
        Assert.EndsWith("Arrêt du service", l_Lignes.Last())
    End Sub

    <Fact>
    Public Sub Simulation_CreatesSimCadXAndQueuesTheStudysVoluEditConversion()
        Dim l_Port = PortLibre()
        Dim l_Config = Creer_Config(Dossier_Temporaire())
        Ecrire_Settings(l_Port.ToString(), l_Config)
        ' The placeholder of the shipped VoluEdit folder, copied with the service's config.
        Dim l_Png = Path.Combine(l_Config, "voluedit", "simulation.voluedit.png")
        File.Copy(Path.Combine(AppContext.BaseDirectory, "config", "exchange", "simulation.voluedit.png"), l_Png)

        Dim l_Service = Demarrer_Service("-w0", "-sim")
        Try
            Assert.Equal("", Attendre_Service(l_Port))
            Using l_Client As New ClientElnovia(l_Port)
                Assert.Equal("", l_Client.Demande("0303020" & "000" & "001" & "ETUDE"))
            End Using
            ' Attendre_Fichier polls up to 50 times, 100 ms apart, for the BMP. The PNG must still
            ' exist afterwards.
            Assert.True(Attendre_Fichier(Path.Combine(l_Config, "voluedit", "simulation.voluedit.bmp")))
            Assert.True(File.Exists(l_Png))
        Finally
            Arreter_Service(l_Service)
        End Try
        ' 000 in simulation tests the component again: SimCadX was made by CreateObject (999 if not).
        Dim l_Log = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Example Publisher", "Volume Elnovia Server", "Volume_Elnovia_Server_log.txt")
        Assert.Contains("TEST : Code retour SimCadX = 3", File.ReadAllLines(l_Log).Last(Function(l) l.Contains("SimCadX")))
    End Sub

End Class
