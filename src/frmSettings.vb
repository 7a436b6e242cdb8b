''' <summary>
''' Edits the working folders, the XBMC login, the debug flag and the encode format for the movie
''' form. Folders and format are written to the registry with SaveSetting as soon as they are
''' chosen, while the login reaches My.Settings only through OK or Apply. The shared variables
''' movetofolder, tempfolder and watchfolder are kept in step with their text boxes in both
''' directions. On close, t and updatetimer are started and the watcher is pointed at watchfolder.
''' On disposal, frmMovie is re-enabled.
''' </summary>
Public Class frmSettings

    ''' <summary>
    ''' Disposed fires after FormClosed, so frmMovie gets focus back only once this form is gone.
    ''' </summary>
    Private Sub frmSettings_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        My.Forms.frmMovie.Enabled = True
        My.Forms.frmMovie.Focus()
    End Sub

    Private Sub frmSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        t.Start()
        updatetimer.Start()
        ' An empty watch folder leaves the watcher's current path unchanged.
        If watchfolder <> "" Then My.Forms.frmMovie.FileSystemWatcher1.Path = watchfolder
    End Sub

    Private Sub frmSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub


    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The folder boxes are filled first: a login box's TextChanged copies all three folder boxes
        ' into the folders.
        tbDestFolder.Text() = movetofolder
        tbWatchFolder.Text() = watchfolder
        tbTempFolder.Text = tempfolder
        tbXBMCPass.Text() = My.Settings.XBMCPass
        tbXBMCIP.Text() = My.Settings.XBMCIP
        tbXBMCUser.Text = My.Settings.XBMCID
        ' A change to the check state here raises cbDebug_CheckedChanged, which calls
        ' enablebuttons during load.
        If DebugMode = True Then
            cbDebug.Checked() = True
        Else
            cbDebug.Checked() = False
        End If
        ' Buttons are switched on here only when all three folders are set; otherwise any later
        ' field or option change turns them on through enablebuttons.
        If Not tbDestFolder.Text = "" And Not tbTempFolder.Text = "" And Not tbWatchFolder.Text = "" Then
            btnApply.Enabled = True
            btnCancel.Enabled = True
            btnOK.Enabled = True
        End If
        ' A missing or unknown registry value selects the third option and writes M4V2 back, so
        ' the key exists after the first load.
        If GetSetting("Convertag", "Encode", "Setting", "") = "MKV" Then
            rbMKV.Checked = True
        ElseIf GetSetting("Convertag", "Encode", "Setting", "") = "M4V" Then
            rbM4V.Checked = True
        Else
            rbm4v2.Checked = True
            SaveSetting("Convertag", "Encode", "Setting", "M4V2")
        End If
    End Sub

    ''' <summary>
    ''' Folder boxes are copied into the shared variables on Leave, not on every keystroke. Typed
    ''' folders are not saved to the registry here; only the browse buttons call SaveSetting for
    ''' them.
    ''' </summary>
    Private Sub Fields_Changed(sender As Object, e As EventArgs) Handles tbDestFolder.Leave, _
        tbTempFolder.Leave, _
        tbWatchFolder.Leave, _
        tbXBMCIP.TextChanged, tbXBMCPass.TextChanged, tbXBMCUser.TextChanged
        movetofolder = tbDestFolder.Text
        tempfolder = tbTempFolder.Text
        watchfolder = tbWatchFolder.Text
        enablebuttons()
    End Sub

    ''' <summary>
    ''' A switch raises this twice, once for the old button and once for the new one. Each call
    ''' writes whichever button is checked, so the last write matches the selection.
    ''' </summary>
    Private Sub rbFormat_CheckedChanged(sender As Object, e As EventArgs) Handles rbMKV.CheckedChanged, rbM4V.CheckedChanged, rbm4v2.CheckedChanged
        If rbMKV.Checked Then
            SaveSetting("Convertag", "Encode", "Setting", "MKV")
        ElseIf rbM4V.Checked Then
            SaveSetting("Convertag", "Encode", "Setting", "M4V")
        Else
            SaveSetting("Convertag", "Encode", "Setting", "M4V2")
        End If
        enablebuttons()
    End Sub

    Private Sub FolderButton_Click(sender As Object, e As EventArgs) Handles btnDestFolder.Click, btnWatchFolder.Click, btnTempFolder.Click
        Dim savefolder As Object = ""
        ' The handler branches on the late-bound Name of the clicked button.
        Select Case sender.name.tostring
            Case "btnWatchFolder"
                ' The dialog reopens until the choice is non-empty and differs from movetofolder.
                ' Cancel keeps the previous choice, so cancelling the first dialog reopens it.
                ' Every attempt is saved, and the last one is read back.
                Do
                    FolderBrowserDialog1.SelectedPath = watchfolder
                    If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        savefolder = FolderBrowserDialog1.SelectedPath
                    End If
                    SaveSetting("Convertag", "Folders", "WatchFolder", savefolder)
                Loop While savefolder = "" Or savefolder = movetofolder
                watchfolder = GetSetting("Convertag", "Folders", "WatchFolder", "")
            Case "btnDestFolder"
                ' Same rule against watchfolder, but only the accepted folder is saved.
                Do
                    FolderBrowserDialog1.SelectedPath = movetofolder
                    If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        savefolder = FolderBrowserDialog1.SelectedPath
                    End If
                Loop While savefolder = watchfolder Or savefolder = ""
                SaveSetting("Convertag", "Folders", "Moveto", savefolder)
                movetofolder = GetSetting("Convertag", "Folders", "Moveto", "")
            Case "btnTempFolder"
                FolderBrowserDialog1.SelectedPath = tempfolder
                ' Temp folder has no check; cancel keeps the current value, which is saved again.
                If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then tempfolder = FolderBrowserDialog1.SelectedPath
                SaveSetting("Convertag", "Folders", "tempfolder", tempfolder)
        End Select
        ' Setting Text does not raise Leave, so Fields_Changed does not run here.
        tbDestFolder.Text() = movetofolder
        tbTempFolder.Text() = tempfolder
        tbWatchFolder.Text() = watchfolder
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        My.Settings.XBMCID = tbXBMCUser.Text
        My.Settings.XBMCIP = tbXBMCIP.Text
        My.Settings.XBMCPass = tbXBMCPass.Text
        My.Settings.Save()
        ' SetCmdLine runs after the login is saved.
        Call SetCmdLine()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Reload drops only unsaved My.Settings values. Registry writes, folder variables and
        ' DebugMode changed in this session are kept.
        My.Settings.Reload()
        Call SetCmdLine()
        Me.Close()
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        My.Settings.XBMCID = tbXBMCUser.Text
        My.Settings.XBMCIP = tbXBMCIP.Text
        My.Settings.XBMCPass = tbXBMCPass.Text
        My.Settings.Save()
        Call SetCmdLine()
    End Sub


    Private Sub cbDebug_CheckedChanged(sender As Object, e As EventArgs) Handles cbDebug.CheckedChanged
        If cbDebug.Checked Then
            DebugMode = True
        Else
            DebugMode = False
        End If
        enablebuttons()
    End Sub

    ''' <summary>
    ''' Every field, format and debug change calls this. Nothing here turns the buttons off again.
    ''' </summary>
    Public Sub enablebuttons()
        btnApply.Enabled = True
        btnCancel.Enabled = True
        btnOK.Enabled = True
    End Sub

    Private Sub Label5_Click(sender As Object, e As EventArgs) Handles Label5.Click

    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click

    End Sub
End Class
