Imports WELROLOR.Registry

Public Class RegistryTests
    <Fact>
    Public Sub Smoke()
        Dim r As New clsRegistry
        Assert.NotNull(r)
    End Sub
End Class
