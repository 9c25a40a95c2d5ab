Imports XMLGenerador

Public Class CifradoTests
    <Fact>
    Public Sub EncriptarYDesencriptarDevuelvenElTexto()
        Dim u As New Utilerias()
        Dim cifrado As String = u.Encrypt("Data Source=127.0.0.1;Initial Catalog=PV")
        Assert.NotEqual("Data Source=127.0.0.1;Initial Catalog=PV", cifrado)
        Assert.Equal("Data Source=127.0.0.1;Initial Catalog=PV", u.Desencrypt(cifrado))
        Assert.Equal("", u.Encrypt("  "))
    End Sub
End Class
