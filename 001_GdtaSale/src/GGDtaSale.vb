' Initializes the shared library globals once per process, in a fixed order, and then reads this
' module's own settings from GdtaSale.ini under GB.GPath. Each library's Init must succeed before
' the next one runs, and the first failure returns False straight away without setting InitOK, so
' a later call starts again from the beginning. Once the libraries are up, the config file gives
' the name of a message file, which is loaded relative to GB.G7Path. The optional KeyCards setting
' is then split into KeyCodes, and InitOK caches overall success.
Imports GBasic
Imports GData

Public Class GGDtaSale
    ''' <summary>
    ''' Init all needed components
    ''' </summary>
    Public Shared Function Init() As Boolean
        Dim s As String
        Dim sw As String

        s = ""
        sw = ""

        ' Only a fully successful earlier call short-circuits here, because every failure path
        ' leaves InitOK False.
        If InitOK Then
            Return True
        End If

        Init = GBasicGBGlobal_definst.GB.Init(True, "", "")
        If Not (Init) Then
            Return False
        End If

        ' The shared Error object is taken from GB only after GB is initialized; Person2Client
        ' later fills it before tracing.
        [Error] = GBasicGBGlobal_definst.GB.Error

        Init = GDataGDGlobal_definst.GD.Init()
        If Not (Init) Then
            Return False
        End If

        Init = GSaleGSLGlobal_definst.GSL.Init()
        If Not (Init) Then
            Return False
        End If

        Init = GGClientGGCGlobal_definst.GGC.Init(False, "")
        If Not (Init) Then
            Return False
        End If

        Init = GDta.GGDta.Init()
        If Not (Init) Then
            Return False
        End If

        Init = GSDControlGSDGlobal_definst.GGSDC.Init()
        If Not (Init) Then
            Return False
        End If

        Init = MyGcard.GC.Init()
        If Not (Init) Then
            Return False
        End If

        ' config must be pointed at the file before the ReadString calls below.
        config.Init(GBasicGBGlobal_definst.GB.GPath & "\ini\GdtaSale.ini")

        If Init Then

            ' Database/Message holds a file name; if it cannot be read, this is reported as a
            ' missing config file and the message load is skipped.
            Init = config.ReadString("Database", "Message", "", s, False)
            If Not Init Then
                GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.eInitMessagesConfigFileNotFound) & " GdtaSale.ini", "GGdtaSale", System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
            End If

            If Init Then
                Init = MMessage.Init(GBasicGBGlobal_definst.GB.G7Path & "\" & s)
                If Not Init Then
                    GBasicGBGlobal_definst.GB.ErrorInitMessage(GGBasic.MessageForInit(GGBasic.EInitMessages.eInitMessagesNotRead) & " GdtaSale", "GGdtaSale", System.Reflection.MethodInfo.GetCurrentMethod.Name, "")
                End If
            End If
        End If

        If Init Then
            Init = config.ReadString("Parameter", "KeyCards", "", sw, False)
            If Init Then
                Init = Not (sw = "")
            End If
            If Init Then
                KeyCodes = sw.Split(";"c)
            End If

            ' KeyCards is optional: a missing or empty value leaves KeyCodes unassigned and does
            ' not fail Init. For example, "A;B;" gives three entries, the last one empty.
            Init = True
        End If

        ' InitOK is only True if the config file and message file both loaded.
        InitOK = Init

        Return Init
    End Function

End Class
