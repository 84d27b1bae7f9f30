Partial Class EfficientFrontierForm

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
    Friend WithEvents LblConstraint As System.Windows.Forms.Label
    Friend WithEvents EFGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.LblConstraint = New System.Windows.Forms.Label
        Me.EFGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        CType(Me.EFGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(10, 8)
        Me.LabelTitle.Name = "LabelTitle"
        '
        'LblConstraint
        '
        Me.LblConstraint.AutoSize = True
        Me.LblConstraint.Location = New System.Drawing.Point(10, 36)
        Me.LblConstraint.Name = "LblConstraint"
        '
        'EFGrid
        '
        Me.EFGrid.AllowAddNew = False
        Me.EFGrid.AllowDelete = False
        Me.EFGrid.AllowUpdate = False
        Me.EFGrid.Location = New System.Drawing.Point(10, 64)
        Me.EFGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.EFGrid.Name = "EFGrid"
        Me.EFGrid.Size = New System.Drawing.Size(580, 200)
        Me.EFGrid.TabIndex = 0
        '
        'EfficientFrontierForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.EFGrid)
        Me.Controls.Add(Me.LblConstraint)
        Me.Controls.Add(Me.LabelTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "EfficientFrontierForm"
        CType(Me.EFGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
