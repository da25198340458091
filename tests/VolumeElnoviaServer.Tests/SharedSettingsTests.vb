Imports System.IO
Imports CalreVo.Kernel
Imports Volume_Elnovia_Server
Imports Xunit

''' <summary>The shared library's classes: settings file, env config files, client side of the protocol.</summary>
<Collection("Service")>
Public Class SharedSettingsTests

    <Fact>
    Public Sub GlobalSettings_RoundTripLeavesTheDefaultPortOutOfTheFile()
        ' The file holds only the port, so Load falls back to 120 tries and a wait of 30 for the
        ' two CadX keys.
        File.WriteAllText(Chemin_Settings(), "<?xml version=""1.0"" encoding=""UTF-8""?><sections><section name=""vmc.elnovia"">" &
                          "<item key=""vmc.elnovia.listening.port"" value=""17000"" /></section></sections>")
        Dim l_Settings As New claGlobalSettings
        l_Settings.Load()
        Assert.Equal(17000, l_Settings.Elnovia_Listening_port)
        Assert.Equal(120, l_Settings.CadX_Nb_Essais_Reponse_OK)
        Assert.Equal(30, l_Settings.CadX_Temps_Attente_Entre_Essais)

        l_Settings.Elnovia_Listening_port = 16000
        l_Settings.Elnovia_Config_Directory = "/srv/elnovia"
        ' After Save and SaveEmptyKeys, the file has no port key for the value 16000 and an empty
        ' value for the CadX retry count.
        l_Settings.Save()
        l_Settings.SaveEmptyKeys()
        Dim l_Texte = File.ReadAllText(Chemin_Settings())
        Assert.DoesNotContain("listening.port", l_Texte)
        Assert.Contains("<item key=""cadx.nb_essais_reponse_ok"" value="""" />", l_Texte)

        Dim l_Relu As New claGlobalSettings
        l_Relu.Load()
        ' On reload, the absent port key reads as 16000 and the empty CadX value as 120, so every
        ' value survives the round trip.
        Assert.Equal(16000, l_Relu.Elnovia_Listening_port)
        Assert.Equal("/srv/elnovia", l_Relu.Elnovia_Config_Directory)
        Assert.Equal(120, l_Relu.CadX_Nb_Essais_Reponse_OK)
    End Sub

    <Fact>
    Public Sub DataConfig_LoadsEachEnvFileAndRefusesAMissingFolder()
        Dim l_Dossier = Creer_Config(Dossier_Temporaire())
        ' This second env file, numbered 2, declares zero overlays and zero custom fields and
        ' turns VoluEdit images off.
        File.WriteAllText(Path.Combine(l_Dossier, "elnovia.config.env.2.xml"),
            "<?xml version=""1.0"" encoding=""UTF-8""?><sections><section name=""env""><item key=""id.string.env"" value=""deux"" />" &
            "<item key=""nom.env"" value=""Second"" /></section><section name=""vmc.elnovia.exchange"">" &
            "<item key=""elnovia.voluedit.image"" value=""False"" /><item key=""elnovia.voluedit.width"" value=""80"" /></section>" &
            "<section name=""vmc.elnovia.overlays""><item key=""overlays.number"" value=""0"" /></section>" &
            "<section name=""vmc.elnovia.custom.fields""><item key=""custom.fields.number"" value=""0"" /></section></sections>")
        Dim l_Ds As New dsConfigElnovia0

        ' Each env file gives one CONFIG_ELNOVIA row, and file 2's nom.env is found under
        ' NUM_CONFIG 2.
        Assert.True(New claDataConfigElnovia(l_Dossier).Load(l_Ds))
        Assert.Equal(2, l_Ds.CONFIG_ELNOVIA.Count)
        Assert.Equal("Second", l_Ds.CONFIG_ELNOVIA.FindByNUM_CONFIG(2).NOM_ENV)
        Assert.True(l_Ds.CONFIG_ELNOVIA.FindByNUM_CONFIG(1).VOLUEDIT_IMAGE)
        ' File 2 declares no overlays or fields, so the single rows are config 1's ETU overlay and
        ' Client field.
        Assert.Equal("ETU", l_Ds.CONFIG_OVERLAYS.Single().TYPE_OVERLAY)
        Assert.Equal("Client", l_Ds.CONFIG_CHAMPS.Single().NOM_CHAMP)
        Assert.True(l_Ds.CONFIG_CHAMPS.Single().FOR_LAYOUT)

        Dim l_Absent As New claDataConfigElnovia(Path.Combine(l_Dossier, "absent"))
        ' A missing folder makes Load return False and puts a French does-not-exist message in
        ' ErrorMsg.
        Assert.False(l_Absent.Load(l_Ds))
        Assert.Contains("n'existe pas", l_Absent.ErrorMsg)
    End Sub

    <Fact>
    Public Sub ProtocoleClient_FormatsARequestAndChecksTheAnswer()
        Dim l_Protocole As New claProtocoleClientElnovia(New ClaLocalisation(), 0)
        Dim l_Message As String = ""

        Dim l_Demande = l_Protocole.Format_Demande_Client("0303002")
        ' The request is 030, then three characters from 1-9 or A-Z, then the type without its
        ' first two characters.
        Assert.Matches("^030[1-9A-Z]{3}03002$", l_Demande)
        Dim l_Reponse = l_Demande & "OK052.0.5"
        ' An answer that echoes the request followed by OK is not an error. The by-reference
        ' answer is cut down to the payload after OK.
        Assert.False(l_Protocole.Gestion_Reponse_Serveur(l_Reponse, l_Message, False, False))
        Assert.Equal("052.0.5", l_Reponse)

        l_Reponse = "030ZZZ03004OK"
        ' An answer that does not repeat the last request gives 717. One that stops after the
        ' header gives 716.
        Assert.True(l_Protocole.Gestion_Reponse_Serveur(l_Reponse, l_Message, False, False))
        Assert.Contains("717", l_Message)
        l_Reponse = "030ZZZ"
        Assert.True(l_Protocole.Gestion_Reponse_Serveur(l_Reponse, l_Message, False, False))
        Assert.Contains("716", l_Message)

        ' Refusals come back as ERROR_ strings, not exceptions: 704 without Id_GUID, 705 for the
        ' same type once it is set, and 703 for type 0303009.
        Assert.Equal("ERROR_704", l_Protocole.Format_Demande_Client("0303001"))
        l_Protocole.Id_GUID = Guid.NewGuid().ToString()
        Assert.Equal("ERROR_705", l_Protocole.Format_Demande_Client("0303001"))
        Assert.Equal("ERROR_703", l_Protocole.Format_Demande_Client("0303009"))
    End Sub

    <Fact>
    Public Sub Gestion_Reponse_Serveur_MapsServerErrors()
        Dim oProtocole As New claProtocoleClientElnovia(New ClaLocalisation(), 0)
        Dim msg As String = "", reconnexion As Boolean, saisir As Boolean

        Dim reponse = "ERROR_610 (serveur redémarré)"
        ' Error 610 returns False but sets the reconnection flag.
        Assert.False(oProtocole.Gestion_Reponse_Serveur(reponse, msg, reconnexion, saisir))
        Assert.True(reconnexion)
        Assert.Contains("610", msg)

        reponse = "ERROR_1006 (absent)"
        ' Other server codes, such as 1006 and 619, return True with the code in the message.
        Assert.True(oProtocole.Gestion_Reponse_Serveur(reponse, msg, reconnexion, saisir))
        Assert.Contains("1006", msg)

        reponse = "ERROR_619"
        Assert.True(oProtocole.Gestion_Reponse_Serveur(reponse, msg, reconnexion, saisir))
        Assert.Contains("619", msg)
    End Sub

End Class
