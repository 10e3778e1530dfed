' A form that loads a .jpa file's text into txtFile, encrypts or decrypts it with GCryptor into a
' temporary file, shows the result and can copy the shown file elsewhere. lastOperation records
' the last step, and UpdateContext uses it to enable Encrypt and Decrypt only after a successful
' Load. tmpFilePath is built once when the form loads, is the target of every encrypt and decrypt,
' and is deleted when the form closes. filePathDisplayed tracks which file Save As copies.
Option Explicit On
Partial Friend Class frmEncryption
	Inherits System.Windows.Forms.Form
	
	Private Enum EFileOperation
		EFONone = 0
		EFOLoad = 1
		EFOEncrypt = 2
		EFODecrypt = 3
	End Enum

	Private Enum EfrmCrypt
		ETitle
		EcmdEncrypt
		EcmdDecrypt
		ElblCodingType
	End Enum

	Private lastOperation As EFileOperation
	Private filePathDisplayed As String
	Private tmpFilePath As String
	
	Private Sub LoadMessage()
		Me.Text = GGlobal.MMessage.FindMessage(11, 0)
		Me.cmdCancel.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGMCancel)
		Me.cmdSaveAs.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGMSaveAs) & "..."
		Me.cmdLoadFile.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGMLoadFile)
		Me.cmdEncrypt.Text = GGlobal.MMessage.FindMessage(11, 1)
		Me.cmdDecrypt.Text = GGlobal.MMessage.FindMessage(11, 2)
		Me.lblPath.Text = GUIGUIGlobal_definst.GU.Translator.GetGlobalMessage(GUI.GDeclaration.EGGUIDglobalMessages.EGMPath)
		Me.lblCodingType.Text = GGlobal.MMessage.FindMessage(11, 3)
	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub
	
	Private Sub cmdEncrypt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEncrypt.Click
		
		Dim cryptor As GBasic.GCryptor
		Dim ret As Boolean
		
		' SelectedIndex + 1 turns the combo position into the coding type number, so the single
		' "jpa" entry at index 0 gives 1.
		cryptor = New GBasic.GCryptor(cmbCryptorCodingType.SelectedIndex + 1)
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		' Reads from the path in txtPath, not from filePathDisplayed, and always writes to the
		' same tmpFilePath.
		ret = cryptor.EncryptFile((txtPath.Text), tmpFilePath)
		If ret Then
			lastOperation = EFileOperation.EFOEncrypt
			' LoadFile shows the output and points filePathDisplayed at the temp file, so Save As
			' copies the result. Its UpdateContext call then disables Encrypt and Decrypt because
			' lastOperation is no longer EFOLoad.
			LoadFile((tmpFilePath))
		End If
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub cmdDecrypt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDecrypt.Click
		
		Dim cryptor As GBasic.GCryptor
		Dim ret As Boolean
		
		cryptor = New GBasic.GCryptor(cmbCryptorCodingType.SelectedIndex + 1)
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		ret = cryptor.DecryptFile((txtPath.Text), tmpFilePath)
		If ret Then
			lastOperation = EFileOperation.EFODecrypt
			LoadFile((tmpFilePath))
		End If
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub cmdLoadFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadFile.Click
		
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		' UpdateContext is called again below because LoadFile runs its own call before
		' lastOperation is set here. On failure, EFONone keeps Encrypt and Decrypt disabled.
		If LoadFile((txtPath.Text)) Then
			lastOperation = EFileOperation.EFOLoad
		Else
			lastOperation = EFileOperation.EFONone
		End If
		UpdateContext()
		Me.Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub cmdSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveAs.Click
		
		Dim File As New System.Windows.Forms.SaveFileDialog
		
		With File
			.CheckPathExists = True
			.OverwritePrompt = True
			If .ShowDialog() = Windows.Forms.DialogResult.OK Then
				' Copies whichever file was last shown, which is the temp output after an encrypt
				' or decrypt.
				If Not GBasicGBGlobal_definst.GB.CopyFile(filePathDisplayed, .FileName) Then
					GUI.GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error)
				End If
			End If
		End With
		
	End Sub

	Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click

		Dim File As New System.Windows.Forms.OpenFileDialog

		With File
			.InitialDirectory = GBasicGBGlobal_definst.GB.G7Path & "\MODELDB"
			.Filter = "(*.jpa)|*.jpa"
			.ShowReadOnly = False
			.CheckFileExists = True
			.CheckPathExists = True
			If .ShowDialog() <> Windows.Forms.DialogResult.OK Then
				Exit Sub
			End If
			txtPath.Text = .FileName
			' Choosing a new path drops the previous load state, so Load must run again before
			' Encrypt or Decrypt are enabled.
			lastOperation = EFileOperation.EFONone
		End With

		UpdateContext()

	End Sub
	
	Private Sub frmEncryption_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' For example, a temp directory of C:\Temp and a tick count of 12345 give C:\Temp\_12345.
		tmpFilePath = GBasicGBGlobal_definst.GB.FSystem.GetTempDir & "\_" & GBasicGBGlobal_definst.GB.FSystem.GetTickCount
		
		cmbCryptorCodingType.Items.Clear()
		cmbCryptorCodingType.Items.Add("jpa")
		cmbCryptorCodingType.SelectedIndex = 0
		LoadMessage()
		UpdateContext()
	End Sub
	
	Private Sub UpdateContext()
		
		' Depends on the shown text rather than on lastOperation, so an empty loaded file cannot
		' be saved.
		cmdSaveAs.Enabled = (txtFile.Text <> "")
		cmdEncrypt.Enabled = (lastOperation = EFileOperation.EFOLoad)
		cmdDecrypt.Enabled = (lastOperation = EFileOperation.EFOLoad)
		cmdLoadFile.Enabled = (Trim(txtPath.Text) <> "")
		
	End Sub
	
	''' <summary>
	''' On both Exit Function paths LoadFile is never assigned and so returns False. On success it
	''' returns res, which is True at that point.
	''' </summary>
	Private Function LoadFile(ByRef path As String) As Boolean
		
		Dim File As System.IO.StreamReader
		Dim strBuf As String
		Dim res As Boolean
		Dim err As System.Exception
		
		strBuf = ""
		' Cleared before the access check, so a failed load leaves the box empty and Save As
		' disabled once UpdateContext runs.
		txtFile.Text = ""
		res = GBasicGBGlobal_definst.GB.FileIsAccessible(path)
		If Not res Then
			GUI.GErrorMessage.Display(GBasicGBGlobal_definst.GB.Error)
			Exit Function
		End If
		Try 
			File = New System.IO.StreamReader((path), System.Text.Encoding.Default)
		Catch err
			GGlobal.GADMI.Error.InitWithString(err.Message, GBasic.GDeclaration.EErrorLevel.ELError, "frmEncryption", "LoadFile", path)
			GUI.GErrorMessage.Display(GGlobal.GADMI.Error)
			Exit Function
		End Try
		
		'Read Line by Line
		Do Until File.EndOfStream
			strBuf = File.ReadLine
			' Each line is rejoined with vbCrLf, so LF-only line ends show as CRLF and a final
			' newline is added. This affects only the display, because Save As copies the file
			' itself.
			txtFile.Text = txtFile.Text & strBuf & vbCrLf
		Loop 
		
		filePathDisplayed = path
		UpdateContext()
		
		File.Close()
		File.Dispose()
		
		LoadFile = res
		
	End Function
	
	Private Sub frmEncryption_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
		Dim file As New GBasic.GBasicFile
		
		file.Path = tmpFilePath
		' Removes the shared temporary output. A file saved through Save As is a separate copy and
		' is not touched.
		file.Delete()
	End Sub
End Class
