<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInventory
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

    Friend WithEvents ColumnHeaderTagID As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFound As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderAccNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewItems As System.Windows.Forms.ListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLocation As System.Windows.Forms.Label
    Friend WithEvents btnScan As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents tmrWorker As System.Windows.Forms.Timer
    Friend WithEvents ColumnHeaderArtist As System.Windows.Forms.ColumnHeader
    Friend WithEvents tmrFlasher As System.Windows.Forms.Timer
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ColumnHeaderTitle As System.Windows.Forms.ColumnHeader
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInventory))
        Me.btnScan = New System.Windows.Forms.Button()
        Me.ListViewItems = New System.Windows.Forms.ListView()
        Me.ColumnHeaderFound = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderAccNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderTitle = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderArtist = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeaderTagID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.tmrWorker = New System.Windows.Forms.Timer(Me.components)
        Me.tmrFlasher = New System.Windows.Forms.Timer(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tmrStartReader = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnScan
        '
        Me.btnScan.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnScan.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnScan.Location = New System.Drawing.Point(18, 562)
        Me.btnScan.Name = "btnScan"
        Me.btnScan.Size = New System.Drawing.Size(146, 71)
        Me.btnScan.TabIndex = 4
        Me.btnScan.Text = "START"
        Me.btnScan.UseVisualStyleBackColor = False
        Me.btnScan.Visible = False
        '
        'ListViewItems
        '
        Me.ListViewItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewItems.CheckBoxes = True
        Me.ListViewItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderFound, Me.ColumnHeaderAccNumber, Me.ColumnHeaderTitle, Me.ColumnHeaderArtist, Me.ColumnHeaderTagID})
        Me.ListViewItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListViewItems.FullRowSelect = True
        Me.ListViewItems.HideSelection = False
        Me.ListViewItems.Location = New System.Drawing.Point(19, 42)
        Me.ListViewItems.Name = "ListViewItems"
        Me.ListViewItems.Size = New System.Drawing.Size(617, 506)
        Me.ListViewItems.TabIndex = 3
        Me.ListViewItems.UseCompatibleStateImageBehavior = False
        Me.ListViewItems.View = System.Windows.Forms.View.Details
        '
        'ColumnHeaderFound
        '
        Me.ColumnHeaderFound.Text = ""
        Me.ColumnHeaderFound.Width = 29
        '
        'ColumnHeaderAccNumber
        '
        Me.ColumnHeaderAccNumber.Text = "Acc Number"
        Me.ColumnHeaderAccNumber.Width = 115
        '
        'ColumnHeaderTitle
        '
        Me.ColumnHeaderTitle.Text = "Title"
        Me.ColumnHeaderTitle.Width = 330
        '
        'ColumnHeaderArtist
        '
        Me.ColumnHeaderArtist.Text = "Artist"
        Me.ColumnHeaderArtist.Width = 166
        '
        'ColumnHeaderTagID
        '
        Me.ColumnHeaderTagID.Text = "Tag ID"
        Me.ColumnHeaderTagID.Width = 121
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 30)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Location:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLocation
        '
        Me.lblLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocation.Location = New System.Drawing.Point(122, 9)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(355, 30)
        Me.lblLocation.TabIndex = 1
        Me.lblLocation.Text = "[Location]"
        Me.lblLocation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(266, 562)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(134, 71)
        Me.btnExit.TabIndex = 0
        Me.btnExit.Text = "DONE"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'tmrWorker
        '
        Me.tmrWorker.Interval = 2000
        '
        'tmrFlasher
        '
        Me.tmrFlasher.Interval = 500
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(19, 636)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(617, 40)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Place Artifact on Scanner"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmrStartReader
        '
        Me.tmrStartReader.Interval = 1500
        '
        'frmInventory
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(659, 683)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lblLocation)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListViewItems)
        Me.Controls.Add(Me.btnScan)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 52)
        Me.MaximizeBox = False
        Me.Name = "frmInventory"
        Me.Text = "Inventory"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrStartReader As System.Windows.Forms.Timer
End Class
