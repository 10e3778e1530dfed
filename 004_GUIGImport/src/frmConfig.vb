' Lets a user with the "SEUpdate" permission pick the main form's background picture. On load it
' shows the current picture path, sets localized captions and enables editing only with that
' permission. OK saves the path under "Parameters" in the configuration, reloads the main form's
' background from that file and closes; Cancel closes without saving.
Imports Skidata.Internationalization
Imports GBasicCS.Basic
Friend Class frmConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set once on load from the cashier's "SEUpdate" permission; UpdateContext uses it to enable
    ''' OK, Search and the path field.
    ''' </summary>
    Private AllowUpd As Boolean

    Private Enum EfrmCongig
        ETitle
        EcmdOK
        EcmdCancel
        EcmdSearch
        ElblLogo
        EPicture
    End Enum
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Res gates each step: if the configuration write fails, the picture and background stay
        ' unchanged and the dialog stays open.
        Dim Res As Boolean = True

        If Res Then
            Res = GGlobal.Config.WriteString("Parameters", "Picture", mskLogo.Text)
        End If
        If Res Then
            GGlobal.UI.PictureName = Trim(mskLogo.Text)
            ' The old image is kept so it can be disposed only after the new one is assigned; a
            ' missing or unreadable file leaves no background.
            Dim OldImage As System.Drawing.Image = frmMain.DefInstance.BackgroundImage
            If GGlobal.UI.PictureName <> "" Then
                Try
                    frmMain.DefInstance.BackgroundImage = System.Drawing.Image.FromFile(GGlobal.UI.PictureName)
                Catch ex As Exception
                    frmMain.DefInstance.BackgroundImage = Nothing
                End Try
            Else
                frmMain.DefInstance.BackgroundImage = Nothing
            End If
            If OldImage IsNot Nothing Then OldImage.Dispose()
        End If
        If Res Then
            Me.Close()
        End If
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click

        GUI.GGUI.PicBrowser(mskLogo.Text)

    End Sub

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        AllowUpd = GGlobal.UI.Cashier.Allow("SEUpdate")

        mskLogo.Text = GGlobal.UI.PictureName

        loadMessage()

        ' The size the form loads with becomes the smallest it can be resized to.
        MinimumSize = Size

        UpdateContext()

    End Sub
    Private Sub loadMessage()

        cmdOK.Text = GGlobal.MMessage.FindMessage(eFunction.EMSFunctionImport, EfrmCongig.EcmdOK)
        cmdCancel.Text = GGlobal.MMessage.FindMessage(eFunction.EMSFunctionImport, EfrmCongig.EcmdCancel)
        Me.Text = GGlobal.MMessage.FindMessage(eFunction.EMSFunctionImport, EfrmCongig.ETitle)

        lblLogo.Text = GGlobal.MMessage.FindMessage(eFunction.EMSFunctionImport, EfrmCongig.ElblLogo)

    End Sub
    Private Sub UpdateContext()

        cmdOK.Enabled = AllowUpd
        cmdSearch.Enabled = AllowUpd
        mskLogo.Enabled = AllowUpd

    End Sub
    Private Sub mskLogo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mskLogo.TextChanged

        ' The full path shows as a tooltip only past 54 characters: a 60-character path gets one,
        ' a 40-character path gets an empty tip.
        ToolTip1.SetToolTip(mskLogo, IIf(Len(mskLogo.Text) > 54, mskLogo.Text, ""))

    End Sub
End Class
