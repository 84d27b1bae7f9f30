Partial Class PostOptimizationForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BtnDetails As System.Windows.Forms.Button
    Friend WithEvents BtnAddSuggested As System.Windows.Forms.Button
    Friend WithEvents BtnUpdateModel As System.Windows.Forms.Button
    Friend WithEvents BtnRefine As System.Windows.Forms.Button
    Friend WithEvents LblMore As System.Windows.Forms.Label
    Friend WithEvents NumMore As System.Windows.Forms.NumericUpDown
    Friend WithEvents BtnMore As System.Windows.Forms.Button
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents BestGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.BtnDetails = New System.Windows.Forms.Button
        Me.BtnAddSuggested = New System.Windows.Forms.Button
        Me.BtnUpdateModel = New System.Windows.Forms.Button
        Me.BtnRefine = New System.Windows.Forms.Button
        Me.LblMore = New System.Windows.Forms.Label
        Me.NumMore = New System.Windows.Forms.NumericUpDown
        Me.BtnMore = New System.Windows.Forms.Button
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.BestGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.Panel1.SuspendLayout()
        CType(Me.NumMore, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BestGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BtnDetails)
        Me.Panel1.Controls.Add(Me.BtnAddSuggested)
        Me.Panel1.Controls.Add(Me.BtnUpdateModel)
        Me.Panel1.Controls.Add(Me.BtnRefine)
        Me.Panel1.Controls.Add(Me.LblMore)
        Me.Panel1.Controls.Add(Me.NumMore)
        Me.Panel1.Controls.Add(Me.BtnMore)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 328)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(600, 72)
        Me.Panel1.TabIndex = 1
        '
        'BtnDetails
        '
        Me.BtnDetails.Location = New System.Drawing.Point(10, 8)
        Me.BtnDetails.Name = "BtnDetails"
        Me.BtnDetails.Size = New System.Drawing.Size(110, 24)
        Me.BtnDetails.TabIndex = 0
        Me.BtnDetails.Text = "Show &Details"
        '
        'BtnAddSuggested
        '
        Me.BtnAddSuggested.Location = New System.Drawing.Point(130, 8)
        Me.BtnAddSuggested.Name = "BtnAddSuggested"
        Me.BtnAddSuggested.Size = New System.Drawing.Size(180, 24)
        Me.BtnAddSuggested.TabIndex = 1
        Me.BtnAddSuggested.Text = "&Add to Suggested Solutions"
        '
        'BtnUpdateModel
        '
        Me.BtnUpdateModel.Location = New System.Drawing.Point(320, 8)
        Me.BtnUpdateModel.Name = "BtnUpdateModel"
        Me.BtnUpdateModel.Size = New System.Drawing.Size(110, 24)
        Me.BtnUpdateModel.TabIndex = 2
        Me.BtnUpdateModel.Text = "&Copy to Model"
        '
        'BtnRefine
        '
        Me.BtnRefine.Location = New System.Drawing.Point(10, 40)
        Me.BtnRefine.Name = "BtnRefine"
        Me.BtnRefine.Size = New System.Drawing.Size(110, 24)
        Me.BtnRefine.TabIndex = 3
        Me.BtnRefine.Text = "&Refine..."
        '
        'LblMore
        '
        Me.LblMore.AutoSize = True
        Me.LblMore.Location = New System.Drawing.Point(130, 45)
        Me.LblMore.Name = "LblMore"
        '
        'NumMore
        '
        Me.NumMore.Location = New System.Drawing.Point(240, 42)
        Me.NumMore.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.NumMore.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumMore.Name = "NumMore"
        Me.NumMore.Size = New System.Drawing.Size(70, 21)
        Me.NumMore.TabIndex = 4
        Me.NumMore.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'BtnMore
        '
        Me.BtnMore.Location = New System.Drawing.Point(320, 40)
        Me.BtnMore.Name = "BtnMore"
        Me.BtnMore.Size = New System.Drawing.Size(110, 24)
        Me.BtnMore.TabIndex = 5
        Me.BtnMore.Text = "R&un More"
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(10, 8)
        Me.LabelTitle.Name = "LabelTitle"
        '
        'BestGrid
        '
        Me.BestGrid.AllowAddNew = False
        Me.BestGrid.AllowDelete = False
        Me.BestGrid.AllowUpdate = False
        Me.BestGrid.Location = New System.Drawing.Point(10, 32)
        Me.BestGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.BestGrid.Name = "BestGrid"
        Me.BestGrid.Size = New System.Drawing.Size(580, 288)
        Me.BestGrid.TabIndex = 0
        '
        'PostOptimizationForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.BestGrid)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "PostOptimizationForm"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.NumMore, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BestGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
