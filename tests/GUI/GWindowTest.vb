Imports System.Windows.Forms
Imports GPLApplication
Imports GUI

''' <summary>What a main window shows: its caption (application, company, user) and its status bar's text.</summary>
<Collection("Windows")>
Public Class GWindowTest

    <Fact>
    Public Sub TitleNamesTheApplicationTheCompanyAndTheUser()
        ' Title writes its caption into the Text of the Form held in Frm.
        Dim f As New GForm With {.Frm = New Form}
        ' An empty last argument adds no part to the caption, while "2026" in the second call adds
        ' " - 2026".
        f.Title(ApplicationEnum.AppliGExport, "Company 1", "ADMIN", "")
        Assert.Equal(GetApplicationTitle(ApplicationEnum.Export) & " - Company 1 - ADMIN", f.Frm.Text)
        f.Title(ApplicationEnum.ApplicationGGImport, "Company 1", "Doe John", "2026")
        Assert.Equal(GetApplicationTitle(ApplicationEnum.Importation) & " - Company 1 - Doe John - 2026", f.Frm.Text)
    End Sub

    <Fact>
    Public Sub StateWritesItsPanelOrTheBarItself()
        Dim bar As New StatusBar
        Dim s As New GStatusBar(bar)
        ' With its panels not shown, State writes the bar's own Text.
        s.State(GStatusBar.EState.EWorking, "Reading...")
        Assert.Equal("Reading...", bar.Text)
        bar.ShowPanels = True
        bar.Panels.Add("")
        bar.Panels.Add("")
        ' Once the panels show, state 2 writes the second panel (index 1), and the bar's Text
        ' stays "Reading...".
        s.State(2, "(50)")
        Assert.Equal("(50)", bar.Panels(1).Text)
        Assert.Equal("Reading...", bar.Text)
    End Sub

End Class
