Imports CalreVo.Kernel
Imports Volume_Elnovia_Server
Imports Xunit

Public Class ProtocoleClientTests

    <Fact>
    Public Sub Gestion_Reponse_Serveur_MapsServerErrors()
        Dim oProtocole As New claProtocoleClientElnovia(New ClaLocalisation(), 0)
        Dim msg As String = "", reconnexion As Boolean, saisir As Boolean

        Dim reponse = "ERROR_610 (serveur redémarré)"
        Assert.False(oProtocole.Gestion_Reponse_Serveur(reponse, msg, reconnexion, saisir))
        Assert.True(reconnexion)
        Assert.Contains("610", msg)

        reponse = "ERROR_1006 (absent)"
        Assert.True(oProtocole.Gestion_Reponse_Serveur(reponse, msg, reconnexion, saisir))
        Assert.Contains("1006", msg)
    End Sub

End Class
