<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle_Datagrid As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.dgvPIDS = New System.Windows.Forms.DataGridView
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.rbRTP = New System.Windows.Forms.RadioButton
        Me.rbRAW = New System.Windows.Forms.RadioButton
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btBrowseInput = New System.Windows.Forms.Button
        Me.tbFileName = New System.Windows.Forms.TextBox
        Me.tbPort = New System.Windows.Forms.TextBox
        Me.tbAddress = New System.Windows.Forms.TextBox
        Me.rbInputFile = New System.Windows.Forms.RadioButton
        Me.rbInputMulticast = New System.Windows.Forms.RadioButton
        Me.btStartStop = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.tbRTPStats = New System.Windows.Forms.TextBox
        Me.tbMessagesTS = New System.Windows.Forms.TextBox
        Me.gpTSStats = New System.Windows.Forms.GroupBox
        Me.tbTSStats = New System.Windows.Forms.TextBox
        Me.UpdateStats = New System.Windows.Forms.Timer(Me.components)
        Me.bwReader = New System.ComponentModel.BackgroundWorker
        Me.Tabs = New System.Windows.Forms.TabControl
        Me.TabPIDs = New System.Windows.Forms.TabPage
        Me.TabTSMessages = New System.Windows.Forms.TabPage
        Me.TabPAT = New System.Windows.Forms.TabPage
        Me.tbMessagesPAT = New System.Windows.Forms.TextBox
        Me.TabPMT = New System.Windows.Forms.TabPage
        Me.tbMessagesPMT = New System.Windows.Forms.TextBox
        Me.cbPause = New System.Windows.Forms.CheckBox
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cbDumpSetting = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btBrowseDump = New System.Windows.Forms.Button
        Me.tbDumpFilename = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.tbDumpStats = New System.Windows.Forms.TextBox
        CType(Me.dgvPIDS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.gpTSStats.SuspendLayout()
        Me.Tabs.SuspendLayout()
        Me.TabPIDs.SuspendLayout()
        Me.TabTSMessages.SuspendLayout()
        Me.TabPAT.SuspendLayout()
        Me.TabPMT.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvPIDS
        '
        Me.dgvPIDS.AllowUserToAddRows = False
        Me.dgvPIDS.AllowUserToDeleteRows = False
        Me.dgvPIDS.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPIDS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPIDS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPIDS.Location = New System.Drawing.Point(3, 3)
        Me.dgvPIDS.Name = "dgvPIDS"
        Me.dgvPIDS.ReadOnly = True
        DataGridViewCellStyle_Datagrid.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvPIDS.RowsDefaultCellStyle = DataGridViewCellStyle_Datagrid
        Me.dgvPIDS.Size = New System.Drawing.Size(1003, 468)
        Me.dgvPIDS.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.rbRTP)
        Me.GroupBox4.Controls.Add(Me.rbRAW)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(117, 70)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Encapsulation:"
        '
        'rbRTP
        '
        Me.rbRTP.AutoSize = True
        Me.rbRTP.Checked = True
        Me.rbRTP.Location = New System.Drawing.Point(6, 42)
        Me.rbRTP.Name = "rbRTP"
        Me.rbRTP.Size = New System.Drawing.Size(47, 17)
        Me.rbRTP.TabIndex = 1
        Me.rbRTP.TabStop = True
        Me.rbRTP.Text = "RTP"
        Me.rbRTP.UseVisualStyleBackColor = True
        '
        'rbRAW
        '
        Me.rbRAW.AutoSize = True
        Me.rbRAW.Location = New System.Drawing.Point(6, 19)
        Me.rbRAW.Name = "rbRAW"
        Me.rbRAW.Size = New System.Drawing.Size(47, 17)
        Me.rbRAW.TabIndex = 0
        Me.rbRAW.Text = "Raw"
        Me.rbRAW.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.btBrowseInput)
        Me.GroupBox5.Controls.Add(Me.tbFileName)
        Me.GroupBox5.Controls.Add(Me.tbPort)
        Me.GroupBox5.Controls.Add(Me.tbAddress)
        Me.GroupBox5.Controls.Add(Me.rbInputFile)
        Me.GroupBox5.Controls.Add(Me.rbInputMulticast)
        Me.GroupBox5.Location = New System.Drawing.Point(135, 12)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(482, 70)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Source:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(298, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Port:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(112, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "IP Address:"
        '
        'btBrowseInput
        '
        Me.btBrowseInput.Location = New System.Drawing.Point(401, 39)
        Me.btBrowseInput.Name = "btBrowseInput"
        Me.btBrowseInput.Size = New System.Drawing.Size(75, 23)
        Me.btBrowseInput.TabIndex = 5
        Me.btBrowseInput.Text = "Browse..."
        Me.btBrowseInput.UseVisualStyleBackColor = True
        '
        'tbFileName
        '
        Me.tbFileName.Location = New System.Drawing.Point(105, 41)
        Me.tbFileName.Name = "tbFileName"
        Me.tbFileName.Size = New System.Drawing.Size(280, 20)
        Me.tbFileName.TabIndex = 4
        '
        'tbPort
        '
        Me.tbPort.Location = New System.Drawing.Point(334, 18)
        Me.tbPort.Name = "tbPort"
        Me.tbPort.Size = New System.Drawing.Size(51, 20)
        Me.tbPort.TabIndex = 3
        Me.tbPort.Text = "1234"
        '
        'tbAddress
        '
        Me.tbAddress.Location = New System.Drawing.Point(179, 18)
        Me.tbAddress.Name = "tbAddress"
        Me.tbAddress.Size = New System.Drawing.Size(113, 20)
        Me.tbAddress.TabIndex = 2
        '
        'rbInputFile
        '
        Me.rbInputFile.AutoSize = True
        Me.rbInputFile.Location = New System.Drawing.Point(6, 42)
        Me.rbInputFile.Name = "rbInputFile"
        Me.rbInputFile.Size = New System.Drawing.Size(41, 17)
        Me.rbInputFile.TabIndex = 1
        Me.rbInputFile.Text = "File"
        Me.rbInputFile.UseVisualStyleBackColor = True
        '
        'rbInputMulticast
        '
        Me.rbInputMulticast.AutoSize = True
        Me.rbInputMulticast.Checked = True
        Me.rbInputMulticast.Location = New System.Drawing.Point(6, 19)
        Me.rbInputMulticast.Name = "rbInputMulticast"
        Me.rbInputMulticast.Size = New System.Drawing.Size(93, 17)
        Me.rbInputMulticast.TabIndex = 0
        Me.rbInputMulticast.TabStop = True
        Me.rbInputMulticast.Text = "UDP Multicast"
        Me.rbInputMulticast.UseVisualStyleBackColor = True
        '
        'btStartStop
        '
        Me.btStartStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btStartStop.ForeColor = System.Drawing.Color.DarkGreen
        Me.btStartStop.Location = New System.Drawing.Point(908, 108)
        Me.btStartStop.Name = "btStartStop"
        Me.btStartStop.Size = New System.Drawing.Size(114, 52)
        Me.btStartStop.TabIndex = 0
        Me.btStartStop.Text = "Start"
        Me.btStartStop.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.tbRTPStats)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 89)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(314, 138)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Input Statistics:"
        '
        'tbRTPStats
        '
        Me.tbRTPStats.BackColor = System.Drawing.Color.White
        Me.tbRTPStats.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbRTPStats.Location = New System.Drawing.Point(7, 19)
        Me.tbRTPStats.Multiline = True
        Me.tbRTPStats.Name = "tbRTPStats"
        Me.tbRTPStats.ReadOnly = True
        Me.tbRTPStats.Size = New System.Drawing.Size(301, 113)
        Me.tbRTPStats.TabIndex = 1
        '
        'tbMessagesTS
        '
        Me.tbMessagesTS.BackColor = System.Drawing.Color.White
        Me.tbMessagesTS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMessagesTS.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbMessagesTS.Location = New System.Drawing.Point(3, 3)
        Me.tbMessagesTS.Multiline = True
        Me.tbMessagesTS.Name = "tbMessagesTS"
        Me.tbMessagesTS.ReadOnly = True
        Me.tbMessagesTS.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbMessagesTS.Size = New System.Drawing.Size(1003, 468)
        Me.tbMessagesTS.TabIndex = 0
        '
        'gpTSStats
        '
        Me.gpTSStats.Controls.Add(Me.tbTSStats)
        Me.gpTSStats.Location = New System.Drawing.Point(332, 89)
        Me.gpTSStats.Name = "gpTSStats"
        Me.gpTSStats.Size = New System.Drawing.Size(260, 138)
        Me.gpTSStats.TabIndex = 9
        Me.gpTSStats.TabStop = False
        Me.gpTSStats.Text = "TS Statistics:"
        '
        'tbTSStats
        '
        Me.tbTSStats.BackColor = System.Drawing.Color.White
        Me.tbTSStats.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbTSStats.Location = New System.Drawing.Point(6, 19)
        Me.tbTSStats.Multiline = True
        Me.tbTSStats.Name = "tbTSStats"
        Me.tbTSStats.ReadOnly = True
        Me.tbTSStats.Size = New System.Drawing.Size(248, 113)
        Me.tbTSStats.TabIndex = 0
        '
        'UpdateStats
        '
        Me.UpdateStats.Interval = 1000
        '
        'bwReader
        '
        Me.bwReader.WorkerSupportsCancellation = True
        '
        'Tabs
        '
        Me.Tabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Tabs.CausesValidation = False
        Me.Tabs.Controls.Add(Me.TabPIDs)
        Me.Tabs.Controls.Add(Me.TabTSMessages)
        Me.Tabs.Controls.Add(Me.TabPAT)
        Me.Tabs.Controls.Add(Me.TabPMT)
        Me.Tabs.Location = New System.Drawing.Point(12, 249)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(1017, 500)
        Me.Tabs.TabIndex = 11
        '
        'TabPIDs
        '
        Me.TabPIDs.Controls.Add(Me.dgvPIDS)
        Me.TabPIDs.Location = New System.Drawing.Point(4, 22)
        Me.TabPIDs.Name = "TabPIDs"
        Me.TabPIDs.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPIDs.Size = New System.Drawing.Size(1009, 474)
        Me.TabPIDs.TabIndex = 1
        Me.TabPIDs.Text = "PIDs"
        Me.TabPIDs.UseVisualStyleBackColor = True
        '
        'TabTSMessages
        '
        Me.TabTSMessages.Controls.Add(Me.tbMessagesTS)
        Me.TabTSMessages.Location = New System.Drawing.Point(4, 22)
        Me.TabTSMessages.Name = "TabTSMessages"
        Me.TabTSMessages.Padding = New System.Windows.Forms.Padding(3)
        Me.TabTSMessages.Size = New System.Drawing.Size(1009, 474)
        Me.TabTSMessages.TabIndex = 0
        Me.TabTSMessages.Text = "TS Messages"
        Me.TabTSMessages.UseVisualStyleBackColor = True
        '
        'TabPAT
        '
        Me.TabPAT.Controls.Add(Me.tbMessagesPAT)
        Me.TabPAT.Location = New System.Drawing.Point(4, 22)
        Me.TabPAT.Name = "TabPAT"
        Me.TabPAT.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPAT.Size = New System.Drawing.Size(1009, 474)
        Me.TabPAT.TabIndex = 2
        Me.TabPAT.Text = "PSI-PAT"
        Me.TabPAT.UseVisualStyleBackColor = True
        '
        'tbMessagesPAT
        '
        Me.tbMessagesPAT.BackColor = System.Drawing.Color.White
        Me.tbMessagesPAT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMessagesPAT.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbMessagesPAT.Location = New System.Drawing.Point(3, 3)
        Me.tbMessagesPAT.Multiline = True
        Me.tbMessagesPAT.Name = "tbMessagesPAT"
        Me.tbMessagesPAT.ReadOnly = True
        Me.tbMessagesPAT.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbMessagesPAT.Size = New System.Drawing.Size(1003, 468)
        Me.tbMessagesPAT.TabIndex = 1
        '
        'TabPMT
        '
        Me.TabPMT.Controls.Add(Me.tbMessagesPMT)
        Me.TabPMT.Location = New System.Drawing.Point(4, 22)
        Me.TabPMT.Name = "TabPMT"
        Me.TabPMT.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPMT.Size = New System.Drawing.Size(1009, 474)
        Me.TabPMT.TabIndex = 4
        Me.TabPMT.Text = "PSI-PMT"
        Me.TabPMT.UseVisualStyleBackColor = True
        '
        'tbMessagesPMT
        '
        Me.tbMessagesPMT.BackColor = System.Drawing.Color.White
        Me.tbMessagesPMT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbMessagesPMT.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbMessagesPMT.Location = New System.Drawing.Point(3, 3)
        Me.tbMessagesPMT.Multiline = True
        Me.tbMessagesPMT.Name = "tbMessagesPMT"
        Me.tbMessagesPMT.ReadOnly = True
        Me.tbMessagesPMT.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbMessagesPMT.Size = New System.Drawing.Size(1003, 468)
        Me.tbMessagesPMT.TabIndex = 1
        '
        'cbPause
        '
        Me.cbPause.AutoSize = True
        Me.cbPause.Location = New System.Drawing.Point(914, 204)
        Me.cbPause.Name = "cbPause"
        Me.cbPause.Size = New System.Drawing.Size(105, 17)
        Me.cbPause.TabIndex = 12
        Me.cbPause.Text = "Pause refreshing"
        Me.cbPause.UseVisualStyleBackColor = True
        '
        'ofd
        '
        Me.ofd.DefaultExt = "*.ts"
        Me.ofd.Filter = "TS files|*.ts|All files|*.*"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbDumpSetting)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.btBrowseDump)
        Me.GroupBox1.Controls.Add(Me.tbDumpFilename)
        Me.GroupBox1.Location = New System.Drawing.Point(623, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(406, 70)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dump:"
        '
        'cbDumpSetting
        '
        Me.cbDumpSetting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDumpSetting.FormattingEnabled = True
        Me.cbDumpSetting.Items.AddRange(New Object() {"No dump", "Only one file", "New file every 5 minutes", "New file every 15 minutes", "New file every 30 minutes", "New file every 60 minutes", "New file every 5 Mo", "New file every 10 Mo", "New file every 100 Mo", "New file every 500 Mo"})
        Me.cbDumpSetting.Location = New System.Drawing.Point(86, 17)
        Me.cbDumpSetting.Name = "cbDumpSetting"
        Me.cbDumpSetting.Size = New System.Drawing.Size(313, 21)
        Me.cbDumpSetting.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Dump setting:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "File:"
        '
        'btBrowseDump
        '
        Me.btBrowseDump.Location = New System.Drawing.Point(324, 38)
        Me.btBrowseDump.Name = "btBrowseDump"
        Me.btBrowseDump.Size = New System.Drawing.Size(75, 23)
        Me.btBrowseDump.TabIndex = 5
        Me.btBrowseDump.Text = "Browse..."
        Me.btBrowseDump.UseVisualStyleBackColor = True
        '
        'tbDumpFilename
        '
        Me.tbDumpFilename.Location = New System.Drawing.Point(38, 40)
        Me.tbDumpFilename.Name = "tbDumpFilename"
        Me.tbDumpFilename.Size = New System.Drawing.Size(280, 20)
        Me.tbDumpFilename.TabIndex = 4
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.tbDumpStats)
        Me.GroupBox3.Location = New System.Drawing.Point(598, 89)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(302, 138)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Dump Statistics:"
        '
        'tbDumpStats
        '
        Me.tbDumpStats.BackColor = System.Drawing.Color.White
        Me.tbDumpStats.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDumpStats.Location = New System.Drawing.Point(7, 19)
        Me.tbDumpStats.Multiline = True
        Me.tbDumpStats.Name = "tbDumpStats"
        Me.tbDumpStats.ReadOnly = True
        Me.tbDumpStats.Size = New System.Drawing.Size(286, 113)
        Me.tbDumpStats.TabIndex = 0
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1041, 761)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btStartStop)
        Me.Controls.Add(Me.cbPause)
        Me.Controls.Add(Me.Tabs)
        Me.Controls.Add(Me.gpTSStats)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.Text = "SELBEREX - MPEG-TS Analyzer - v1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.dgvPIDS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.gpTSStats.ResumeLayout(False)
        Me.gpTSStats.PerformLayout()
        Me.Tabs.ResumeLayout(False)
        Me.TabPIDs.ResumeLayout(False)
        Me.TabTSMessages.ResumeLayout(False)
        Me.TabTSMessages.PerformLayout()
        Me.TabPAT.ResumeLayout(False)
        Me.TabPAT.PerformLayout()
        Me.TabPMT.ResumeLayout(False)
        Me.TabPMT.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents rbRTP As System.Windows.Forms.RadioButton
    Friend WithEvents rbRAW As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents btBrowseInput As System.Windows.Forms.Button
    Friend WithEvents tbFileName As System.Windows.Forms.TextBox
    Friend WithEvents tbPort As System.Windows.Forms.TextBox
    Friend WithEvents tbAddress As System.Windows.Forms.TextBox
    Friend WithEvents rbInputFile As System.Windows.Forms.RadioButton
    Friend WithEvents rbInputMulticast As System.Windows.Forms.RadioButton
    Friend WithEvents btStartStop As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents tbMessagesTS As System.Windows.Forms.TextBox
    Friend WithEvents gpTSStats As System.Windows.Forms.GroupBox
    Friend WithEvents tbTSStats As System.Windows.Forms.TextBox
    Friend WithEvents UpdateStats As System.Windows.Forms.Timer
    Friend WithEvents bwReader As System.ComponentModel.BackgroundWorker
    Friend WithEvents dgvPIDS As System.Windows.Forms.DataGridView
    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents TabTSMessages As System.Windows.Forms.TabPage
    Friend WithEvents TabPIDs As System.Windows.Forms.TabPage
    Friend WithEvents cbPause As System.Windows.Forms.CheckBox
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tbRTPStats As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbDumpSetting As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btBrowseDump As System.Windows.Forms.Button
    Friend WithEvents tbDumpFilename As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents tbDumpStats As System.Windows.Forms.TextBox
    Friend WithEvents TabPAT As System.Windows.Forms.TabPage
    Friend WithEvents TabPMT As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbMessagesPAT As System.Windows.Forms.TextBox
    Friend WithEvents tbMessagesPMT As System.Windows.Forms.TextBox

End Class
