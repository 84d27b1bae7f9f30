Partial Class RefineProgressForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents RefineGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.LblStatus = New System.Windows.Forms.Label
        Me.RefineGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        CType(Me.RefineGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(10, 8)
        Me.LabelTitle.Name = "LabelTitle"
        '
        'LblStatus
        '
        Me.LblStatus.AutoSize = True
        Me.LblStatus.Location = New System.Drawing.Point(10, 36)
        Me.LblStatus.Name = "LblStatus"
        '
        'RefineGrid
        '
        Me.RefineGrid.AllowAddNew = False
        Me.RefineGrid.AllowDelete = False
        Me.RefineGrid.AllowUpdate = False
        Me.RefineGrid.Location = New System.Drawing.Point(10, 64)
        Me.RefineGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.RefineGrid.Name = "RefineGrid"
        Me.RefineGrid.Size = New System.Drawing.Size(580, 200)
        Me.RefineGrid.TabIndex = 0
        '
        'RefineProgressForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.RefineGrid)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.LabelTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "RefineProgressForm"
        CType(Me.RefineGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
