<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBarcode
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
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblEvent As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents picScanner As System.Windows.Forms.PictureBox
    Friend WithEvents btnScan As System.Windows.Forms.Button
    Friend WithEvents tmrStartBarCode As System.Windows.Forms.Timer
    Friend WithEvents btnOK As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBarcode))
        Me.btnExit = New System.Windows.Forms.Button()
        Me.lblEvent = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.picScanner = New System.Windows.Forms.PictureBox()
        Me.btnScan = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tmrStartBarCode = New System.Windows.Forms.Timer(Me.components)
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        CType(Me.picScanner, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(350, 79)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(98, 63)
        Me.btnExit.TabIndex = 4
        Me.btnExit.Text = "Cancel"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'lblEvent
        '
        Me.lblEvent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvent.Location = New System.Drawing.Point(26, 79)
        Me.lblEvent.Name = "lblEvent"
        Me.lblEvent.Size = New System.Drawing.Size(160, 37)
        Me.lblEvent.TabIndex = 3
        Me.lblEvent.Text = "Event Label"
        Me.lblEvent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'picScanner
        '
        Me.picScanner.Location = New System.Drawing.Point(321, 218)
        Me.picScanner.Name = "picScanner"
        Me.picScanner.Size = New System.Drawing.Size(104, 66)
        Me.picScanner.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picScanner.TabIndex = 2
        Me.picScanner.TabStop = False
        Me.picScanner.Visible = False
        '
        'btnScan
        '
        Me.btnScan.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnScan.Enabled = False
        Me.btnScan.Location = New System.Drawing.Point(49, 189)
        Me.btnScan.Name = "btnScan"
        Me.btnScan.Size = New System.Drawing.Size(247, 95)
        Me.btnScan.TabIndex = 1
        Me.btnScan.Text = "Scan Enclave Barcode"
        Me.btnScan.UseVisualStyleBackColor = False
        Me.btnScan.Visible = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(227, 79)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(97, 63)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'tmrStartBarCode
        '
        Me.tmrStartBarCode.Interval = 1500
        '
        'txtBarcode
        '
        Me.txtBarcode.BackColor = System.Drawing.Color.LightBlue
        Me.txtBarcode.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBarcode.Location = New System.Drawing.Point(29, 29)
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.Size = New System.Drawing.Size(419, 26)
        Me.txtBarcode.TabIndex = 5
        '
        'frmBarcode
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackgroundImage = My.Resources.Resources.ApexBackground
        Me.ClientSize = New System.Drawing.Size(480, 160)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnScan)
        Me.Controls.Add(Me.picScanner)
        Me.Controls.Add(Me.lblEvent)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.txtBarcode)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 52)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBarcode"
        Me.Text = "Barcode"
        CType(Me.picScanner, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtBarcode As TextBox
End Class
