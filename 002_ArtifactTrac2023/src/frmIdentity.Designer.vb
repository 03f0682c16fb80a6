<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIdentity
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

    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents btnEnterId As Windows.Forms.Button
    Friend WithEvents txtIdentity As Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIdentity))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnEnterId = New System.Windows.Forms.Button()
        Me.txtIdentity = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(79, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 38)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Enter Identity Number"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnEnterId
        '
        Me.btnEnterId.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnEnterId.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.btnEnterId.Location = New System.Drawing.Point(138, 84)
        Me.btnEnterId.Name = "btnEnterId"
        Me.btnEnterId.Size = New System.Drawing.Size(167, 57)
        Me.btnEnterId.TabIndex = 1
        Me.btnEnterId.Text = "Enter"
        Me.btnEnterId.UseVisualStyleBackColor = False
        '
        'txtIdentity
        '
        Me.txtIdentity.BackColor = System.Drawing.Color.PaleTurquoise
        Me.txtIdentity.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIdentity.Location = New System.Drawing.Point(279, 39)
        Me.txtIdentity.MaxLength = 5
        Me.txtIdentity.Name = "txtIdentity"
        Me.txtIdentity.Size = New System.Drawing.Size(117, 26)
        Me.txtIdentity.TabIndex = 0
        '
        'frmIdentity
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(480, 171)
        Me.Controls.Add(Me.txtIdentity)
        Me.Controls.Add(Me.btnEnterId)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 152)
        Me.MinimizeBox = False
        Me.Name = "frmIdentity"
        Me.Text = "Enter Your Identity Number"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
