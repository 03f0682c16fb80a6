<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRFIDMain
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

    Friend WithEvents btnReadItem As System.Windows.Forms.Button
    Friend WithEvents btnInventory As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents lblAlroDor As Label
    Friend WithEvents lblArtifactTrac As Label
    Friend WithEvents btnMoveSingle As Button
    Friend WithEvents lblVersion As Label
    Friend WithEvents btnMoveMulti As Button
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRFIDMain))
        Me.btnReadItem = New System.Windows.Forms.Button()
        Me.btnMoveSingle = New System.Windows.Forms.Button()
        Me.btnInventory = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblAlroDor = New System.Windows.Forms.Label()
        Me.lblArtifactTrac = New System.Windows.Forms.Label()
        Me.btnMoveMulti = New System.Windows.Forms.Button()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblReaderStatus = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LocationInventoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigureDesktopReaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnWriteItem = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnReadItem
        '
        Me.btnReadItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnReadItem.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnReadItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReadItem.Location = New System.Drawing.Point(50, 452)
        Me.btnReadItem.Name = "btnReadItem"
        Me.btnReadItem.Size = New System.Drawing.Size(389, 62)
        Me.btnReadItem.TabIndex = 5
        Me.btnReadItem.Text = "READ ITEM"
        Me.btnReadItem.UseVisualStyleBackColor = False
        '
        'btnMoveSingle
        '
        Me.btnMoveSingle.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnMoveSingle.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveSingle.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveSingle.Location = New System.Drawing.Point(50, 272)
        Me.btnMoveSingle.Name = "btnMoveSingle"
        Me.btnMoveSingle.Size = New System.Drawing.Size(389, 62)
        Me.btnMoveSingle.TabIndex = 4
        Me.btnMoveSingle.Text = "MOVE SINGLE ITEM"
        Me.btnMoveSingle.UseVisualStyleBackColor = False
        '
        'btnInventory
        '
        Me.btnInventory.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnInventory.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnInventory.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInventory.Location = New System.Drawing.Point(50, 182)
        Me.btnInventory.Name = "btnInventory"
        Me.btnInventory.Size = New System.Drawing.Size(389, 62)
        Me.btnInventory.TabIndex = 3
        Me.btnInventory.Text = "INVENTORY"
        Me.btnInventory.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.ApexBackground
        Me.PictureBox1.Location = New System.Drawing.Point(-1, 1)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(480, 903)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'lblAlroDor
        '
        Me.lblAlroDor.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAlroDor.Location = New System.Drawing.Point(30, 38)
        Me.lblAlroDor.Name = "lblAlroDor"
        Me.lblAlroDor.Size = New System.Drawing.Size(412, 62)
        Me.lblAlroDor.TabIndex = 2
        Me.lblAlroDor.Text = "THE ALRODOR CENTER"
        Me.lblAlroDor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblArtifactTrac
        '
        Me.lblArtifactTrac.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArtifactTrac.Location = New System.Drawing.Point(118, 100)
        Me.lblArtifactTrac.Name = "lblArtifactTrac"
        Me.lblArtifactTrac.Size = New System.Drawing.Size(240, 54)
        Me.lblArtifactTrac.TabIndex = 1
        Me.lblArtifactTrac.Text = "ARTIFACT-TRAC"
        Me.lblArtifactTrac.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnMoveMulti
        '
        Me.btnMoveMulti.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnMoveMulti.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnMoveMulti.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMoveMulti.Location = New System.Drawing.Point(50, 362)
        Me.btnMoveMulti.Name = "btnMoveMulti"
        Me.btnMoveMulti.Size = New System.Drawing.Size(389, 62)
        Me.btnMoveMulti.TabIndex = 0
        Me.btnMoveMulti.Text = "MULTIPLE MOVES"
        Me.btnMoveMulti.UseVisualStyleBackColor = False
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.LightGray
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.lblVersion.Location = New System.Drawing.Point(140, 156)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(200, 22)
        Me.lblVersion.TabIndex = 0
        Me.lblVersion.Text = "Version: 1.0.0"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblReaderStatus
        '
        Me.lblReaderStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReaderStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblReaderStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReaderStatus.ForeColor = System.Drawing.Color.Black
        Me.lblReaderStatus.Location = New System.Drawing.Point(0, 619)
        Me.lblReaderStatus.Name = "lblReaderStatus"
        Me.lblReaderStatus.Size = New System.Drawing.Size(479, 22)
        Me.lblReaderStatus.TabIndex = 31
        Me.lblReaderStatus.Text = "Reader:"
        Me.lblReaderStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblReaderStatus.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(480, 24)
        Me.MenuStrip1.TabIndex = 34
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LocationInventoryToolStripMenuItem, Me.ConfigureDesktopReaderToolStripMenuItem, Me.ToolStripMenuItem2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'LocationInventoryToolStripMenuItem
        '
        Me.LocationInventoryToolStripMenuItem.Name = "LocationInventoryToolStripMenuItem"
        Me.LocationInventoryToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.LocationInventoryToolStripMenuItem.Text = "Location Inventory"
        '
        'ConfigureDesktopReaderToolStripMenuItem
        '
        Me.ConfigureDesktopReaderToolStripMenuItem.Name = "ConfigureDesktopReaderToolStripMenuItem"
        Me.ConfigureDesktopReaderToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.ConfigureDesktopReaderToolStripMenuItem.Text = "Configure Reader"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(170, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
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
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'btnWriteItem
        '
        Me.btnWriteItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnWriteItem.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnWriteItem.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWriteItem.Location = New System.Drawing.Point(53, 540)
        Me.btnWriteItem.Name = "btnWriteItem"
        Me.btnWriteItem.Size = New System.Drawing.Size(389, 62)
        Me.btnWriteItem.TabIndex = 35
        Me.btnWriteItem.Text = "REWRITE ITEM"
        Me.btnWriteItem.UseVisualStyleBackColor = False
        '
        'frmRFIDMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(480, 640)
        Me.Controls.Add(Me.btnWriteItem)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.lblReaderStatus)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.btnMoveMulti)
        Me.Controls.Add(Me.lblArtifactTrac)
        Me.Controls.Add(Me.lblAlroDor)
        Me.Controls.Add(Me.btnInventory)
        Me.Controls.Add(Me.btnMoveSingle)
        Me.Controls.Add(Me.btnReadItem)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmRFIDMain"
        Me.Text = "Example Systems: Artifact Trac"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblReaderStatus As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LocationInventoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ConfigureDesktopReaderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents btnWriteItem As Button
End Class
