Imports CalreVo.Kernel
Imports Xunit

Public Class SQLServerInfoToolsTests

    <Fact>
    Public Sub ClaSQLServerInfoTools_ReportsNothingWithoutTheInstanceAndNamesVersions()
        ' No SQL Server key on this machine: neither route finds the instance.
        Assert.Equal("", ClaSQLServerInfoTools.Controler_Installation())
        ' Known versions come back as a release name with the version in brackets: 10.50 gives
        ' 2008 R2 and 11.0 gives 2012.
        Assert.Equal("2008 R2 (10.50.1600.1)", ClaSQLServerInfoTools.Get_Description_From_Version("10.50.1600.1"))
        Assert.Equal("2012 (11.0.2100.60)", ClaSQLServerInfoTools.Get_Description_From_Version("11.0.2100.60"))
        ' 13.0.1601.5 comes back unchanged, and an empty version gives an empty string.
        Assert.Equal("13.0.1601.5", ClaSQLServerInfoTools.Get_Description_From_Version("13.0.1601.5"))
        Assert.Equal("", ClaSQLServerInfoTools.Get_Description_From_Version(""))
    End Sub

End Class
