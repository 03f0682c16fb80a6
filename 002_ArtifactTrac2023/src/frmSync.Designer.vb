<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSync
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSync))
        Me.lblDeviceStatus = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnTranferFiles = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblMoveItems = New System.Windows.Forms.Label()
        Me.lblLocationUpdates = New System.Windows.Forms.Label()
        Me.lsvMoveItems = New System.Windows.Forms.ListView()
        Me.colRecord = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lsvLocationUpdates = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnlFromHandHeld = New System.Windows.Forms.Panel()
        Me.pnlToHandHeld = New System.Windows.Forms.Panel()
        Me.lsvToHandHeld = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnMoveItems = New System.Windows.Forms.Button()
        Me.btnLocationUpdates = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.tmrAsync = New System.Windows.Forms.Timer(Me.components)
        Me.pnlFromHandHeld.SuspendLayout()
        Me.pnlToHandHeld.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDeviceStatus
        '
        Me.lblDeviceStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDeviceStatus.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeviceStatus.ForeColor = System.Drawing.Color.Red
        Me.lblDeviceStatus.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDeviceStatus.ImageList = Me.ImageList1
        Me.lblDeviceStatus.Location = New System.Drawing.Point(2, 405)
        Me.lblDeviceStatus.Name = "lblDeviceStatus"
        Me.lblDeviceStatus.Size = New System.Drawing.Size(150, 23)
        Me.lblDeviceStatus.TabIndex = 0
        Me.lblDeviceStatus.Text = "Disconnected"
        Me.lblDeviceStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDeviceStatus.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnTranferFiles
        '
        Me.btnTranferFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTranferFiles.Enabled = False
        Me.btnTranferFiles.Location = New System.Drawing.Point(12, 379)
        Me.btnTranferFiles.Name = "btnTranferFiles"
        Me.btnTranferFiles.Size = New System.Drawing.Size(75, 23)
        Me.btnTranferFiles.TabIndex = 10
        Me.btnTranferFiles.Text = "Transfer Files"
        Me.btnTranferFiles.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Font = New System.Drawing.Font("Times New Roman", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(304, 342)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(174, 25)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.Text = "Connect to Device"
        Me.lblStatus.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.AutoSize = True
        Me.lblInfo.ForeColor = System.Drawing.Color.Blue
        Me.lblInfo.Location = New System.Drawing.Point(295, 415)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(55, 13)
        Me.lblInfo.TabIndex = 13
        Me.lblInfo.Text = "Waiting..."
        '
        'lblMoveItems
        '
        Me.lblMoveItems.AutoSize = True
        Me.lblMoveItems.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMoveItems.Location = New System.Drawing.Point(4, 6)
        Me.lblMoveItems.Name = "lblMoveItems"
        Me.lblMoveItems.Size = New System.Drawing.Size(116, 24)
        Me.lblMoveItems.TabIndex = 14
        Me.lblMoveItems.Text = "Move Items"
        '
        'lblLocationUpdates
        '
        Me.lblLocationUpdates.AutoSize = True
        Me.lblLocationUpdates.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocationUpdates.Location = New System.Drawing.Point(494, 6)
        Me.lblLocationUpdates.Name = "lblLocationUpdates"
        Me.lblLocationUpdates.Size = New System.Drawing.Size(165, 24)
        Me.lblLocationUpdates.TabIndex = 15
        Me.lblLocationUpdates.Text = "Location Updates"
        '
        'lsvMoveItems
        '
        Me.lsvMoveItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRecord, Me.colStatus})
        Me.lsvMoveItems.ForeColor = System.Drawing.Color.White
        Me.lsvMoveItems.HideSelection = False
        Me.lsvMoveItems.Location = New System.Drawing.Point(8, 33)
        Me.lsvMoveItems.Name = "lsvMoveItems"
        Me.lsvMoveItems.Size = New System.Drawing.Size(450, 303)
        Me.lsvMoveItems.TabIndex = 16
        Me.lsvMoveItems.UseCompatibleStateImageBehavior = False
        Me.lsvMoveItems.View = System.Windows.Forms.View.Details
        '
        'colRecord
        '
        Me.colRecord.Text = "Record"
        Me.colRecord.Width = 258
        '
        'colStatus
        '
        Me.colStatus.Text = "Status"
        Me.colStatus.Width = 171
        '
        'lsvLocationUpdates
        '
        Me.lsvLocationUpdates.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lsvLocationUpdates.ForeColor = System.Drawing.Color.White
        Me.lsvLocationUpdates.HideSelection = False
        Me.lsvLocationUpdates.Location = New System.Drawing.Point(498, 33)
        Me.lsvLocationUpdates.Name = "lsvLocationUpdates"
        Me.lsvLocationUpdates.Size = New System.Drawing.Size(450, 303)
        Me.lsvLocationUpdates.TabIndex = 17
        Me.lsvLocationUpdates.UseCompatibleStateImageBehavior = False
        Me.lsvLocationUpdates.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Record"
        Me.ColumnHeader1.Width = 258
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Status"
        Me.ColumnHeader2.Width = 171
        '
        'pnlFromHandHeld
        '
        Me.pnlFromHandHeld.Controls.Add(Me.lblLocationUpdates)
        Me.pnlFromHandHeld.Controls.Add(Me.lsvLocationUpdates)
        Me.pnlFromHandHeld.Controls.Add(Me.lblMoveItems)
        Me.pnlFromHandHeld.Controls.Add(Me.lsvMoveItems)
        Me.pnlFromHandHeld.Location = New System.Drawing.Point(0, 0)
        Me.pnlFromHandHeld.Name = "pnlFromHandHeld"
        Me.pnlFromHandHeld.Size = New System.Drawing.Size(954, 341)
        Me.pnlFromHandHeld.TabIndex = 18
        '
        'pnlToHandHeld
        '
        Me.pnlToHandHeld.Controls.Add(Me.lsvToHandHeld)
        Me.pnlToHandHeld.Location = New System.Drawing.Point(573, 365)
        Me.pnlToHandHeld.Name = "pnlToHandHeld"
        Me.pnlToHandHeld.Size = New System.Drawing.Size(311, 134)
        Me.pnlToHandHeld.TabIndex = 19
        '
        'lsvToHandHeld
        '
        Me.lsvToHandHeld.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lsvToHandHeld.ForeColor = System.Drawing.Color.White
        Me.lsvToHandHeld.HideSelection = False
        Me.lsvToHandHeld.Location = New System.Drawing.Point(12, 7)
        Me.lsvToHandHeld.Name = "lsvToHandHeld"
        Me.lsvToHandHeld.Size = New System.Drawing.Size(288, 107)
        Me.lsvToHandHeld.TabIndex = 17
        Me.lsvToHandHeld.UseCompatibleStateImageBehavior = False
        Me.lsvToHandHeld.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "File"
        Me.ColumnHeader3.Width = 156
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Status"
        Me.ColumnHeader4.Width = 123
        '
        'btnMoveItems
        '
        Me.btnMoveItems.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveItems.Location = New System.Drawing.Point(311, 379)
        Me.btnMoveItems.Name = "btnMoveItems"
        Me.btnMoveItems.Size = New System.Drawing.Size(108, 23)
        Me.btnMoveItems.TabIndex = 18
        Me.btnMoveItems.Text = "Move Items"
        Me.btnMoveItems.UseVisualStyleBackColor = True
        '
        'btnLocationUpdates
        '
        Me.btnLocationUpdates.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLocationUpdates.Location = New System.Drawing.Point(536, 379)
        Me.btnLocationUpdates.Name = "btnLocationUpdates"
        Me.btnLocationUpdates.Size = New System.Drawing.Size(132, 23)
        Me.btnLocationUpdates.TabIndex = 20
        Me.btnLocationUpdates.Text = "Location Updates"
        Me.btnLocationUpdates.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(873, 379)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 21
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'frmSync
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(982, 430)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnLocationUpdates)
        Me.Controls.Add(Me.btnMoveItems)
        Me.Controls.Add(Me.pnlToHandHeld)
        Me.Controls.Add(Me.pnlFromHandHeld)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnTranferFiles)
        Me.Controls.Add(Me.lblDeviceStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmSync"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Synchronization with Device"
        Me.pnlFromHandHeld.ResumeLayout(False)
        Me.pnlFromHandHeld.PerformLayout()
        Me.pnlToHandHeld.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDeviceStatus As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents btnTranferFiles As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblMoveItems As System.Windows.Forms.Label
    Friend WithEvents lblLocationUpdates As System.Windows.Forms.Label
    Friend WithEvents lsvMoveItems As System.Windows.Forms.ListView
    Friend WithEvents colRecord As System.Windows.Forms.ColumnHeader
    Friend WithEvents colStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents lsvLocationUpdates As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlFromHandHeld As System.Windows.Forms.Panel
    Friend WithEvents pnlToHandHeld As System.Windows.Forms.Panel
    Friend WithEvents lsvToHandHeld As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnMoveItems As System.Windows.Forms.Button
    Friend WithEvents btnLocationUpdates As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents tmrAsync As System.Windows.Forms.Timer

End Class
