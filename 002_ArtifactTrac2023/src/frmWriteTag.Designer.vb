<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWriteTag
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
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblMovedBy As System.Windows.Forms.Label
    Friend WithEvents lblLocationArea As System.Windows.Forms.Label
    Friend WithEvents lblLocation As System.Windows.Forms.Label
    Friend WithEvents lblLocationDate As System.Windows.Forms.Label
    Friend WithEvents lblArtist As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblAccession As System.Windows.Forms.Label
    Friend WithEvents lblTagId As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblArtifactTrac As System.Windows.Forms.Label
    Friend WithEvents lblAlroDor As System.Windows.Forms.Label
    Friend WithEvents btnWrite As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents tmrWorker As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWriteTag))
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnWrite = New System.Windows.Forms.Button()
        Me.lblMovedBy = New System.Windows.Forms.Label()
        Me.lblLocationArea = New System.Windows.Forms.Label()
        Me.lblLocation = New System.Windows.Forms.Label()
        Me.lblLocationDate = New System.Windows.Forms.Label()
        Me.lblArtist = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblAccession = New System.Windows.Forms.Label()
        Me.lblTagId = New System.Windows.Forms.Label()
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
        Me.btnExit = New System.Windows.Forms.Button()
        Me.tmrWorker = New System.Windows.Forms.Timer(Me.components)
        Me.tmrFlasher = New System.Windows.Forms.Timer(Me.components)
        Me.tmrStartReader = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.White
        Me.lblStatus.Location = New System.Drawing.Point(13, 666)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(552, 47)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Press Write to install the ID and artifact data in the tag PRESS WRITE ONLY ONCE!" &
    ""
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnWrite
        '
        Me.btnWrite.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnWrite.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWrite.Location = New System.Drawing.Point(5, 596)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(132, 62)
        Me.btnWrite.TabIndex = 2
        Me.btnWrite.Text = "Write"
        Me.btnWrite.UseVisualStyleBackColor = False
        Me.btnWrite.Visible = False
        '
        'lblMovedBy
        '
        Me.lblMovedBy.BackColor = System.Drawing.Color.Transparent
        Me.lblMovedBy.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMovedBy.ForeColor = System.Drawing.Color.White
        Me.lblMovedBy.Location = New System.Drawing.Point(159, 486)
        Me.lblMovedBy.Name = "lblMovedBy"
        Me.lblMovedBy.Size = New System.Drawing.Size(108, 29)
        Me.lblMovedBy.TabIndex = 3
        '
        'lblLocationArea
        '
        Me.lblLocationArea.BackColor = System.Drawing.Color.Transparent
        Me.lblLocationArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocationArea.ForeColor = System.Drawing.Color.White
        Me.lblLocationArea.Location = New System.Drawing.Point(159, 437)
        Me.lblLocationArea.Name = "lblLocationArea"
        Me.lblLocationArea.Size = New System.Drawing.Size(378, 37)
        Me.lblLocationArea.TabIndex = 4
        '
        'lblLocation
        '
        Me.lblLocation.BackColor = System.Drawing.Color.Transparent
        Me.lblLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocation.ForeColor = System.Drawing.Color.White
        Me.lblLocation.Location = New System.Drawing.Point(110, 388)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(427, 36)
        Me.lblLocation.TabIndex = 5
        '
        'lblLocationDate
        '
        Me.lblLocationDate.BackColor = System.Drawing.Color.Transparent
        Me.lblLocationDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocationDate.ForeColor = System.Drawing.Color.White
        Me.lblLocationDate.Location = New System.Drawing.Point(159, 343)
        Me.lblLocationDate.Name = "lblLocationDate"
        Me.lblLocationDate.Size = New System.Drawing.Size(225, 32)
        Me.lblLocationDate.TabIndex = 6
        '
        'lblArtist
        '
        Me.lblArtist.BackColor = System.Drawing.Color.Transparent
        Me.lblArtist.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArtist.ForeColor = System.Drawing.Color.White
        Me.lblArtist.Location = New System.Drawing.Point(79, 300)
        Me.lblArtist.Name = "lblArtist"
        Me.lblArtist.Size = New System.Drawing.Size(479, 33)
        Me.lblArtist.TabIndex = 7
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(76, 208)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(468, 73)
        Me.lblTitle.TabIndex = 8
        '
        'lblAccession
        '
        Me.lblAccession.BackColor = System.Drawing.Color.Transparent
        Me.lblAccession.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccession.ForeColor = System.Drawing.Color.White
        Me.lblAccession.Location = New System.Drawing.Point(135, 156)
        Me.lblAccession.Name = "lblAccession"
        Me.lblAccession.Size = New System.Drawing.Size(417, 35)
        Me.lblAccession.TabIndex = 9
        '
        'lblTagId
        '
        Me.lblTagId.BackColor = System.Drawing.Color.Transparent
        Me.lblTagId.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTagId.ForeColor = System.Drawing.Color.White
        Me.lblTagId.Location = New System.Drawing.Point(98, 112)
        Me.lblTagId.Name = "lblTagId"
        Me.lblTagId.Size = New System.Drawing.Size(454, 30)
        Me.lblTagId.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(14, 486)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(164, 35)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Updated By:"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(14, 437)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(169, 39)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Loc Area:"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(14, 388)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 36)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Loc #:"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(14, 343)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(172, 32)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Last Location:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(14, 300)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 33)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Artist:"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(11, 208)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 33)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Title:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(11, 156)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 35)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Accession #:"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(11, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 30)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Tag Id:"
        '
        'lblArtifactTrac
        '
        Me.lblArtifactTrac.BackColor = System.Drawing.Color.Transparent
        Me.lblArtifactTrac.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArtifactTrac.ForeColor = System.Drawing.Color.White
        Me.lblArtifactTrac.Location = New System.Drawing.Point(60, 58)
        Me.lblArtifactTrac.Name = "lblArtifactTrac"
        Me.lblArtifactTrac.Size = New System.Drawing.Size(469, 49)
        Me.lblArtifactTrac.TabIndex = 19
        Me.lblArtifactTrac.Text = "ArtifactTrac"
        Me.lblArtifactTrac.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAlroDor
        '
        Me.lblAlroDor.BackColor = System.Drawing.Color.Transparent
        Me.lblAlroDor.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAlroDor.ForeColor = System.Drawing.Color.White
        Me.lblAlroDor.Location = New System.Drawing.Point(51, 9)
        Me.lblAlroDor.Name = "lblAlroDor"
        Me.lblAlroDor.Size = New System.Drawing.Size(477, 62)
        Me.lblAlroDor.TabIndex = 20
        Me.lblAlroDor.Text = "Northfield Gallery"
        Me.lblAlroDor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(221, 596)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(132, 62)
        Me.btnExit.TabIndex = 0
        Me.btnExit.Text = "Cancel"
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
        'tmrStartReader
        '
        Me.tmrStartReader.Interval = 1500
        '
        'frmWriteTag
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Navy
        Me.ClientSize = New System.Drawing.Size(578, 718)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnWrite)
        Me.Controls.Add(Me.lblMovedBy)
        Me.Controls.Add(Me.lblLocationArea)
        Me.Controls.Add(Me.lblLocation)
        Me.Controls.Add(Me.lblLocationDate)
        Me.Controls.Add(Me.lblArtist)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblAccession)
        Me.Controls.Add(Me.lblTagId)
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
        Me.Location = New System.Drawing.Point(0, 52)
        Me.Name = "frmWriteTag"
        Me.Text = "Write Tag"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tmrStartReader As Timer
    Friend WithEvents tmrFlasher As Timer
End Class
