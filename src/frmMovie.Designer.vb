<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMovie
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMovie))
        Me.lbMovies = New System.Windows.Forms.ListBox()
        Me.rtbOverview = New System.Windows.Forms.RichTextBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.pbartwork = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnWriteTags = New System.Windows.Forms.Button()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbCheckDVD = New System.Windows.Forms.ToolStripButton()
        Me.tbnSettings = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.chkupdates = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FileSystemWatcher1 = New System.IO.FileSystemWatcher()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnViewLog = New System.Windows.Forms.Button()
        Me.btnRetry = New System.Windows.Forms.Button()
        Me.btnForceSearch = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.pbartwork, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbMovies
        '
        Me.lbMovies.FormattingEnabled = True
        Me.lbMovies.Location = New System.Drawing.Point(12, 53)
        Me.lbMovies.Name = "lbMovies"
        Me.lbMovies.Size = New System.Drawing.Size(265, 199)
        Me.lbMovies.TabIndex = 0
        '
        'rtbOverview
        '
        Me.rtbOverview.Location = New System.Drawing.Point(347, 53)
        Me.rtbOverview.Name = "rtbOverview"
        Me.rtbOverview.Size = New System.Drawing.Size(360, 91)
        Me.rtbOverview.TabIndex = 1
        Me.rtbOverview.Text = ""
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(344, 171)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(40, 13)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "lblDate"
        '
        'pbartwork
        '
        Me.pbartwork.Location = New System.Drawing.Point(306, 207)
        Me.pbartwork.Name = "pbartwork"
        Me.pbartwork.Size = New System.Drawing.Size(317, 198)
        Me.pbartwork.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbartwork.TabIndex = 3
        Me.pbartwork.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(283, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Overview:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(286, 170)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Released:"
        '
        'btnWriteTags
        '
        Me.btnWriteTags.Enabled = False
        Me.btnWriteTags.Location = New System.Drawing.Point(56, 299)
        Me.btnWriteTags.Name = "btnWriteTags"
        Me.btnWriteTags.Size = New System.Drawing.Size(86, 23)
        Me.btnWriteTags.TabIndex = 6
        Me.btnWriteTags.Text = "Convert Now"
        Me.btnWriteTags.UseVisualStyleBackColor = True
        '
        'btnQuit
        '
        Me.btnQuit.Location = New System.Drawing.Point(56, 386)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(86, 23)
        Me.btnQuit.TabIndex = 20
        Me.btnQuit.Text = "Quit"
        Me.btnQuit.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripButton, Me.ToolStripSeparator1, Me.tbCheckDVD, Me.tbnSettings, Me.ToolStripSeparator3, Me.chkupdates, Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(719, 25)
        Me.ToolStrip1.TabIndex = 21
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "&Open"
        Me.OpenToolStripButton.ToolTipText = "Choose an MKV, AVI, or M4V file to convert/tag"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tbCheckDVD
        '
        Me.tbCheckDVD.Name = "tbCheckDVD"
        Me.tbCheckDVD.Size = New System.Drawing.Size(70, 22)
        Me.tbCheckDVD.Text = "Check DVD"
        Me.tbCheckDVD.ToolTipText = "Check the optical drives for a DVD movie"
        '
        'tbnSettings
        '
        Me.tbnSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tbnSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbnSettings.Name = "tbnSettings"
        Me.tbnSettings.Size = New System.Drawing.Size(53, 22)
        Me.tbnSettings.Text = "Settings"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'chkupdates
        '
        Me.chkupdates.Name = "chkupdates"
        Me.chkupdates.Size = New System.Drawing.Size(110, 22)
        Me.chkupdates.Text = "Check For Updates"
        Me.chkupdates.ToolTipText = "Check for updates from www.updatesite.example"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "About this application"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'FileSystemWatcher1
        '
        Me.FileSystemWatcher1.EnableRaisingEvents = True
        Me.FileSystemWatcher1.IncludeSubdirectories = True
        Me.FileSystemWatcher1.SynchronizingObject = Me
        '
        'btnViewLog
        '
        Me.btnViewLog.Location = New System.Drawing.Point(56, 328)
        Me.btnViewLog.Name = "btnViewLog"
        Me.btnViewLog.Size = New System.Drawing.Size(86, 23)
        Me.btnViewLog.TabIndex = 22
        Me.btnViewLog.Text = "View Log"
        Me.btnViewLog.UseVisualStyleBackColor = True
        '
        'btnRetry
        '
        Me.btnRetry.Enabled = False
        Me.btnRetry.Location = New System.Drawing.Point(56, 357)
        Me.btnRetry.Name = "btnRetry"
        Me.btnRetry.Size = New System.Drawing.Size(86, 23)
        Me.btnRetry.TabIndex = 23
        Me.btnRetry.Text = "Retry Fails"
        Me.btnRetry.UseVisualStyleBackColor = True
        '
        'btnForceSearch
        '
        Me.btnForceSearch.Location = New System.Drawing.Point(56, 270)
        Me.btnForceSearch.Name = "btnForceSearch"
        Me.btnForceSearch.Size = New System.Drawing.Size(86, 23)
        Me.btnForceSearch.TabIndex = 24
        Me.btnForceSearch.Text = "Force Search"
        Me.btnForceSearch.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 37)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Matches:"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(56, 270)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 23)
        Me.btnCancel.TabIndex = 26
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'frmMovie
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(719, 421)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnForceSearch)
        Me.Controls.Add(Me.btnRetry)
        Me.Controls.Add(Me.btnViewLog)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.btnWriteTags)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbartwork)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.rtbOverview)
        Me.Controls.Add(Me.lbMovies)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMovie"
        Me.Text = "ConverTag"
        CType(Me.pbartwork, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbMovies As ListBox
    Friend WithEvents rtbOverview As RichTextBox
    Friend WithEvents lblDate As Label
    Friend WithEvents pbartwork As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnWriteTags As Button
    Friend WithEvents btnQuit As Button
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents OpenToolStripButton As ToolStripButton
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents FileSystemWatcher1 As IO.FileSystemWatcher
    Friend WithEvents tbCheckDVD As ToolStripButton
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents btnViewLog As Button
    Friend WithEvents chkupdates As ToolStripButton
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents btnRetry As Button
    Friend WithEvents btnForceSearch As Button
    Friend WithEvents tbnSettings As ToolStripButton
    Friend WithEvents Label3 As Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
