Partial Class SolutionEditorForm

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
    Friend WithEvents NameLbl As System.Windows.Forms.Label
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents VarHdr As System.Windows.Forms.Label
    Friend WithEvents RangeHdr As System.Windows.Forms.Label
    Friend WithEvents ValueHdr As System.Windows.Forms.Label
    Friend WithEvents ValuesPanel As System.Windows.Forms.Panel
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents ErrProvider As System.Windows.Forms.ErrorProvider

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.LabelTitle = New System.Windows.Forms.Label
        Me.NameLbl = New System.Windows.Forms.Label
        Me.NameText = New System.Windows.Forms.TextBox
        Me.VarHdr = New System.Windows.Forms.Label
        Me.RangeHdr = New System.Windows.Forms.Label
        Me.ValueHdr = New System.Windows.Forms.Label
        Me.ValuesPanel = New System.Windows.Forms.Panel
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.ErrProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LabelTitle.Location = New System.Drawing.Point(10, 6)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.TabIndex = 0
        '
        'NameLbl
        '
        Me.NameLbl.Location = New System.Drawing.Point(10, 37)
        Me.NameLbl.Name = "NameLbl"
        Me.NameLbl.Size = New System.Drawing.Size(60, 20)
        Me.NameLbl.TabIndex = 1
        Me.NameLbl.Text = "&Name:"
        '
        'NameText
        '
        Me.NameText.Location = New System.Drawing.Point(70, 34)
        Me.NameText.Name = "NameText"
        Me.NameText.Size = New System.Drawing.Size(300, 20)
        Me.NameText.TabIndex = 2
        '
        'VarHdr
        '
        Me.VarHdr.Location = New System.Drawing.Point(10, 68)
        Me.VarHdr.Name = "VarHdr"
        Me.VarHdr.Size = New System.Drawing.Size(195, 20)
        Me.VarHdr.TabIndex = 3
        '
        'RangeHdr
        '
        Me.RangeHdr.Location = New System.Drawing.Point(210, 68)
        Me.RangeHdr.Name = "RangeHdr"
        Me.RangeHdr.Size = New System.Drawing.Size(195, 20)
        Me.RangeHdr.TabIndex = 4
        '
        'ValueHdr
        '
        Me.ValueHdr.Location = New System.Drawing.Point(410, 68)
        Me.ValueHdr.Name = "ValueHdr"
        Me.ValueHdr.Size = New System.Drawing.Size(100, 20)
        Me.ValueHdr.TabIndex = 5
        '
        'ValuesPanel
        '
        Me.ValuesPanel.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ValuesPanel.AutoScroll = True
        Me.ValuesPanel.Location = New System.Drawing.Point(10, 90)
        Me.ValuesPanel.Name = "ValuesPanel"
        Me.ValuesPanel.Size = New System.Drawing.Size(580, 200)
        Me.ValuesPanel.TabIndex = 6
        '
        'BtnOK
        '
        Me.BtnOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Location = New System.Drawing.Point(10, 304)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(80, 24)
        Me.BtnOK.TabIndex = 7
        Me.BtnOK.Text = "OK"
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.Location = New System.Drawing.Point(100, 304)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(80, 24)
        Me.BtnCancel.TabIndex = 8
        Me.BtnCancel.Text = "Cancel"
        '
        'ErrProvider
        '
        Me.ErrProvider.ContainerControl = Me
        '
        'SolutionEditorForm
        '
        Me.ClientSize = New System.Drawing.Size(600, 340)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.NameLbl)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.VarHdr)
        Me.Controls.Add(Me.RangeHdr)
        Me.Controls.Add(Me.ValueHdr)
        Me.Controls.Add(Me.ValuesPanel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.BtnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SolutionEditorForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(0, 0)
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
