''' <summary>
''' Lets the user choose one artifact record among those returned for an accession number, with the
''' results shown in a list view over a green gradient background. The constructor stores the query
''' before Load runs, and Load fills the list from the shared DBManager instance. When exactly one
''' record matches, the form selects it and closes with OK on its own. Otherwise a double-click on a
''' row closes it with OK, and callers read SelectedArtifact, which maps the selected row back to
''' _artifacts by index.
''' </summary>
Public Class frmSelection

    Private _fileDatabase As DBManager

    Private _queryAccession As String

    Private _artifacts As List(Of Artifact)

    Private Sub frmSelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _fileDatabase = DBManager.GetInstance

        ' The shared instance may already be open from elsewhere, so it is opened only when it is
        ' not.
        If Not _fileDatabase.IsOpen Then
            _fileDatabase.OpenDatabase()
        End If

        BindData()

        ' This holds only for a single match, so the dialog confirms that record without showing a
        ' choice.
        If _artifacts.Count <> 0 AndAlso _artifacts.Count = 1 Then
            lsvRecords.SelectedIndices.Add(0)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub BindData()
        lsvRecords.Items.Clear()

        ' Uses the accession number stored by the constructor, which runs before Load.
        _artifacts = _fileDatabase.getArtifactInfo(_queryAccession)

        For Each art As Artifact In _artifacts
            lsvRecords.Items.Add(New ListViewItem({art.AccessionNumber, art.Title, art.Location, art.LocationArea}))
        Next

        For Each column As ColumnHeader In lsvRecords.Columns
            ' A width of -2 sizes each column to fit both its header and its contents.
            column.Width = -2
        Next
    End Sub

    Public Sub New(ByVal QueryAccession As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _queryAccession = QueryAccession
        ' The label's designer text acts as a format template, and the accession number fills its
        ' placeholder.
        lblAccession.Text = String.Format(lblAccession.Text, _queryAccession)
    End Sub

    Public ReadOnly Property SelectedArtifact As Artifact
        Get
            If lsvRecords.SelectedIndices.Count = 0 Then
                Return Nothing
            Else
                ' Row indices line up with _artifacts because BindData adds one row per artifact,
                ' in list order.
                Return _artifacts(lsvRecords.SelectedIndices(0))
            End If
        End Get

    End Property

    Private Sub frmSelection_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        For Each column As ColumnHeader In lsvRecords.Columns
            column.Width = -2
        Next

        ' Forces a repaint so the gradient is redrawn to fit the new client area.
        Me.Invalidate()
    End Sub

    Private Sub frmSelection_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Using brush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Color.ForestGreen, Color.DarkGreen, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(brush, Me.ClientRectangle)
        End Using
    End Sub

    Private Sub lsvRecords_DoubleClick(sender As Object, e As EventArgs) Handles lsvRecords.DoubleClick
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
