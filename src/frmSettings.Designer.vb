<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnWatchFolder = New System.Windows.Forms.Button()
        Me.btnTempFolder = New System.Windows.Forms.Button()
        Me.btnDestFolder = New System.Windows.Forms.Button()
        Me.tbWatchFolder = New System.Windows.Forms.TextBox()
        Me.tbTempFolder = New System.Windows.Forms.TextBox()
        Me.tbDestFolder = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.rbMKV = New System.Windows.Forms.RadioButton()
        Me.rbM4V = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.cbDebug = New System.Windows.Forms.CheckBox()
        Me.rbm4v2 = New System.Windows.Forms.RadioButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbXBMCIP = New System.Windows.Forms.TextBox()
        Me.tbXBMCUser = New System.Windows.Forms.TextBox()
        Me.tbXBMCPass = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Watch Folder"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Destination Folder"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Temporary Folder"
        '
        'btnWatchFolder
        '
        Me.btnWatchFolder.AutoSize = True
        Me.btnWatchFolder.Location = New System.Drawing.Point(123, 4)
        Me.btnWatchFolder.Name = "btnWatchFolder"
        Me.btnWatchFolder.Size = New System.Drawing.Size(27, 23)
        Me.btnWatchFolder.TabIndex = 3
        Me.btnWatchFolder.Text = "..."
        Me.btnWatchFolder.UseVisualStyleBackColor = True
        '
        'btnTempFolder
        '
        Me.btnTempFolder.AutoSize = True
        Me.btnTempFolder.Location = New System.Drawing.Point(123, 69)
        Me.btnTempFolder.Name = "btnTempFolder"
        Me.btnTempFolder.Size = New System.Drawing.Size(27, 23)
        Me.btnTempFolder.TabIndex = 4
        Me.btnTempFolder.Text = "..."
        Me.btnTempFolder.UseVisualStyleBackColor = True
        '
        'btnDestFolder
        '
        Me.btnDestFolder.AutoSize = True
        Me.btnDestFolder.Location = New System.Drawing.Point(123, 36)
        Me.btnDestFolder.Name = "btnDestFolder"
        Me.btnDestFolder.Size = New System.Drawing.Size(27, 23)
        Me.btnDestFolder.TabIndex = 5
        Me.btnDestFolder.Text = "..."
        Me.btnDestFolder.UseVisualStyleBackColor = True
        '
        'tbWatchFolder
        '
        Me.tbWatchFolder.Location = New System.Drawing.Point(156, 6)
        Me.tbWatchFolder.Name = "tbWatchFolder"
        Me.tbWatchFolder.Size = New System.Drawing.Size(591, 20)
        Me.tbWatchFolder.TabIndex = 6
        '
        'tbTempFolder
        '
        Me.tbTempFolder.Location = New System.Drawing.Point(156, 72)
        Me.tbTempFolder.Name = "tbTempFolder"
        Me.tbTempFolder.Size = New System.Drawing.Size(591, 20)
        Me.tbTempFolder.TabIndex = 7
        '
        'tbDestFolder
        '
        Me.tbDestFolder.Location = New System.Drawing.Point(156, 41)
        Me.tbDestFolder.Name = "tbDestFolder"
        Me.tbDestFolder.Size = New System.Drawing.Size(591, 20)
        Me.tbDestFolder.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Encoding Format"
        '
        'rbMKV
        '
        Me.rbMKV.AutoSize = True
        Me.rbMKV.Location = New System.Drawing.Point(123, 114)
        Me.rbMKV.Name = "rbMKV"
        Me.rbMKV.Size = New System.Drawing.Size(159, 17)
        Me.rbMKV.TabIndex = 10
        Me.rbMKV.TabStop = True
        Me.rbMKV.Text = "M4V (Apple TV Black - Fast)"
        Me.rbMKV.UseVisualStyleBackColor = True
        '
        'rbM4V
        '
        Me.rbM4V.AutoSize = True
        Me.rbM4V.Location = New System.Drawing.Point(123, 137)
        Me.rbM4V.Name = "rbM4V"
        Me.rbM4V.Size = New System.Drawing.Size(132, 17)
        Me.rbM4V.TabIndex = 11
        Me.rbM4V.Text = "M4V (Apple TV Gen 1)"
        Me.rbM4V.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(510, 239)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(76, 23)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(672, 239)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        Me.btnApply.Enabled = False
        Me.btnApply.Location = New System.Drawing.Point(591, 239)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 14
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'cbDebug
        '
        Me.cbDebug.AutoSize = True
        Me.cbDebug.Location = New System.Drawing.Point(298, 114)
        Me.cbDebug.Name = "cbDebug"
        Me.cbDebug.Size = New System.Drawing.Size(88, 17)
        Me.cbDebug.TabIndex = 15
        Me.cbDebug.Text = "Debug Mode"
        Me.cbDebug.UseVisualStyleBackColor = True
        '
        'rbm4v2
        '
        Me.rbm4v2.AutoSize = True
        Me.rbm4v2.Location = New System.Drawing.Point(123, 158)
        Me.rbm4v2.Name = "rbm4v2"
        Me.rbm4v2.Size = New System.Drawing.Size(133, 17)
        Me.rbm4v2.TabIndex = 16
        Me.rbm4v2.Text = "M4V (Apple TV  Black)"
        Me.rbm4v2.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 190)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "XBMC IP"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 213)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 13)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "XBMC Username"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(13, 239)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "XBMC Password"
        '
        'tbXBMCIP
        '
        Me.tbXBMCIP.Location = New System.Drawing.Point(123, 190)
        Me.tbXBMCIP.Name = "tbXBMCIP"
        Me.tbXBMCIP.Size = New System.Drawing.Size(198, 20)
        Me.tbXBMCIP.TabIndex = 20
        '
        'tbXBMCUser
        '
        Me.tbXBMCUser.Location = New System.Drawing.Point(123, 213)
        Me.tbXBMCUser.Name = "tbXBMCUser"
        Me.tbXBMCUser.Size = New System.Drawing.Size(198, 20)
        Me.tbXBMCUser.TabIndex = 21
        '
        'tbXBMCPass
        '
        Me.tbXBMCPass.Location = New System.Drawing.Point(123, 236)
        Me.tbXBMCPass.Name = "tbXBMCPass"
        Me.tbXBMCPass.Size = New System.Drawing.Size(198, 20)
        Me.tbXBMCPass.TabIndex = 22
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(759, 276)
        Me.Controls.Add(Me.tbXBMCPass)
        Me.Controls.Add(Me.tbXBMCUser)
        Me.Controls.Add(Me.tbXBMCIP)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.rbm4v2)
        Me.Controls.Add(Me.cbDebug)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rbM4V)
        Me.Controls.Add(Me.rbMKV)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbDestFolder)
        Me.Controls.Add(Me.tbTempFolder)
        Me.Controls.Add(Me.tbWatchFolder)
        Me.Controls.Add(Me.btnDestFolder)
        Me.Controls.Add(Me.btnTempFolder)
        Me.Controls.Add(Me.btnWatchFolder)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSettings"
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents btnWatchFolder As Button
    Friend WithEvents btnTempFolder As Button
    Friend WithEvents btnDestFolder As Button
    Friend WithEvents tbWatchFolder As TextBox
    Friend WithEvents tbTempFolder As TextBox
    Friend WithEvents tbDestFolder As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents rbMKV As RadioButton
    Friend WithEvents rbM4V As RadioButton
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnApply As Button
    Friend WithEvents cbDebug As CheckBox
    Friend WithEvents rbm4v2 As RadioButton
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents tbXBMCIP As TextBox
    Friend WithEvents tbXBMCUser As TextBox
    Friend WithEvents tbXBMCPass As TextBox
End Class
