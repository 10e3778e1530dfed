' Initialises the export user interface in a fixed chain where each step runs only if every
' earlier step succeeded: application, UI, export and data libraries, then the INI file, the
' message file, the picture name and the help file. The constructor must run first, because it
' creates the shared Config, MMessage and MHelp objects in GGlobal that Init fills. A splash
' screen stays up during the chain and is unloaded before Init returns, whether or not it
' succeeded.
Option Strict Off
Option Explicit On

Imports GBasic.GGBasic
Imports GBasic

Friend Class GGUIExport
	
	Friend PictureName As String
	
	Public Function Init() As Boolean
		Dim bResult As Boolean
		Dim sMainMessageFilename As String = ""
        Dim sHelpFilename As String = ""

		'- ----------------------
		'- Initialisation of GUI
		'- ----------------------

        bResult = GGPLApplication_definst.Init()
		' VB's And does not short-circuit, so GU.Init runs even when the application init failed;
		' the result is True only if both succeed.
		bResult = GUIGUIGlobal_definst.GU.Init And bResult
		
        GUIGUIGlobal_definst.GU.ShowSplash(GPLApplication.ApplicationEnum.Export)

		If bResult Then
			' Interactive start passes False here, while RunAutomatic passes True.
			bResult = GGExportGGExportGlobal_definst.GGEXP.Init(False)
		End If
		
		If bResult Then
			bResult = GDataGDGlobal_definst.GD.Init
		End If

        If bResult Then
            Config.Init(GBasicGBGlobal_definst.GB.GPath & "\INI\GUIGExport.ini")
        End If

		If bResult Then
			bResult = Config.ReadString("Database", "Message", "", sMainMessageFilename, False)
			' The INI value is a file name relative to G7Path.
			sMainMessageFilename = GBasicGBGlobal_definst.GB.G7Path & "\" & sMainMessageFilename
			
            If bResult Then
                bResult = GGlobal.MMessage.Init(sMainMessageFilename)
            End If

            If Not bResult Then
                ' Only a failure to read or load the message file is reported here; earlier
                ' failures just end the chain.
                GBasicGBGlobal_definst.GB.ErrorInitMessage(GBasic.GGBasic.MessageForInit(GBasic.GGBasic.EInitMessages.SKGUIGExport) & " GUIGExport", Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, "")
            End If
        End If

        If bResult Then
            bResult = Config.ReadString("Parameters", "Picture", "", PictureName, False)

            ' A missing picture entry does not fail initialisation: the name is cleared and the
            ' chain continues.
            If Not bResult Then
                PictureName = ""
                bResult = True
            End If
        End If

        If bResult Then
            ' The help file is optional; when the entry is empty, MHelp keeps its previous file
            ' name.
            Config.ReadString("Help", "HelpFile", "", sHelpFilename, False)
            If sHelpFilename <> "" Then
                GGlobal.MHelp.FileName = GBasicGBGlobal_definst.GB.GHelpPath & "\" & sHelpFilename
            End If
        End If


        GUIGUIGlobal_definst.GU.UnloadSplash()

		Init = bResult
		
	End Function
	
	''' <summary>
	''' Creates the shared objects used across the program, replacing any earlier instances.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
        GGlobal.Config = New GConfig
        GGlobal.MMessage = New GMMessage
        GGlobal.MHelp = New GMHelp
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
        GGlobal.Config = Nothing
        GGlobal.MMessage = Nothing
        GGlobal.MHelp = Nothing
	End Sub
End Class
