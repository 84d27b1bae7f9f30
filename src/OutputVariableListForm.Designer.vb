Partial Class OutputVariableListForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelOutputs As System.Windows.Forms.Label
    Friend WithEvents OutputListGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents BtnAddArray As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelOutputs = New System.Windows.Forms.Label
        Me.OutputListGrid = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.BtnAddArray = New System.Windows.Forms.Button
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 408)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(600, 32)
        Me.Panel1.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BtnAddArray)
        Me.Panel2.Controls.Add(Me.OutputListGrid)
        Me.Panel2.Controls.Add(Me.LabelOutputs)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(600, 408)
        Me.Panel2.TabIndex = 0
        '
        'LabelOutputs
        '
        Me.LabelOutputs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LabelOutputs.Location = New System.Drawing.Point(8, 8)
        Me.LabelOutputs.Name = "LabelOutputs"
        Me.LabelOutputs.Size = New System.Drawing.Size(584, 20)
        Me.LabelOutputs.TabIndex = 0
        Me.LabelOutputs.Text = "Responses"
        '
        'OutputListGrid
        '
        Me.OutputListGrid.AllowAddNew = False
        Me.OutputListGrid.AllowDelete = False
        Me.OutputListGrid.AllowUpdate = True
        Me.OutputListGrid.Location = New System.Drawing.Point(8, 32)
        Me.OutputListGrid.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.OutputListGrid.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.OutputListGrid.Name = "OutputListGrid"
        Me.OutputListGrid.Size = New System.Drawing.Size(584, 328)
        Me.OutputListGrid.TabIndex = 1
        Me.OutputListGrid.TabStop = False
        '
        'BtnAddArray
        '
        Me.BtnAddArray.Enabled = False
        Me.BtnAddArray.Location = New System.Drawing.Point(8, 368)
        Me.BtnAddArray.Name = "BtnAddArray"
        Me.BtnAddArray.Size = New System.Drawing.Size(136, 24)
        Me.BtnAddArray.TabIndex = 2
        Me.BtnAddArray.Text = "Add Array Element..."
        Me.BtnAddArray.Visible = False
        '
        'OutputVariableListForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 440)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(0, 0)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Name = "OutputVariableListForm"
        Me.Text = "Responses"
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
