Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cboDistribution As System.Windows.Forms.ComboBox
    Friend WithEvents lblDistribution As System.Windows.Forms.Label
    Friend WithEvents chkThrottle As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblVersion = New System.Windows.Forms.Label
        Me.cboVersion = New System.Windows.Forms.ComboBox
        Me.cmdGetList = New System.Windows.Forms.Button
        Me.lstRecordings = New System.Windows.Forms.ListBox
        Me.cmdDownload = New System.Windows.Forms.Button
        Me.cmdConfirm = New System.Windows.Forms.Button
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.chkSound = New System.Windows.Forms.CheckBox
        Me.cboFS = New System.Windows.Forms.ComboBox
        Me.chkThrottle = New System.Windows.Forms.CheckBox
        Me.lblDistribution = New System.Windows.Forms.Label
        Me.cboDistribution = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(8, 12)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(96, 16)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Text = "Version of MAME:"
        '
        'cboVersion
        '
        Me.cboVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVersion.Items.AddRange(New Object() {"61", "60", "59", "58", "57", "56", "55", "54", "53", "37b16", "37b15", "37b14", "37b13", "37b12", "37b11", "37b10", "37b9", "37b8", "37b7", "37b6", "37b5", "37b4", "37b3", "37b2", "37b1", "36", "36rc2", "36rc1", "36b16", "36b15", "36b14", "36b13", "36b12", "36b11", "36b10", "36b9", "36b8", "36b7", "36b6", "36b5", "36b4", "36b3", "36b2", "36b1", "35", "35rc2", "35rc1", "35b13", "35b12", "35b11", "35b10", "35b9", "35b8", "35b7", "35b6", "35b5", "35b4", "35b3", "35b2", "35b1", "34", "34rc2", "34rc1", "34b8", "34b7", "34b6", "34b5", "34b4", "34b3", "34b2", "34b1", "33", "33rc1", "33b7", "33b6", "33b5", "33b4", "33b3", "33b2", "33b1", "31", "30"})
        Me.cboVersion.Location = New System.Drawing.Point(104, 8)
        Me.cboVersion.Name = "cboVersion"
        Me.cboVersion.Size = New System.Drawing.Size(184, 21)
        Me.cboVersion.TabIndex = 2
        '
        'cmdGetList
        '
        Me.cmdGetList.Enabled = False
        Me.cmdGetList.Location = New System.Drawing.Point(292, 8)
        Me.cmdGetList.Name = "cmdGetList"
        Me.cmdGetList.Size = New System.Drawing.Size(84, 20)
        Me.cmdGetList.TabIndex = 3
        Me.cmdGetList.Text = "Get List"
        '
        'lstRecordings
        '
        Me.lstRecordings.Enabled = False
        Me.lstRecordings.Location = New System.Drawing.Point(8, 44)
        Me.lstRecordings.Name = "lstRecordings"
        Me.lstRecordings.Size = New System.Drawing.Size(280, 329)
        Me.lstRecordings.TabIndex = 4
        '
        'cmdDownload
        '
        Me.cmdDownload.Enabled = False
        Me.cmdDownload.Location = New System.Drawing.Point(292, 44)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(84, 20)
        Me.cmdDownload.TabIndex = 5
        Me.cmdDownload.Text = "Playback INP"
        '
        'cmdConfirm
        '
        Me.cmdConfirm.Enabled = False
        Me.cmdConfirm.Location = New System.Drawing.Point(292, 356)
        Me.cmdConfirm.Name = "cmdConfirm"
        Me.cmdConfirm.Size = New System.Drawing.Size(84, 20)
        Me.cmdConfirm.TabIndex = 6
        Me.cmdConfirm.Text = "Confirm"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 380)
        Me.staBar.Name = "staBar"
        Me.staBar.Size = New System.Drawing.Size(384, 16)
        Me.staBar.TabIndex = 7
        Me.staBar.Text = "Ready"
        '
        'chkSound
        '
        Me.chkSound.Location = New System.Drawing.Point(292, 116)
        Me.chkSound.Name = "chkSound"
        Me.chkSound.Size = New System.Drawing.Size(84, 16)
        Me.chkSound.TabIndex = 8
        Me.chkSound.Text = "Use Sound"
        '
        'cboFS
        '
        Me.cboFS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFS.Items.AddRange(New Object() {"FS 0", "FS 1", "FS 2", "FS 3", "FS 4", "FS 5", "FS 6", "FS 7", "FS 8", "FS 9", "FS 10", "FS 11", "Auto FS"})
        Me.cboFS.Location = New System.Drawing.Point(292, 68)
        Me.cboFS.Name = "cboFS"
        Me.cboFS.Size = New System.Drawing.Size(84, 21)
        Me.cboFS.TabIndex = 9
        '
        'chkThrottle
        '
        Me.chkThrottle.Location = New System.Drawing.Point(292, 96)
        Me.chkThrottle.Name = "chkThrottle"
        Me.chkThrottle.Size = New System.Drawing.Size(84, 16)
        Me.chkThrottle.TabIndex = 10
        Me.chkThrottle.Text = "Throttle"
        '
        'lblDistribution
        '
        Me.lblDistribution.Location = New System.Drawing.Point(292, 144)
        Me.lblDistribution.Name = "lblDistribution"
        Me.lblDistribution.Size = New System.Drawing.Size(84, 16)
        Me.lblDistribution.TabIndex = 11
        Me.lblDistribution.Text = "Distribution:"
        '
        'cboDistribution
        '
        Me.cboDistribution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDistribution.Items.AddRange(New Object() {"Windows", "MAME32"})
        Me.cboDistribution.Location = New System.Drawing.Point(292, 164)
        Me.cboDistribution.Name = "cboDistribution"
        Me.cboDistribution.Size = New System.Drawing.Size(84, 21)
        Me.cboDistribution.TabIndex = 12
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(384, 396)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.cboDistribution, Me.lblDistribution, Me.chkThrottle, Me.cboFS, Me.chkSound, Me.staBar, Me.cmdConfirm, Me.cmdDownload, Me.lstRecordings, Me.cmdGetList, Me.cboVersion, Me.lblVersion})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MARP Confirm Automation"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents cboFS As System.Windows.Forms.ComboBox
    Friend WithEvents cboVersion As System.Windows.Forms.ComboBox
    Friend WithEvents cmdGetList As System.Windows.Forms.Button
    Friend WithEvents lstRecordings As System.Windows.Forms.ListBox
    Friend WithEvents chkSound As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents cmdConfirm As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar

End Class
