<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPCMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPCMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemSyncToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GetHandheldFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendHandheldFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.LocationInventoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigureDesktopReaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtTagID = New System.Windows.Forms.TextBox()
        Me.txtAccessionNumber = New System.Windows.Forms.TextBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.txtArtist = New System.Windows.Forms.TextBox()
        Me.txtLocationDate = New System.Windows.Forms.TextBox()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.txtLocationArea = New System.Windows.Forms.TextBox()
        Me.txtIdentity = New System.Windows.Forms.TextBox()
        Me.btnQueryDB = New System.Windows.Forms.Button()
        Me.btnSaveData = New System.Windows.Forms.Button()
        Me.btnReadTagData = New System.Windows.Forms.Button()
        Me.ScanStatusLabel = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblRW = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblActive = New System.Windows.Forms.Label()
        Me.lblReaderStatus = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ScanStatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(794, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ItemSyncToolStripMenuItem, Me.GetHandheldFilesToolStripMenuItem, Me.SendHandheldFilesToolStripMenuItem, Me.ToolStripMenuItem1, Me.LocationInventoryToolStripMenuItem, Me.ConfigureDesktopReaderToolStripMenuItem, Me.ToolStripMenuItem2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ItemSyncToolStripMenuItem
        '
        Me.ItemSyncToolStripMenuItem.Name = "ItemSyncToolStripMenuItem"
        Me.ItemSyncToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.ItemSyncToolStripMenuItem.Text = "Artwork  Data Sync"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(209, 6)
        '
        'GetHandheldFilesToolStripMenuItem
        '
        Me.GetHandheldFilesToolStripMenuItem.Name = "GetHandheldFilesToolStripMenuItem"
        Me.GetHandheldFilesToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.GetHandheldFilesToolStripMenuItem.Text = "Get Files From Handheld"
        '
        'SendHandheldFilesToolStripMenuItem
        '
        Me.SendHandheldFilesToolStripMenuItem.Name = "SendHandheldFilesToolStripMenuItem"
        Me.SendHandheldFilesToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.SendHandheldFilesToolStripMenuItem.Text = "Send Files To Handheld"
        '
        'LocationInventoryToolStripMenuItem
        '
        Me.LocationInventoryToolStripMenuItem.Name = "LocationInventoryToolStripMenuItem"
        Me.LocationInventoryToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.LocationInventoryToolStripMenuItem.Text = "Location Inventory"
        '
        'ConfigureDesktopReaderToolStripMenuItem
        '
        Me.ConfigureDesktopReaderToolStripMenuItem.Name = "ConfigureDesktopReaderToolStripMenuItem"
        Me.ConfigureDesktopReaderToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.ConfigureDesktopReaderToolStripMenuItem.Text = "Configure Desktop Reader"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(209, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(212, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.AboutToolStripMenuItem.Text = "About Artifact Trac"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(99, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Tag ID: "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(12, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(142, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Accession Number:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(117, 148)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Title:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(114, 199)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Artist:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(60, 252)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(94, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Location Date:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(92, 285)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 16)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Location:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(60, 318)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 16)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Location Area:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(101, 358)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 16)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Identity:"
        '
        'txtTagID
        '
        Me.txtTagID.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtTagID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTagID.ForeColor = System.Drawing.Color.Navy
        Me.txtTagID.Location = New System.Drawing.Point(160, 77)
        Me.txtTagID.Name = "txtTagID"
        Me.txtTagID.ReadOnly = True
        Me.txtTagID.Size = New System.Drawing.Size(175, 22)
        Me.txtTagID.TabIndex = 10
        Me.txtTagID.TabStop = False
        '
        'txtAccessionNumber
        '
        Me.txtAccessionNumber.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtAccessionNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccessionNumber.ForeColor = System.Drawing.Color.Navy
        Me.txtAccessionNumber.Location = New System.Drawing.Point(160, 111)
        Me.txtAccessionNumber.MaxLength = 20
        Me.txtAccessionNumber.Name = "txtAccessionNumber"
        Me.txtAccessionNumber.Size = New System.Drawing.Size(224, 22)
        Me.txtAccessionNumber.TabIndex = 0
        '
        'txtTitle
        '
        Me.txtTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtTitle.ForeColor = System.Drawing.Color.Navy
        Me.txtTitle.Location = New System.Drawing.Point(160, 147)
        Me.txtTitle.Multiline = True
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(376, 45)
        Me.txtTitle.TabIndex = 2
        Me.txtTitle.TabStop = False
        '
        'txtArtist
        '
        Me.txtArtist.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtArtist.ForeColor = System.Drawing.Color.Navy
        Me.txtArtist.Location = New System.Drawing.Point(160, 198)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.ReadOnly = True
        Me.txtArtist.Size = New System.Drawing.Size(175, 20)
        Me.txtArtist.TabIndex = 3
        Me.txtArtist.TabStop = False
        '
        'txtLocationDate
        '
        Me.txtLocationDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtLocationDate.ForeColor = System.Drawing.Color.Navy
        Me.txtLocationDate.Location = New System.Drawing.Point(160, 252)
        Me.txtLocationDate.Name = "txtLocationDate"
        Me.txtLocationDate.ReadOnly = True
        Me.txtLocationDate.Size = New System.Drawing.Size(106, 20)
        Me.txtLocationDate.TabIndex = 4
        Me.txtLocationDate.TabStop = False
        '
        'txtLocation
        '
        Me.txtLocation.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtLocation.ForeColor = System.Drawing.Color.Navy
        Me.txtLocation.Location = New System.Drawing.Point(160, 284)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.ReadOnly = True
        Me.txtLocation.Size = New System.Drawing.Size(295, 20)
        Me.txtLocation.TabIndex = 5
        Me.txtLocation.TabStop = False
        '
        'txtLocationArea
        '
        Me.txtLocationArea.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtLocationArea.ForeColor = System.Drawing.Color.Navy
        Me.txtLocationArea.Location = New System.Drawing.Point(160, 317)
        Me.txtLocationArea.Name = "txtLocationArea"
        Me.txtLocationArea.ReadOnly = True
        Me.txtLocationArea.Size = New System.Drawing.Size(143, 20)
        Me.txtLocationArea.TabIndex = 6
        Me.txtLocationArea.TabStop = False
        '
        'txtIdentity
        '
        Me.txtIdentity.BackColor = System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.txtIdentity.ForeColor = System.Drawing.Color.Navy
        Me.txtIdentity.Location = New System.Drawing.Point(160, 357)
        Me.txtIdentity.MaxLength = 5
        Me.txtIdentity.Name = "txtIdentity"
        Me.txtIdentity.ReadOnly = True
        Me.txtIdentity.Size = New System.Drawing.Size(52, 20)
        Me.txtIdentity.TabIndex = 7
        Me.txtIdentity.TabStop = False
        '
        'btnQueryDB
        '
        Me.btnQueryDB.Location = New System.Drawing.Point(390, 111)
        Me.btnQueryDB.Name = "btnQueryDB"
        Me.btnQueryDB.Size = New System.Drawing.Size(114, 23)
        Me.btnQueryDB.TabIndex = 1
        Me.btnQueryDB.Text = "Search"
        Me.btnQueryDB.UseVisualStyleBackColor = True
        '
        'btnSaveData
        '
        Me.btnSaveData.BackColor = System.Drawing.SystemColors.Control
        Me.btnSaveData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveData.Location = New System.Drawing.Point(321, 471)
        Me.btnSaveData.Name = "btnSaveData"
        Me.btnSaveData.Size = New System.Drawing.Size(134, 40)
        Me.btnSaveData.TabIndex = 3
        Me.btnSaveData.Text = "Save Data"
        Me.btnSaveData.UseVisualStyleBackColor = True
        '
        'btnReadTagData
        '
        Me.btnReadTagData.BackColor = System.Drawing.SystemColors.Control
        Me.btnReadTagData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReadTagData.Location = New System.Drawing.Point(63, 471)
        Me.btnReadTagData.Name = "btnReadTagData"
        Me.btnReadTagData.Size = New System.Drawing.Size(134, 40)
        Me.btnReadTagData.TabIndex = 2
        Me.btnReadTagData.Text = "Read Tag Data"
        Me.btnReadTagData.UseVisualStyleBackColor = True
        '
        'ScanStatusLabel
        '
        Me.ScanStatusLabel.BackColor = System.Drawing.Color.Transparent
        Me.ScanStatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScanStatusLabel.ForeColor = System.Drawing.Color.Red
        Me.ScanStatusLabel.Location = New System.Drawing.Point(3, 403)
        Me.ScanStatusLabel.Name = "ScanStatusLabel"
        Me.ScanStatusLabel.Size = New System.Drawing.Size(788, 44)
        Me.ScanStatusLabel.TabIndex = 27
        Me.ScanStatusLabel.Text = "_"
        Me.ScanStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(3, 551)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(292, 16)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "Copyright (c) 2022  Example Systems Ltd."
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.lblRW)
        Me.Panel2.Controls.Add(Me.lblActive)
        Me.Panel2.Location = New System.Drawing.Point(686, 545)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(107, 21)
        Me.Panel2.TabIndex = 29
        '
        'lblRW
        '
        Me.lblRW.BackColor = System.Drawing.Color.Transparent
        Me.lblRW.ForeColor = System.Drawing.Color.White
        Me.lblRW.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblRW.ImageList = Me.ImageList1
        Me.lblRW.Location = New System.Drawing.Point(59, 0)
        Me.lblRW.Name = "lblRW"
        Me.lblRW.Size = New System.Drawing.Size(45, 22)
        Me.lblRW.TabIndex = 4
        Me.lblRW.Text = "R/W"
        Me.lblRW.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "circle_red.png")
        Me.ImageList1.Images.SetKeyName(1, "circle_green.png")
        '
        'lblActive
        '
        Me.lblActive.BackColor = System.Drawing.Color.Transparent
        Me.lblActive.ForeColor = System.Drawing.Color.White
        Me.lblActive.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblActive.ImageList = Me.ImageList1
        Me.lblActive.Location = New System.Drawing.Point(1, 0)
        Me.lblActive.Name = "lblActive"
        Me.lblActive.Size = New System.Drawing.Size(51, 22)
        Me.lblActive.TabIndex = 3
        Me.lblActive.Text = "Active:"
        Me.lblActive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReaderStatus
        '
        Me.lblReaderStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReaderStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblReaderStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReaderStatus.ForeColor = System.Drawing.Color.White
        Me.lblReaderStatus.Location = New System.Drawing.Point(281, 545)
        Me.lblReaderStatus.Name = "lblReaderStatus"
        Me.lblReaderStatus.Size = New System.Drawing.Size(400, 22)
        Me.lblReaderStatus.TabIndex = 30
        Me.lblReaderStatus.Text = "Reader Status"
        Me.lblReaderStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ScanStatusTimer
        '
        Me.ScanStatusTimer.Interval = 1500
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(218, 358)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(145, 16)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Max 5 Characters & Digits"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(310, 318)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(47, 16)
        Me.Label11.TabIndex = 33
        Me.Label11.Text = "(Inside)"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(461, 285)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(92, 16)
        Me.Label12.TabIndex = 34
        Me.Label12.Text = "(Kanaloa Box)"
        '
        'btnTest
        '
        Me.btnTest.BackColor = System.Drawing.SystemColors.Control
        Me.btnTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTest.Location = New System.Drawing.Point(616, 407)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(134, 40)
        Me.btnTest.TabIndex = 35
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        Me.btnTest.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(580, 340)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(181, 20)
        Me.TextBox1.TabIndex = 36
        Me.TextBox1.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(580, 366)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(181, 20)
        Me.TextBox2.TabIndex = 37
        Me.TextBox2.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = My.Resources.Resources.Logo
        Me.PictureBox1.Location = New System.Drawing.Point(483, 27)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(309, 50)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'frmPCMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Navy
        Me.ClientSize = New System.Drawing.Size(794, 568)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblReaderStatus)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.ScanStatusLabel)
        Me.Controls.Add(Me.btnSaveData)
        Me.Controls.Add(Me.btnReadTagData)
        Me.Controls.Add(Me.btnQueryDB)
        Me.Controls.Add(Me.txtIdentity)
        Me.Controls.Add(Me.txtLocationArea)
        Me.Controls.Add(Me.txtLocation)
        Me.Controls.Add(Me.txtLocationDate)
        Me.Controls.Add(Me.txtArtist)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.txtAccessionNumber)
        Me.Controls.Add(Me.txtTagID)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmPCMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Art Trac"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtTagID As System.Windows.Forms.TextBox
    Friend WithEvents txtAccessionNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtArtist As System.Windows.Forms.TextBox
    Friend WithEvents txtLocationDate As System.Windows.Forms.TextBox
    Friend WithEvents txtLocation As System.Windows.Forms.TextBox
    Friend WithEvents txtLocationArea As System.Windows.Forms.TextBox
    Friend WithEvents txtIdentity As System.Windows.Forms.TextBox
    Friend WithEvents btnQueryDB As System.Windows.Forms.Button
    Friend WithEvents btnSaveData As System.Windows.Forms.Button
    Friend WithEvents btnReadTagData As System.Windows.Forms.Button
    Friend WithEvents ScanStatusLabel As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblRW As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblActive As System.Windows.Forms.Label
    Friend WithEvents ConfigureDesktopReaderToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblReaderStatus As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ScanStatusTimer As System.Windows.Forms.Timer
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents LocationInventoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GetHandheldFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendHandheldFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ItemSyncToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
