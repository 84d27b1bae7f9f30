Imports System.Reflection

''' <summary>
''' About box: product name, version and copyright from this assembly's attributes.
''' </summary>
Public Class AboutForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Dim asm As [Assembly] = GetType(AboutForm).Assembly
        Dim product As String = CType(Attribute.GetCustomAttribute(asm, GetType(AssemblyProductAttribute)), AssemblyProductAttribute).Product
        Dim copyright As String = CType(Attribute.GetCustomAttribute(asm, GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute).Copyright
        Dim info As New Label
        info.Location = New Point(12, 12)
        info.Size = New Size(336, 72)
        info.Text = product & vbCrLf & "Version " & asm.GetName().Version.ToString() & vbCrLf & copyright
        Dim ok As New Button
        ok.Text = "OK"
        ' The single button is both AcceptButton and CancelButton. So when the dialog is shown
        ' modally, Enter and Esc both close it with DialogResult.OK.
        ok.DialogResult = DialogResult.OK
        ok.Location = New Point(273, 92)
        Text = "About " & product
        ClientSize = New Size(360, 126)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {info, ok})
        AcceptButton = ok
        CancelButton = ok
    End Sub
End Class
