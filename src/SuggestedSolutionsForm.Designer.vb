Partial Class SuggestedSolutionsForm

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
    Friend WithEvents DeleteBtn As System.Windows.Forms.Button
    Friend WithEvents ModifyBtn As System.Windows.Forms.Button
    Friend WithEvents AddBtn As System.Windows.Forms.Button
    Friend WithEvents LabelTitle As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents SolutionListGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.DeleteBtn = New System.Windows.Forms.Button
        Me.ModifyBtn = New System.Windows.Forms.Button
        Me.AddBtn = New System.Windows.Forms.Button
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.SolutionListGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.SolutionListGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DeleteBtn)
        Me.Panel1.Controls.Add(Me.ModifyBtn)
        Me.Panel1.Controls.Add(Me.AddBtn)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 300)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(600, 40)
        Me.Panel1.TabIndex = 1
        '
        'AddBtn
        '
        Me.AddBtn.Location = New System.Drawing.Point(10, 8)
        Me.AddBtn.Name = "AddBtn"
        Me.AddBtn.Size = New System.Drawing.Size(80, 24)
        Me.AddBtn.TabIndex = 0
        Me.AddBtn.Text = "&Add"
        '
        'ModifyBtn
        '
        Me.ModifyBtn.Location = New System.Drawing.Point(100, 8)
        Me.ModifyBtn.Name = "ModifyBtn"
        Me.ModifyBtn.Size = New System.Drawing.Size(80, 24)
        Me.ModifyBtn.TabIndex = 1
        Me.ModifyBtn.Text = "&Modify"
        '
        'DeleteBtn
        '
        Me.DeleteBtn.Location = New System.Drawing.Point(190, 8)
        Me.DeleteBtn.Name = "DeleteBtn"
        Me.DeleteBtn.Size = New System.Drawing.Size(80, 24)
        Me.DeleteBtn.TabIndex = 2
        Me.DeleteBtn.Text = "&Delete"
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(10, 6)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.TabIndex = 2
        '
        'SolutionListGrid
        '
        Me.SolutionListGrid.AllowAddNew = False
        Me.SolutionListGrid.AllowDelete = False
        Me.SolutionListGrid.Location = New System.Drawing.Point(10, 30)
        Me.SolutionListGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.SolutionListGrid.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.SolutionListGrid.Name = "SolutionListGrid"
        Me.SolutionListGrid.Size = New System.Drawing.Size(580, 262)
        Me.SolutionListGrid.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'SuggestedSolutionsForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 340)
        Me.Controls.Add(Me.SolutionListGrid)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SuggestedSolutionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.ResumeLayout(False)
        CType(Me.SolutionListGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
