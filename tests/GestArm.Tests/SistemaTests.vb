Imports Xunit
Imports zenriVan

Public Class SistemaTests

    Private ReadOnly sis As New ComWrappSistema

    Public Sub New()
        Db.Recarregar()
    End Sub

    <Fact>
    Public Sub J7_LicencaEBaseDeDadosVemDasDefinicoes()
        Assert.Equal("EXP;INV", sis.LicenciamentoModulosGet())
        Assert.Equal(AppVersao.AppEG, sis.LicenciamentoVersaoGet())
        Assert.Equal("localhost", sis.BdServer())
        Assert.Equal("gestarm", sis.BDDataBase())
        Assert.Equal("gestarm", sis.BdUserId())
        Assert.Equal("gestarm", sis.BdUserPassword())
        Assert.StartsWith("metadata=res://*/GestArmModel.csdl|res://*/GestArmModel.ssdl|res://*/GestArmModel.msl;provider=System.Data.SqlClient;", sis.BdConnectionGet())
    End Sub

End Class
