Imports System.IO
Imports GBasic

''' <summary>GB started on the installation sample/setup builds, and its settings read through GConfig.</summary>
<Collection("Installation")>
Public Class InstallationTest

    <Fact>
    Public Sub GBInitReadsTheInstallationTheSetupBuilt()
        ' Use builds the installation on its first call and sets G7PATH, GPATH and the other
        ' folder variables that GB.Init reads.
        Dim folder As String = Installation.Use()
        Assert.True(GB.Init())
        Assert.Same(GB, GBGlobal.GB)
        ' GPath is taken as set in GPATH, with forward slashes, even though the test then appends
        ' backslash paths to it.
        Assert.Equal(folder & "/Data/Current", GB.GPath)
        Assert.Equal("S2025", GB.ActiveSeasonCode)
        Assert.Equal("Season 2025", GB.ActiveSeasonLabel)
        Assert.Equal("EN", GB.Language)
        Assert.Equal(GDeclaration.EDBDriverType.EAccess, GB.DBDriverType)
        Assert.True(Directory.Exists(GB.Drive), GB.Drive)
        Assert.True(GGBasic.IsNewCashDesk)
        ' the other casings of a folder, and the folders recorded for the next programs
        Assert.True(File.Exists(GB.GPath & "\ini\GdtaSale.ini"))
        Assert.True(File.Exists(GB.GLocalPath & "\Localini\GDevice.Ini"))
        ' The setup runs with HOME in the temporary folder, so the G7PATH it records lands in the
        ' Mono registry file under that HOME.
        Assert.Contains("<value name=""G7PATH"" type=""string"">" & folder & "/G7</value>", File.ReadAllText(folder & "/home/.mono/registry/CurrentUser/environment/values.xml"))
    End Sub

    <Fact>
    Public Sub GBInitFailsWithoutTheInstallationFolder()
        Installation.Use()
        ' This is set after Use, so Init sees a missing folder.
        Environment.SetEnvironmentVariable("G7PATH", "/nonexistent/G7")
        Try
            Assert.False(GB.Init())
            ' The error's Info names the variable and its value.
            Assert.Equal("G7PATH=/nonexistent/G7", GB.Error.Info)
        Finally
            ' Use sets the variables again on every call, which puts G7PATH back for the other
            ' tests in the collection.
            Installation.Use()
        End Try
    End Sub

    <Fact>
    Public Sub ConfigReadsAKeyOfTheInstallationIgnoringCase()
        Installation.Use()
        GB.Init()
        Dim c As New GConfig(GB.GPath & "\INI\GUIGImport.ini")
        Dim s As String = Nothing
        ' The section and key are given in a different case from the ini, and the key is still
        ' found.
        Assert.True(c.ReadString("database", "MESSAGE", "", s, False))
        Assert.Equal("Message\GMGUIGImport.mdb", s)
        ' A missing key gives False and puts the default into s.
        Assert.False(c.ReadString("Database", "None", "dflt", s))
        Assert.Equal("dflt", s)
        ' With a missing file and the last argument True, the failure is recorded in GB.Error
        ' under the method name.
        Assert.False(New GConfig(GB.GPath & "\INI\None.ini").ReadString("Database", "Message", "", s, True))
        Assert.Equal("ReadString", GB.Error.Method)
    End Sub

    <Fact>
    Public Sub MessageFileOfTheIniGivesItsTextsByGroupAndNumber()
        Installation.Use()
        GB.Init()
        ' as 004 GGUIImport.Init reads its message file
        Dim s As String = Nothing
        Assert.True(New GConfig(GB.GPath & "\INI\GUIGImport.ini").ReadString("Database", "Message", "", s, False))
        Dim MMessage As New GMMessage
        ' The ini holds the message file path relative to G7Path.
        Assert.True(MMessage.Init(GB.G7Path & "\" & s))
        Assert.Equal("Company", MMessage.FindMessage(2, 3))
        ' An unknown number in a known group gives an empty string rather than a failure.
        Assert.Equal("", MMessage.FindMessage(2, 99))
        Dim m As New GMessage, codes As String = ""
        ' FindFirstMessage fills m with the first message of group 2, and each FindNextMessage
        ' moves m on until it returns False. The codes join to "123456" in order.
        Dim found As Boolean = MMessage.FindFirstMessage(2, m)
        Do While found
            codes &= m.Code
            found = MMessage.FindNextMessage(m)
        Loop
        Assert.Equal("123456", codes)
        ' Init gives False when the message database does not exist.
        Assert.False(New GMMessage().Init(GB.G7Path & "\Message\None.mdb"))
    End Sub

End Class
