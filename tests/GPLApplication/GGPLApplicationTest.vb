Imports GPLApplication

''' <summary>The applications' names, titles and icons.</summary>
Public Class GGPLApplicationTest

    <Fact>
    Public Sub InitLoadsAnIconForEveryApplication()
        Dim a As New GGPLApplication
        ' Init loads the icons that both calls below rely on; the second call is made without an
        ' instance.
        Assert.True(a.Init())
        Assert.NotNull(a.GetApplicationIcon(ApplicationEnum.IqImport))
        Assert.NotNull(GetApplicationIcon(ApplicationEnum.GExport))
        ' Two different applications must not share a name.
        Assert.NotEqual(a.GetApplicationName(ApplicationEnum.Importation), a.GetApplicationName(ApplicationEnum.Export))
    End Sub

End Class
