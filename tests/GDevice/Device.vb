Imports System.IO
Imports GBasic
Imports GDevice

''' <summary>003 started as its callers start it (New GDevGlobal().GDev.Init) on the sample installation.</summary>
Friend Module Device

    Public Function Start() As GGDevice
        Installation.Use()
        Dim dev As GGDevice = New GDevGlobal().GDev
        Assert.True(dev.Init(), GB.Error.ToString())
        Return dev
    End Function

    ''' <summary>Init once more from the settings: the lists it fills emptied first, as a new process has them.</summary>
    Public Sub Reinit(ByVal dev As GGDevice)
        dev.ResetPrintersAndReaders()
        GPT.SavePT(New GPT)
        For Each catalogue In {GetType(GPrinterType).GetField("_printerTypes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static),
                               GetType(GReaderType).GetField("_readerTypes", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)}
            CType(catalogue.GetValue(Nothing), IList).Clear()
        Next
        GetType(GGDevice).Assembly.GetType("GDevice.GGlobal").GetField("InitOk").SetValue(Nothing, False)
        Assert.True(dev.Init(), GB.Error.ToString())
    End Sub

    ''' <summary>After a test that changed the installation: rebuilt as the setup makes it (the season's copy of GDevice.ini dropped), 003 read again.</summary>
    Public Sub Reinstall(ByVal dev As GGDevice)
        dev.DisconnectDB()
        File.Delete(Native(GB.GLocalPath & "\LocalIni\" & GB.ActiveSeasonCode & "\GDevice.ini"))
        Installation.Rebuild()
        Reinit(dev)
    End Sub

    ''' <summary>The files of a print folder (PRINT\WAIT ...) of this machine.</summary>
    Public Function Files(ByVal folder As String) As String()
        Return Directory.GetFiles(Native(GB.GLocalPath & "\" & folder))
    End Function

    Public Function Native(ByVal path As String) As String
        Return SqlStandIn.SqliteDb.NativePath(path)
    End Function

End Module
