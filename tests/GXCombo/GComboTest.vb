Imports GData
Imports GXCombo

''' <summary>The company list of 004/005 frmConnect: its own SQL on GD.DSN, the code of the row chosen.</summary>
<Collection("Installation")>
Public Class GComboTest

    <Fact>
    Public Sub CompanyComboListsTheCompaniesAndGivesTheCode()
        Installation.Use()
        Assert.True(GBasic.GB.Init() AndAlso GD.Init())
        Dim GcmbCompany As New GCombo
        GcmbCompany.BeginInit()
        GcmbCompany.MaxLength = 5
        GcmbCompany.EndInit()
        ' as loadGcmbCompany sets it
        GcmbCompany.DSN = GD.DSN
        GcmbCompany.SQL = "SELECT ltrim(rtrim(Code)) as CCode,Code+' '+Name As CodeLabel FROM Company  ORDER BY Code,Name"
        GcmbCompany.BoundColumn = "CCode"
        GcmbCompany.ListField = "CodeLabel"
        Dim list As Windows.Forms.ComboBox = GcmbCompany.Controls.OfType(Of Windows.Forms.ComboBox)().Single()
        Assert.Equal({"01 Company 1"}, list.Items.Cast(Of String)())
        Assert.Equal(-1, GcmbCompany.SelectedIndex)
        Assert.Equal(1, GD.NumberOfCompany)
        GcmbCompany.BoundText = GD.CompanyCode.Value
        Assert.Equal(0, GcmbCompany.SelectedIndex)
        Assert.Equal("01", GcmbCompany.Text)
        ' a code typed chooses its row; one not listed chooses none
        GcmbCompany.Text = "02"
        Assert.Equal(-1, GcmbCompany.SelectedIndex)
        Assert.Equal("", GcmbCompany.BoundText)
        GcmbCompany.Text = "01"
        Assert.Equal("01", GcmbCompany.BoundText)
        GcmbCompany.GConnectClose()
    End Sub

End Class
