' Startup sequence and shared objects for the interactive import run. Init brings up the
' application, UI, import and data layers in turn while a splash screen is shown. It then reads
' GUIGImport.ini for the message file and an optional picture name. The constructor must run
' first, because it creates the Config, MMessage and MHelp objects in GGlobal that Init reads
' from.
Option Strict Off
Option Explicit On

Imports GBasic.GGBasic

Friend Class GGUIImport

    Public Company As GData.GCompany
    Public Cashier As GData.GCashier
    Public PictureName As String

    Public Function Init() As Boolean
        'FIN3 GUIGImport.GGImport.Init
        'version      1.0 / 15.07.11
        'version      1.2 / 21.11.11       separation GNG et UI
        'version      1.3 / 28.11.11       commentaires

        'lit la config

        Dim succes As Boolean
        Dim PMessage As String

        PMessage = ""

        succes = GGPLApplication_definst.Init()


        ' And does not short-circuit, so the UI layer is initialised even when the application
        ' layer failed; either failure leaves succes False.
        succes = GUIGUIGlobal_definst.GU.Init() And succes

        GUIGUIGlobal_definst.GU.ShowSplash(GPLApplication.ApplicationEnum.Importation)

        If succes Then
            succes = GGImportGGImportGlobal_definst.GGIMP.Init(False)
        End If

        If succes Then
            succes = GDataGDGlobal_definst.GD.Init()
        End If

        If succes Then
            ' The result of Config.Init is not checked; a bad file shows up only through the reads
            ' below.
            Config.Init(GBasicGBGlobal_definst.GB.GPath & "\INI\GUIGImport.ini")
        End If

        If succes Then
            succes = Config.ReadString("Database", "Message", "", PMessage, False)
            PMessage = GBasicGBGlobal_definst.GB.G7Path & "\" & PMessage
            If succes Then
                succes = MMessage.Init(PMessage)
            End If

            If Not succes Then
                GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.EIConfigFile) & " GUIGImport", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, "")
            End If

        End If

        If succes Then
            ' A missing Picture entry is not an error: PictureName is cleared and succes is set
            ' back to True.
            succes = Config.ReadString("Parameters", "Picture", "", PictureName, False)
            If Not succes Then
                PictureName = ""
                succes = True
            End If
        End If

        ' The splash screen is closed on every path, whether or not a step failed.
        GUIGUIGlobal_definst.GU.UnloadSplash()
        Init = succes
    End Function

    ''' <summary>
    ''' Assigns the module-level Config, MMessage and MHelp in GGlobal, so a second instance
    ''' replaces the objects the first one set up.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'FIN3 GUIGImport.GGUIImport.Class_Initialize
        'version      1.0 / 18.07.11
        'version      1.3 / 28.11.11       commentaires

        Config = New GBasic.GConfig
        MMessage = New GBasic.GMMessage
        MHelp = New GBasic.GMHelp
        Cashier = New GData.GCashier
        Company = New GData.GCompany
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'FIN3 GUIGImport.GGUIImport.Class_Terminate
        'version      1.0 / 18.07.11
        'version      1.3 / 28.11.11       commentaires

        Config = Nothing
        MMessage = Nothing
        MHelp = Nothing

        Cashier = Nothing
        Company = Nothing
    End Sub
End Class
