<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsDialog))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("General")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Database")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("RFID")
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.pnlGeneral = New System.Windows.Forms.Panel()
        Me.btnShowData = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstTextFiles = New System.Windows.Forms.ListBox()
        Me.btnResendMoveData = New System.Windows.Forms.Button()
        Me.btnTestFilePath = New System.Windows.Forms.Button()
        Me.lblSavedFilePath = New System.Windows.Forms.Label()
        Me.txtSavedFilePath = New System.Windows.Forms.TextBox()
        Me.pnlDatabase = New System.Windows.Forms.Panel()
        Me.lblDBNote = New System.Windows.Forms.Label()
        Me.lblDBNoteText = New System.Windows.Forms.Label()
        Me.btnTestConnStr = New System.Windows.Forms.Button()
        Me.lblConnectionString = New System.Windows.Forms.Label()
        Me.txtConnectionString = New System.Windows.Forms.TextBox()
        Me.pnlRFID = New System.Windows.Forms.Panel()
        Me.lblRFIDStatus = New System.Windows.Forms.Label()
        Me.btnRFIDReadTest = New System.Windows.Forms.Button()
        Me.btnRFIDConnect = New System.Windows.Forms.Button()
        Me.btnRFIDAutoConfig = New System.Windows.Forms.Button()
        Me.lstRFIDStatus = New System.Windows.Forms.ListBox()
        Me.btnRFIDReScanPorts = New System.Windows.Forms.Button()
        Me.cboRFIDPort = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.tvwOptions = New System.Windows.Forms.TreeView()
        Me.lblOptionName = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.tmrStartReader = New System.Windows.Forms.Timer(Me.components)
        Me.lblVolume = New System.Windows.Forms.Label()
        Me.volSlide = New NAudio.Gui.VolumeSlider()
        Me.pnlOptions.SuspendLayout()
        Me.pnlGeneral.SuspendLayout()
        Me.pnlDatabase.SuspendLayout()
        Me.pnlRFID.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlOptions
        '
        Me.pnlOptions.Controls.Add(Me.pnlGeneral)
        Me.pnlOptions.Controls.Add(Me.pnlDatabase)
        Me.pnlOptions.Controls.Add(Me.pnlRFID)
        Me.pnlOptions.Location = New System.Drawing.Point(248, 55)
        Me.pnlOptions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Size = New System.Drawing.Size(493, 380)
        Me.pnlOptions.TabIndex = 2
        '
        'pnlGeneral
        '
        Me.pnlGeneral.Controls.Add(Me.lblVolume)
        Me.pnlGeneral.Controls.Add(Me.volSlide)
        Me.pnlGeneral.Controls.Add(Me.btnShowData)
        Me.pnlGeneral.Controls.Add(Me.Label2)
        Me.pnlGeneral.Controls.Add(Me.lstTextFiles)
        Me.pnlGeneral.Controls.Add(Me.btnResendMoveData)
        Me.pnlGeneral.Controls.Add(Me.btnTestFilePath)
        Me.pnlGeneral.Controls.Add(Me.lblSavedFilePath)
        Me.pnlGeneral.Controls.Add(Me.txtSavedFilePath)
        Me.pnlGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlGeneral.Location = New System.Drawing.Point(0, 0)
        Me.pnlGeneral.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlGeneral.Name = "pnlGeneral"
        Me.pnlGeneral.Size = New System.Drawing.Size(493, 380)
        Me.pnlGeneral.TabIndex = 0
        '
        'btnShowData
        '
        Me.btnShowData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowData.Location = New System.Drawing.Point(277, 316)
        Me.btnShowData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnShowData.Name = "btnShowData"
        Me.btnShowData.Size = New System.Drawing.Size(196, 37)
        Me.btnShowData.TabIndex = 7
        Me.btnShowData.Text = "Show Saved Data"
        Me.btnShowData.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 160)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(327, 17)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Move Data Files (Right click to resend move)"
        '
        'lstTextFiles
        '
        Me.lstTextFiles.FormattingEnabled = True
        Me.lstTextFiles.ItemHeight = 16
        Me.lstTextFiles.Location = New System.Drawing.Point(16, 187)
        Me.lstTextFiles.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lstTextFiles.Name = "lstTextFiles"
        Me.lstTextFiles.Size = New System.Drawing.Size(456, 116)
        Me.lstTextFiles.TabIndex = 5
        '
        'btnResendMoveData
        '
        Me.btnResendMoveData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResendMoveData.Location = New System.Drawing.Point(16, 316)
        Me.btnResendMoveData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnResendMoveData.Name = "btnResendMoveData"
        Me.btnResendMoveData.Size = New System.Drawing.Size(235, 37)
        Me.btnResendMoveData.TabIndex = 4
        Me.btnResendMoveData.Text = "Resend Selected Item"
        Me.btnResendMoveData.UseVisualStyleBackColor = True
        '
        'btnTestFilePath
        '
        Me.btnTestFilePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestFilePath.Location = New System.Drawing.Point(328, 71)
        Me.btnTestFilePath.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnTestFilePath.Name = "btnTestFilePath"
        Me.btnTestFilePath.Size = New System.Drawing.Size(146, 37)
        Me.btnTestFilePath.TabIndex = 3
        Me.btnTestFilePath.Text = "Save Settings"
        Me.btnTestFilePath.UseVisualStyleBackColor = True
        '
        'lblSavedFilePath
        '
        Me.lblSavedFilePath.AutoSize = True
        Me.lblSavedFilePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSavedFilePath.Location = New System.Drawing.Point(13, 81)
        Me.lblSavedFilePath.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSavedFilePath.Name = "lblSavedFilePath"
        Me.lblSavedFilePath.Size = New System.Drawing.Size(195, 17)
        Me.lblSavedFilePath.TabIndex = 1
        Me.lblSavedFilePath.Text = "FilePath for Saved Files"
        '
        'txtSavedFilePath
        '
        Me.txtSavedFilePath.Location = New System.Drawing.Point(17, 116)
        Me.txtSavedFilePath.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSavedFilePath.Name = "txtSavedFilePath"
        Me.txtSavedFilePath.Size = New System.Drawing.Size(457, 22)
        Me.txtSavedFilePath.TabIndex = 2
        '
        'pnlDatabase
        '
        Me.pnlDatabase.Controls.Add(Me.lblDBNote)
        Me.pnlDatabase.Controls.Add(Me.lblDBNoteText)
        Me.pnlDatabase.Controls.Add(Me.btnTestConnStr)
        Me.pnlDatabase.Controls.Add(Me.lblConnectionString)
        Me.pnlDatabase.Controls.Add(Me.txtConnectionString)
        Me.pnlDatabase.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatabase.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlDatabase.Name = "pnlDatabase"
        Me.pnlDatabase.Size = New System.Drawing.Size(493, 380)
        Me.pnlDatabase.TabIndex = 2
        '
        'lblDBNote
        '
        Me.lblDBNote.AutoSize = True
        Me.lblDBNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBNote.ForeColor = System.Drawing.Color.Red
        Me.lblDBNote.Location = New System.Drawing.Point(11, 151)
        Me.lblDBNote.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDBNote.Name = "lblDBNote"
        Me.lblDBNote.Size = New System.Drawing.Size(47, 17)
        Me.lblDBNote.TabIndex = 4
        Me.lblDBNote.Text = "NOTE:"
        '
        'lblDBNoteText
        '
        Me.lblDBNoteText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBNoteText.Location = New System.Drawing.Point(67, 151)
        Me.lblDBNoteText.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDBNoteText.Name = "lblDBNoteText"
        Me.lblDBNoteText.Size = New System.Drawing.Size(407, 58)
        Me.lblDBNoteText.TabIndex = 3
        Me.lblDBNoteText.Text = "If a permenent connection is Open to the database it will be closed and reconnect" &
    "ed once the new settings are saved."
        '
        'btnTestConnStr
        '
        Me.btnTestConnStr.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestConnStr.Location = New System.Drawing.Point(15, 89)
        Me.btnTestConnStr.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnTestConnStr.Name = "btnTestConnStr"
        Me.btnTestConnStr.Size = New System.Drawing.Size(200, 37)
        Me.btnTestConnStr.TabIndex = 1
        Me.btnTestConnStr.Text = "Test Connection"
        Me.btnTestConnStr.UseVisualStyleBackColor = True
        '
        'lblConnectionString
        '
        Me.lblConnectionString.AutoSize = True
        Me.lblConnectionString.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnectionString.Location = New System.Drawing.Point(11, 16)
        Me.lblConnectionString.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblConnectionString.Name = "lblConnectionString"
        Me.lblConnectionString.Size = New System.Drawing.Size(216, 17)
        Me.lblConnectionString.TabIndex = 0
        Me.lblConnectionString.Text = "Database Connection String"
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(15, 46)
        Me.txtConnectionString.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Size = New System.Drawing.Size(457, 22)
        Me.txtConnectionString.TabIndex = 0
        '
        'pnlRFID
        '
        Me.pnlRFID.Controls.Add(Me.lblRFIDStatus)
        Me.pnlRFID.Controls.Add(Me.btnRFIDReadTest)
        Me.pnlRFID.Controls.Add(Me.btnRFIDConnect)
        Me.pnlRFID.Controls.Add(Me.btnRFIDAutoConfig)
        Me.pnlRFID.Controls.Add(Me.lstRFIDStatus)
        Me.pnlRFID.Controls.Add(Me.btnRFIDReScanPorts)
        Me.pnlRFID.Controls.Add(Me.cboRFIDPort)
        Me.pnlRFID.Controls.Add(Me.Label1)
        Me.pnlRFID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRFID.Location = New System.Drawing.Point(0, 0)
        Me.pnlRFID.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlRFID.Name = "pnlRFID"
        Me.pnlRFID.Size = New System.Drawing.Size(493, 380)
        Me.pnlRFID.TabIndex = 4
        '
        'lblRFIDStatus
        '
        Me.lblRFIDStatus.AutoSize = True
        Me.lblRFIDStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblRFIDStatus.Location = New System.Drawing.Point(155, 187)
        Me.lblRFIDStatus.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRFIDStatus.Name = "lblRFIDStatus"
        Me.lblRFIDStatus.Size = New System.Drawing.Size(123, 17)
        Me.lblRFIDStatus.TabIndex = 21
        Me.lblRFIDStatus.Text = "Idle - Not Running"
        '
        'btnRFIDReadTest
        '
        Me.btnRFIDReadTest.Enabled = False
        Me.btnRFIDReadTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRFIDReadTest.Location = New System.Drawing.Point(371, 177)
        Me.btnRFIDReadTest.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnRFIDReadTest.Name = "btnRFIDReadTest"
        Me.btnRFIDReadTest.Size = New System.Drawing.Size(108, 28)
        Me.btnRFIDReadTest.TabIndex = 20
        Me.btnRFIDReadTest.Text = "Read Test"
        Me.btnRFIDReadTest.UseVisualStyleBackColor = True
        '
        'btnRFIDConnect
        '
        Me.btnRFIDConnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRFIDConnect.Location = New System.Drawing.Point(69, 78)
        Me.btnRFIDConnect.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnRFIDConnect.Name = "btnRFIDConnect"
        Me.btnRFIDConnect.Size = New System.Drawing.Size(132, 30)
        Me.btnRFIDConnect.TabIndex = 19
        Me.btnRFIDConnect.Text = "Connect"
        Me.btnRFIDConnect.UseVisualStyleBackColor = True
        '
        'btnRFIDAutoConfig
        '
        Me.btnRFIDAutoConfig.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRFIDAutoConfig.Location = New System.Drawing.Point(15, 180)
        Me.btnRFIDAutoConfig.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnRFIDAutoConfig.Name = "btnRFIDAutoConfig"
        Me.btnRFIDAutoConfig.Size = New System.Drawing.Size(132, 30)
        Me.btnRFIDAutoConfig.TabIndex = 18
        Me.btnRFIDAutoConfig.Text = "AutoConfig"
        Me.btnRFIDAutoConfig.UseVisualStyleBackColor = True
        '
        'lstRFIDStatus
        '
        Me.lstRFIDStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstRFIDStatus.FormattingEnabled = True
        Me.lstRFIDStatus.ItemHeight = 16
        Me.lstRFIDStatus.Location = New System.Drawing.Point(15, 213)
        Me.lstRFIDStatus.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lstRFIDStatus.Name = "lstRFIDStatus"
        Me.lstRFIDStatus.Size = New System.Drawing.Size(463, 164)
        Me.lstRFIDStatus.TabIndex = 17
        '
        'btnRFIDReScanPorts
        '
        Me.btnRFIDReScanPorts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRFIDReScanPorts.Location = New System.Drawing.Point(259, 16)
        Me.btnRFIDReScanPorts.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnRFIDReScanPorts.Name = "btnRFIDReScanPorts"
        Me.btnRFIDReScanPorts.Size = New System.Drawing.Size(137, 28)
        Me.btnRFIDReScanPorts.TabIndex = 16
        Me.btnRFIDReScanPorts.Text = "Re-Scan Ports"
        Me.btnRFIDReScanPorts.UseVisualStyleBackColor = True
        '
        'cboRFIDPort
        '
        Me.cboRFIDPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboRFIDPort.FormattingEnabled = True
        Me.cboRFIDPort.Location = New System.Drawing.Point(131, 15)
        Me.cboRFIDPort.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboRFIDPort.Name = "cboRFIDPort"
        Me.cboRFIDPort.Size = New System.Drawing.Size(119, 28)
        Me.cboRFIDPort.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(36, 22)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "COM Port:"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "charts")
        Me.ImageList1.Images.SetKeyName(1, "RFID")
        '
        'tvwOptions
        '
        Me.tvwOptions.Location = New System.Drawing.Point(16, 15)
        Me.tvwOptions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.tvwOptions.Name = "tvwOptions"
        TreeNode1.Name = "NodeGeneral0"
        TreeNode1.Text = "General"
        TreeNode2.Name = "NodeDatabase1"
        TreeNode2.Text = "Database"
        TreeNode2.ToolTipText = "View/change database connection string & database settings."
        TreeNode3.Name = "NodeRFID2"
        TreeNode3.Text = "RFID"
        TreeNode3.ToolTipText = "View/change RFID reader settings."
        Me.tvwOptions.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3})
        Me.tvwOptions.Size = New System.Drawing.Size(221, 426)
        Me.tvwOptions.TabIndex = 0
        '
        'lblOptionName
        '
        Me.lblOptionName.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblOptionName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptionName.Location = New System.Drawing.Point(248, 15)
        Me.lblOptionName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lblOptionName.Name = "lblOptionName"
        Me.lblOptionName.Size = New System.Drawing.Size(493, 30)
        Me.lblOptionName.TabIndex = 1
        Me.lblOptionName.Text = "General Options"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(511, 446)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(619, 446)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(247, 439)
        Me.lblSeparator.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(495, 2)
        Me.lblSeparator.TabIndex = 3
        '
        'tmrStartReader
        '
        Me.tmrStartReader.Interval = 1500
        '
        'lblVolume
        '
        Me.lblVolume.AutoSize = True
        Me.lblVolume.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVolume.Location = New System.Drawing.Point(77, 26)
        Me.lblVolume.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVolume.Name = "lblVolume"
        Me.lblVolume.Size = New System.Drawing.Size(153, 17)
        Me.lblVolume.TabIndex = 43
        Me.lblVolume.Text = "Alert/Task Volume"
        '
        'volSlide
        '
        Me.volSlide.Location = New System.Drawing.Point(236, 16)
        Me.volSlide.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.volSlide.Name = "volSlide"
        Me.volSlide.Size = New System.Drawing.Size(160, 34)
        Me.volSlide.TabIndex = 42
        Me.volSlide.Volume = 0.05!
        '
        'OptionsDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(756, 513)
        Me.ControlBox = False
        Me.Controls.Add(Me.tvwOptions)
        Me.Controls.Add(Me.lblOptionName)
        Me.Controls.Add(Me.pnlOptions)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "OptionsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlGeneral.ResumeLayout(False)
        Me.pnlGeneral.PerformLayout()
        Me.pnlDatabase.ResumeLayout(False)
        Me.pnlDatabase.PerformLayout()
        Me.pnlRFID.ResumeLayout(False)
        Me.pnlRFID.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlOptions As System.Windows.Forms.Panel
    Friend WithEvents tvwOptions As System.Windows.Forms.TreeView
    Friend WithEvents lblOptionName As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSeparator As System.Windows.Forms.Label
    Friend WithEvents pnlDatabase As System.Windows.Forms.Panel
    Friend WithEvents lblConnectionString As System.Windows.Forms.Label
    Friend WithEvents txtConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents btnTestConnStr As System.Windows.Forms.Button
    Friend WithEvents lblDBNote As System.Windows.Forms.Label
    Friend WithEvents lblDBNoteText As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents pnlRFID As System.Windows.Forms.Panel
    Friend WithEvents btnRFIDAutoConfig As System.Windows.Forms.Button
    Friend WithEvents lstRFIDStatus As System.Windows.Forms.ListBox
    Friend WithEvents btnRFIDReScanPorts As System.Windows.Forms.Button
    Friend WithEvents cboRFIDPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnRFIDConnect As System.Windows.Forms.Button
    Friend WithEvents btnRFIDReadTest As System.Windows.Forms.Button
    Friend WithEvents lblRFIDStatus As System.Windows.Forms.Label
    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents tmrStartReader As Timer
    Friend WithEvents lblSavedFilePath As Label
    Friend WithEvents txtSavedFilePath As TextBox
    Friend WithEvents btnTestFilePath As Button
    Friend WithEvents lstTextFiles As ListBox
    Friend WithEvents btnResendMoveData As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents btnShowData As Button
    Friend WithEvents lblVolume As Label
    Friend WithEvents volSlide As NAudio.Gui.VolumeSlider
End Class
