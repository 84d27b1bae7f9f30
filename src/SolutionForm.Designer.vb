Partial Class SolutionForm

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
    Friend WithEvents LblIterations As System.Windows.Forms.Label
    Friend WithEvents LblCurrent As System.Windows.Forms.Label
    Friend WithEvents LblReplication As System.Windows.Forms.Label
    Friend WithEvents LblBest As System.Windows.Forms.Label
    Friend WithEvents LblFeasible As System.Windows.Forms.Label
    Friend WithEvents TextStatus As System.Windows.Forms.Label
    Friend WithEvents TextIterations As System.Windows.Forms.Label
    Friend WithEvents TextCurrent As System.Windows.Forms.Label
    Friend WithEvents TextReplication As System.Windows.Forms.Label
    Friend WithEvents TextBest As System.Windows.Forms.Label
    Friend WithEvents TextFeasible As System.Windows.Forms.Label
    Friend WithEvents BestGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.LblStatus = New System.Windows.Forms.Label
        Me.LblIterations = New System.Windows.Forms.Label
        Me.LblCurrent = New System.Windows.Forms.Label
        Me.LblReplication = New System.Windows.Forms.Label
        Me.LblBest = New System.Windows.Forms.Label
        Me.LblFeasible = New System.Windows.Forms.Label
        Me.TextStatus = New System.Windows.Forms.Label
        Me.TextIterations = New System.Windows.Forms.Label
        Me.TextCurrent = New System.Windows.Forms.Label
        Me.TextReplication = New System.Windows.Forms.Label
        Me.TextBest = New System.Windows.Forms.Label
        Me.TextFeasible = New System.Windows.Forms.Label
        Me.BestGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        CType(Me.BestGrid, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'LblIterations
        '
        Me.LblIterations.AutoSize = True
        Me.LblIterations.Location = New System.Drawing.Point(10, 56)
        Me.LblIterations.Name = "LblIterations"
        '
        'LblCurrent
        '
        Me.LblCurrent.AutoSize = True
        Me.LblCurrent.Location = New System.Drawing.Point(10, 76)
        Me.LblCurrent.Name = "LblCurrent"
        '
        'LblReplication
        '
        Me.LblReplication.AutoSize = True
        Me.LblReplication.Location = New System.Drawing.Point(10, 96)
        Me.LblReplication.Name = "LblReplication"
        '
        'LblBest
        '
        Me.LblBest.AutoSize = True
        Me.LblBest.Location = New System.Drawing.Point(10, 116)
        Me.LblBest.Name = "LblBest"
        '
        'LblFeasible
        '
        Me.LblFeasible.AutoSize = True
        Me.LblFeasible.Location = New System.Drawing.Point(10, 136)
        Me.LblFeasible.Name = "LblFeasible"
        '
        'TextStatus
        '
        Me.TextStatus.AutoSize = True
        Me.TextStatus.Location = New System.Drawing.Point(180, 36)
        Me.TextStatus.Name = "TextStatus"
        '
        'TextIterations
        '
        Me.TextIterations.AutoSize = True
        Me.TextIterations.Location = New System.Drawing.Point(180, 56)
        Me.TextIterations.Name = "TextIterations"
        '
        'TextCurrent
        '
        Me.TextCurrent.AutoSize = True
        Me.TextCurrent.Location = New System.Drawing.Point(180, 76)
        Me.TextCurrent.Name = "TextCurrent"
        '
        'TextReplication
        '
        Me.TextReplication.AutoSize = True
        Me.TextReplication.Location = New System.Drawing.Point(180, 96)
        Me.TextReplication.Name = "TextReplication"
        '
        'TextBest
        '
        Me.TextBest.AutoSize = True
        Me.TextBest.Location = New System.Drawing.Point(180, 116)
        Me.TextBest.Name = "TextBest"
        '
        'TextFeasible
        '
        Me.TextFeasible.AutoSize = True
        Me.TextFeasible.Location = New System.Drawing.Point(180, 136)
        Me.TextFeasible.Name = "TextFeasible"
        '
        'BestGrid
        '
        Me.BestGrid.AllowAddNew = False
        Me.BestGrid.AllowDelete = False
        Me.BestGrid.AllowUpdate = False
        Me.BestGrid.Location = New System.Drawing.Point(10, 164)
        Me.BestGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.BestGrid.Name = "BestGrid"
        Me.BestGrid.Size = New System.Drawing.Size(580, 200)
        Me.BestGrid.TabIndex = 0
        '
        'SolutionForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.BestGrid)
        Me.Controls.Add(Me.TextFeasible)
        Me.Controls.Add(Me.TextBest)
        Me.Controls.Add(Me.TextReplication)
        Me.Controls.Add(Me.TextCurrent)
        Me.Controls.Add(Me.TextIterations)
        Me.Controls.Add(Me.TextStatus)
        Me.Controls.Add(Me.LblFeasible)
        Me.Controls.Add(Me.LblBest)
        Me.Controls.Add(Me.LblReplication)
        Me.Controls.Add(Me.LblCurrent)
        Me.Controls.Add(Me.LblIterations)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.LabelTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "SolutionForm"
        CType(Me.BestGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
