' Starts the export program and chooses between an interactive and an unattended run. If another
' process with the same name already exists, it does nothing. With no command-line arguments, it
' initialises through GGUIExport, shows the connect dialog and runs the main form only after OK.
' With arguments, RunAutomatic connects under a company and runs one export batch without any
' form. The resource file manager is disposed in Finally on every path.
Option Strict Off
Option Explicit On

Imports GBasic.GGBasic
Imports GBasic

Module GGlobal

    ''' <summary>
    ''' Shared state used by every form; MMessage, Config and MHelp are created by the GGUIExport
    ''' constructor.
    ''' </summary>
    Public UI As GGUIExport
    Public MMessage As GMMessage
    Public Config As GConfig
    Public MHelp As GMHelp

<STAThread()>
Public Sub main()

    GBasicCS.HandleException.ActivateExceptionHandler()
    Application.EnableVisualStyles()
    Application.SetCompatibleTextRenderingDefault(False)

    Try
        ' The process list includes this process, so UBound 0 means it is alone; any higher value
        ' means another copy runs and the program exits.
        If Not (UBound(System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)) > 0) Then
            If Command() = "" Then 'No log
                Dim bResult As Boolean

                UI = New GGUIExport
                bResult = UI.Init

                If bResult Then
                    Dim frm As frmConnect = New frmConnect
                    ' The connect dialog is disposed before the main form starts, whatever the
                    ' user chose.
                    Dim Result As DialogResult = frm.ShowDialog()
                    frm.Dispose()

                    If Result = DialogResult.OK Then
                        System.Windows.Forms.Application.Run(frmMain.DefInstance)
                    End If
                End If
            Else
                Dim bResult As Boolean

                bResult = RunAutomatic()
            End If
        End If
    Finally
        Skidata.Internationalization.ResourceFileManager.MyInstance.Dispose()
    End Try
End Sub

''' <summary>
''' Runs one export from the command line without user interaction. Separate splits the text at ","
''' into company code and export code, and an empty export code stops the run. Each later step runs
''' only if all earlier steps succeeded.
''' </summary>
Private Function RunAutomatic() As Boolean
    Dim bResult As Boolean
    Dim sLine As New GBString
    Dim sOperators As New GBString
    Dim sCompanyCode As String = ""
    Dim sCode As String = ""
    Dim sGExport As New GGExport.GBatch
    Dim sDate As New GBDate
    Dim sCashier As New GData.GCashier
    Dim Notify As System.Windows.Forms.NotifyIcon = New System.Windows.Forms.NotifyIcon
    ' The form is created only so the tray icon can reuse its icon.
    Dim frm As New frmConnect
    Dim tmpLog As GBasic.GLogFile
    Dim sLogName As String
    Dim oSeason As BrilaRix.GSeason


    sLine.Value = Command()

    sLine.Separate(",", sCompanyCode, sCode)

    bResult = (sCode <> "")

    Notify.Icon = frm.Icon
    Notify.Visible = True

    If bResult Then
        bResult = GGExportGGExportGlobal_definst.GGEXP.Init(True)
    End If
    If bResult Then
        bResult = BrilaRixBrilaRixGlobal_definst.GADM.Init
    End If

    If bResult Then

        Notify.Text = GGPLApplication_definst.GetApplicationName(GPLApplication.ApplicationEnum.Export)

        ' A synthetic cashier with code "AUTO" is set before connecting, so the connection is made
        ' under the given company.
        sCashier.CompanyCode.Value = Trim(sCompanyCode)
        sCashier.Code.Value = "AUTO"
        sCashier.Name.Value = "Automatic"
        GGExportGGExportGlobal_definst.GGEXP.Cashier = sCashier
        bResult = GGExportGGExportGlobal_definst.GGEXP.ConnectDBUnderCompany()


        'Load company data into global object
        If bResult Then
            bResult = GDataGDGlobal_definst.GD.FindCompany(sCashier.CompanyCode, GGExportGGExportGlobal_definst.GGEXP.Company)
        End If

    End If

    If bResult Then
        'If the active season is not the current date season, the export data
        'procedure will be stop
        oSeason = New BrilaRix.GSeason

        ' The export stops if no season is active, or if the active season is not current; only
        ' the second case writes a log entry.
        If oSeason.FindActive Then
            If (Not oSeason.isCurrent) Then
                tmpLog = New GBasic.GLogFile
                sLogName = GBasicGBGlobal_definst.GB.G7Path & "\log\GUIGGExport.log"
                tmpLog.Init(sLogName)
                tmpLog.Log("La saison active n'est pas la saison courante, le traitement d'export " & Trim(sCode) & " est stoppé", True, True)
                tmpLog.CloseLog()
                bResult = False
            End If
        Else
            bResult = False
        End If
    End If

    If bResult Then
        sOperators.Value = Trim(sCode)

        ' The batch is looked up by company and the trimmed export code.
        bResult = sGExport.Find(sCashier.CompanyCode, sOperators)
    End If

    If bResult Then
        ' A batch that is found but not flagged for automatic runs is not executed.
        bResult = sGExport.AllowAutomatic.Value
    End If

    If bResult Then
        Notify.Text = Trim(Notify.Text) & ": " & sGExport.Code.Value

        ' Batches that need dates get the default running dates, because no user is present to
        ' enter them.
        If sGExport.NeedDates Then
            GGExportGGExportGlobal_definst.GGEXP.SetDefaultRunningDates(sGExport)
        End If

        bResult = sGExport.Run
    End If

    ' Disposing the icon removes it from the notification area.
    Notify.Dispose()
    frm.Dispose()
End Function

End Module
