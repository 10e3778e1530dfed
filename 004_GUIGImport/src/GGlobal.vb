' Entry point that runs the import either interactively or as an automatic import driven by the
' command line. With an empty command line, main initialises GGUIImport, shows the connect dialog
' and runs the main form only when that dialog returns OK. With a non-empty command line,
' RunAutomatic builds its own cashier, cash desk and company, checks the season and then starts
' the named import.
Option Strict Off
Option Explicit On


Imports GBasic.GGBasic
Imports GBasic.GBString





Friend Module GGlobal

    ''' <summary>
    ''' Set only on the interactive path; its constructor also fills MMessage, Config and MHelp
    ''' below.
    ''' </summary>
    Public UI As GGUIImport
    Public MMessage As GBasic.GMMessage
    Public Config As GBasic.GConfig
    Public MHelp As GBasic.GMHelp

    <System.STAThread()>
    Public Sub main()
        'FIN3 GUI-Import
        'version      1.2 / 21.11.11
        'version      1.3 / 28.11.11    commentaires

        'cahier des charges:
        'expor dans G7 un fichier de saison ou de tarif

        'principe de fonctionnement:
        '   identique a celui du GUIGExport

        'fichiers et structures:
        '   identique a ceux du GUIGExport, plus 
        '   par contre, il faut faire le lien avec les fichier d excel ou autre

        GBasicCS.HandleException.ActivateExceptionHandler()
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

        Try
            ' run only one instance
            If UBound(System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)) <= 0 Then
                Dim succes As Boolean
                If LCase(Command()) = "" Then
                    UI = New GGUIImport
                    succes = UI.Init()
                    If succes Then
                        Dim Resultat As System.Windows.Forms.DialogResult
                        Using dlgConnect As New frmConnect
                            Resultat = dlgConnect.ShowDialog()
                        End Using
                        If Resultat = System.Windows.Forms.DialogResult.OK Then
                            System.Windows.Forms.Application.Run(frmMain.DefInstance)
                        End If
                    End If
                Else
                    succes = RunAutomatic()
                End If
            End If
        Finally
            ' Runs on every exit from main, including after an exception, so the resource manager
            ' is released in both modes.
            Skidata.Internationalization.ResourceFileManager.MyInstance.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Each step runs only if all earlier steps succeeded. GGUIImport.Init is not called on this
    ''' path, and the local Config hides the module-level one.
    ''' </summary>
    Private Function RunAutomatic() As Boolean
        'lance un import automatique

        Dim Config As New GBasic.GBString
        Dim Fichier As String
        Dim Params As String
        Dim Cashier As New GData.GCashier
        Dim CashDesk As New GData.GCashDesk
        Dim Company As New GData.GCompany
        Dim LockKey As New GBasic.GBString
        Dim Succes As Boolean
        Dim NI As New System.Windows.Forms.NotifyIcon
        Dim FormIcon As New frmConnect

        Fichier = ""
        Params = ""
        'params prend le code de la config
        'fichier prend l emplacement du fichier
        Config.Value = Command()
        ' The text before the comma is used below as the company code, and the text after it names
        ' the import to run; an empty second part stops the run here.
        Config.Separate(",", Fichier, Params, CompareMethod.Binary)
        Succes = Params <> ""

        ' A tray icon, taken from the connect form, stays visible while the automatic import runs;
        ' both are disposed at the end.
        NI.Icon = FormIcon.Icon
        NI.Visible = True

        If Succes Then
            Succes = GGImportGGImportGlobal_definst.GGIMP.Init(True)
        End If

        If Succes Then
            Cashier.CompanyCode.Value = Trim(Fichier)
            ' The automatic run always acts as cashier ADMIN of the given company.
            Cashier.Code.Value = "ADMIN"
            Succes = GDataGDGlobal_definst.GD.FindCompany(Cashier.CompanyCode, Company)
        End If

        If Succes Then
            Succes = GBasicGBGlobal_definst.GB.LockKey(LockKey)
        End If

        If Succes Then
            Succes = GDataGDGlobal_definst.GD.FindCashDeskWithLockKey(Company.Code, LockKey, CashDesk)
        End If

        If Succes Then
            GGImportGGImportGlobal_definst.GGIMP.InitAfterConnect(Cashier, CashDesk, Company)
        End If

        If Succes Then
            Succes = BrilaRixBrilaRixGlobal_definst.GADM.Init()
        End If
        'test si la saison en cours est la saison courante
        If Succes Then
            Dim Season As BrilaRix.GSeason
            Dim Log As GBasic.GLogFile
            Dim PLogFile As String

            Season = New BrilaRix.GSeason
            ' If there is no active season, or the active season is not the current one, the
            ' import stops; only the second case is written to log\GUIGGImport.log under the G7
            ' path.
            If Season.FindActive() Then
                If Not Season.isCurrent() Then
                    Log = New GBasic.GLogFile
                    PLogFile = GBasicGBGlobal_definst.GB.G7Path & "\log\GUIGGImport.log"
                    Log.Init(PLogFile)
                    Log.Log("La saison active n'est pas la saison courante, le traitement d'import " & Trim(Params) & " est stoppé", True, True)
                    Log.CloseLog()
                    Succes = False
                End If
            Else
                Succes = False
            End If
        End If
        If Succes Then
            GGImportGGImportGlobal_definst.GGIMP.RunAutomatic(Trim(Params))
        End If

        NI.Dispose()
        FormIcon.Dispose()

    End Function

End Module
