Imports System.Drawing
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports GUI

''' <summary>GU's field rules: a date field and a period, each label marked red while its field is wrong.</summary>
<Collection("Windows")>
Public Class GUIGlobalTest

    ''' <summary>
    ''' GU is the shared instance taken from GUIGlobal.GU, so every test here reads and changes that
    ''' one object.
    ''' </summary>
    Private ReadOnly GU As GUIGlobal = GUIGlobal.GU

    <Fact>
    Public Sub InitReadsGUIsOwnTexts()
        Installation.Use()
        ' Because AndAlso stops at the first False, GU.Init runs only after GBasic's Init has
        ' succeeded; the texts asserted below come from what GU.Init reads.
        Assert.True(GBasic.GB.Init() AndAlso GU.Init())
        Assert.Equal("Cancel", GU.Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.ECancel))
        Assert.Equal("Save As", GU.Translator.GetGlobalMessage(GDeclaration.EGGUIDglobalMessages.EGMSaveAs))
        ' GetCleanMessage, as these two cases show: "&Photo path :" loses its lone ampersand and
        ' its trailing " :", and "&Save && close..." keeps one ampersand of the pair and drops its
        ' dots.
        Assert.Equal("Photo path", GU.Translator.GetCleanMessage("&Photo path :"))
        Assert.Equal("Save & close", GU.Translator.GetCleanMessage("&Save && close..."))
    End Sub

    <Fact>
    Public Sub DateFieldIsValidOnlyWhenFilledWithARealDate()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' fr-FR makes dates read day first, so "04/03/2026" is 4 March; the earlier culture is
        ' restored in Finally so other tests keep theirs.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
        Try
            Assert.Equal("__/__/____", GU.NODATE)
            Assert.False(GU.IsDateFieldValid(GU.NODATE))
            Assert.False(GU.IsDateFieldValid("04/03/____"))
            ' Every digit is typed, yet the date is still refused because February has no 31st.
            Assert.False(GU.IsDateFieldValid("31/02/2026"))
            Assert.True(GU.IsDateFieldValid("04/03/2026"))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub PeriodNeedsTwoDatesInOrderAndMarksTheWrongLabels()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
        Dim lblStart As New Label, lblEnd As New Label
        Try
            ' A start after its end marks both labels red.
            Assert.False(GU.IsPeriodFieldValid("31/03/2026", "01/03/2026", lblStart, lblEnd))
            Assert.Equal(Color.Red, lblStart.BackColor)
            Assert.Equal(Color.Red, lblEnd.BackColor)
            ' With the start unfilled and a valid end, only the start's label is red, so each call
            ' also clears the red left on the end's label by the call before.
            Assert.False(GU.IsPeriodFieldValid(GU.NODATE, "01/03/2026", lblStart, lblEnd))
            Assert.Equal(Color.Red, lblStart.BackColor)
            Assert.NotEqual(Color.Red, lblEnd.BackColor)
            ' Equal dates pass, so a period may last a single day.
            Assert.True(GU.IsPeriodFieldValid("01/03/2026", "01/03/2026", lblStart, lblEnd))
            Assert.NotEqual(Color.Red, lblStart.BackColor)
            Assert.NotEqual(Color.Red, lblEnd.BackColor)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
