<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRewriteTag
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRewriteTag))
        Me.tmrStartReader = New System.Windows.Forms.Timer(Me.components)
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnWrite = New System.Windows.Forms.Button()
        Me.tmrWorker = New System.Windows.Forms.Timer(Me.components)
        Me.btnExit = New System.Windows.Forms.Button()
        Me.tmrFlasher = New System.Windows.Forms.Timer(Me.components)
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblArtifactTrac = New System.Windows.Forms.Label()
        Me.lblAlroDor = New System.Windows.Forms.Label()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.txtTagID = New System.Windows.Forms.TextBox()
        Me.txtAccession = New System.Windows.Forms.TextBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.txtArtist = New System.Windows.Forms.TextBox()
        Me.txtLocationDate = New System.Windows.Forms.TextBox()
        Me.txtLocation = New System.Windows.Forms.TextBox()
        Me.txtLocationArea = New System.Windows.Forms.TextBox()
        Me.txtMovedBy = New System.Windows.Forms.TextBox()
        Me.btnQueryDB = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tmrStartReader
        '
        Me.tmrStartReader.Interval = 1500
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.White
        Me.lblStatus.Location = New System.Drawing.Point(14, 662)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(552, 47)
        Me.lblStatus.TabIndex = 22
        Me.lblStatus.Text = "Ready to Read Tag"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnWrite
        '
        Me.btnWrite.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnWrite.Enabled = False
        Me.btnWrite.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWrite.Location = New System.Drawing.Point(225, 592)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(132, 62)
        Me.btnWrite.TabIndex = 23
        Me.btnWrite.Text = "Start Write"
        Me.btnWrite.UseVisualStyleBackColor = False
        '
        'tmrWorker
        '
        Me.tmrWorker.Interval = 2000
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(413, 592)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(132, 62)
        Me.btnExit.TabIndex = 21
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'tmrFlasher
        '
        Me.tmrFlasher.Interval = 500
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(15, 482)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(164, 35)
        Me.Label8.TabIndex = 32
        Me.Label8.Text = "Identity"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(15, 433)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(169, 39)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Loc.- Area"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(15, 384)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 36)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "Location"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(15, 339)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(172, 32)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "Location Date"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(15, 296)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 33)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Artist"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(12, 204)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 33)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "Title"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(12, 152)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 35)
        Me.Label2.TabIndex = 38
        Me.Label2.Text = "Accession"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(12, 108)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 30)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "TAG ID"
        '
        'lblArtifactTrac
        '
        Me.lblArtifactTrac.BackColor = System.Drawing.Color.Transparent
        Me.lblArtifactTrac.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArtifactTrac.ForeColor = System.Drawing.Color.White
        Me.lblArtifactTrac.Location = New System.Drawing.Point(61, 54)
        Me.lblArtifactTrac.Name = "lblArtifactTrac"
        Me.lblArtifactTrac.Size = New System.Drawing.Size(469, 49)
        Me.lblArtifactTrac.TabIndex = 40
        Me.lblArtifactTrac.Text = "Artifact Trac"
        Me.lblArtifactTrac.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAlroDor
        '
        Me.lblAlroDor.BackColor = System.Drawing.Color.Transparent
        Me.lblAlroDor.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAlroDor.ForeColor = System.Drawing.Color.White
        Me.lblAlroDor.Location = New System.Drawing.Point(52, 5)
        Me.lblAlroDor.Name = "lblAlroDor"
        Me.lblAlroDor.Size = New System.Drawing.Size(477, 62)
        Me.lblAlroDor.TabIndex = 41
        Me.lblAlroDor.Text = "Lakeside Gallery"
        Me.lblAlroDor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnRead
        '
        Me.btnRead.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnRead.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRead.Location = New System.Drawing.Point(37, 592)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(132, 62)
        Me.btnRead.TabIndex = 42
        Me.btnRead.Text = "Start Read"
        Me.btnRead.UseVisualStyleBackColor = False
        '
        'txtTagID
        '
        Me.txtTagID.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTagID.Location = New System.Drawing.Point(99, 108)
        Me.txtTagID.Name = "txtTagID"
        Me.txtTagID.ReadOnly = True
        Me.txtTagID.Size = New System.Drawing.Size(454, 31)
        Me.txtTagID.TabIndex = 43
        '
        'txtAccession
        '
        Me.txtAccession.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccession.Location = New System.Drawing.Point(136, 152)
        Me.txtAccession.Name = "txtAccession"
        Me.txtAccession.Size = New System.Drawing.Size(249, 31)
        Me.txtAccession.TabIndex = 44
        '
        'txtTitle
        '
        Me.txtTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTitle.Location = New System.Drawing.Point(77, 204)
        Me.txtTitle.Multiline = True
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(476, 73)
        Me.txtTitle.TabIndex = 45
        '
        'txtArtist
        '
        Me.txtArtist.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArtist.Location = New System.Drawing.Point(89, 296)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.Size = New System.Drawing.Size(464, 31)
        Me.txtArtist.TabIndex = 46
        '
        'txtLocationDate
        '
        Me.txtLocationDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocationDate.Location = New System.Drawing.Point(165, 339)
        Me.txtLocationDate.Name = "txtLocationDate"
        Me.txtLocationDate.Size = New System.Drawing.Size(225, 31)
        Me.txtLocationDate.TabIndex = 47
        '
        'txtLocation
        '
        Me.txtLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocation.Location = New System.Drawing.Point(124, 384)
        Me.txtLocation.Name = "txtLocation"
        Me.txtLocation.Size = New System.Drawing.Size(429, 31)
        Me.txtLocation.TabIndex = 48
        '
        'txtLocationArea
        '
        Me.txtLocationArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLocationArea.Location = New System.Drawing.Point(166, 433)
        Me.txtLocationArea.Name = "txtLocationArea"
        Me.txtLocationArea.Size = New System.Drawing.Size(387, 31)
        Me.txtLocationArea.TabIndex = 49
        '
        'txtMovedBy
        '
        Me.txtMovedBy.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMovedBy.Location = New System.Drawing.Point(160, 482)
        Me.txtMovedBy.Name = "txtMovedBy"
        Me.txtMovedBy.Size = New System.Drawing.Size(108, 31)
        Me.txtMovedBy.TabIndex = 50
        '
        'btnQueryDB
        '
        Me.btnQueryDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQueryDB.Location = New System.Drawing.Point(405, 152)
        Me.btnQueryDB.Name = "btnQueryDB"
        Me.btnQueryDB.Size = New System.Drawing.Size(140, 35)
        Me.btnQueryDB.TabIndex = 51
        Me.btnQueryDB.Text = "Query Database"
        Me.btnQueryDB.UseVisualStyleBackColor = True
        '
        'frmRewriteTag
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Navy
        Me.ClientSize = New System.Drawing.Size(578, 718)
        Me.Controls.Add(Me.btnQueryDB)
        Me.Controls.Add(Me.txtMovedBy)
        Me.Controls.Add(Me.txtLocationArea)
        Me.Controls.Add(Me.txtLocation)
        Me.Controls.Add(Me.txtLocationDate)
        Me.Controls.Add(Me.txtArtist)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.txtAccession)
        Me.Controls.Add(Me.txtTagID)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnWrite)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblArtifactTrac)
        Me.Controls.Add(Me.lblAlroDor)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmRewriteTag"
        Me.Text = "frmRewriteTag"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmrStartReader As Timer
    Friend WithEvents lblStatus As Label
    Friend WithEvents btnWrite As Button
    Friend WithEvents tmrWorker As Timer
    Friend WithEvents btnExit As Button
    Friend WithEvents tmrFlasher As Timer
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents lblArtifactTrac As Label
    Friend WithEvents lblAlroDor As Label
    Friend WithEvents btnRead As Button
    Friend WithEvents txtTagID As TextBox
    Friend WithEvents txtAccession As TextBox
    Friend WithEvents txtTitle As TextBox
    Friend WithEvents txtArtist As TextBox
    Friend WithEvents txtLocationDate As TextBox
    Friend WithEvents txtLocation As TextBox
    Friend WithEvents txtLocationArea As TextBox
    Friend WithEvents txtMovedBy As TextBox
    Friend WithEvents btnQueryDB As Button
End Class
