Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Borderless MDI child shown while a file loads. It needs an ExplorerForm parent for sizing and
''' cancelling.
''' </summary>
Public Class LoadingFileForm

    Private _filePath As String

    Public Sub New(ByVal parent As ExplorerForm, ByVal filepath As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MdiParent = parent
        _filePath = filepath

    End Sub

    Public ReadOnly Property StatusDisplay() As UpdateStatus
        Get
            ' The delegate is bound to this instance, so status text always goes to this form's
            ' label.
            Return AddressOf MyUpdateStatus
        End Get
    End Property

#Region "Event Handlers"

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
    End Sub

    Private Sub LoadingFileForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Form As ExplorerForm

        ' The cast throws unless the parent passed to the constructor is an ExplorerForm.
        Form = CType(MdiParent, ExplorerForm)
        ResizeForm(Form.ChildSize)
        LblLoading.Text &= _filePath
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Dim Form As ExplorerForm

        Form = CType(MdiParent, ExplorerForm)
        Form.StopFileLoad()
    End Sub

#End Region


#Region "Delegates"

    ' For Updating Status Messages
    Public Delegate Sub UpdateStatus(ByVal statusText As String)
    ''' <summary>
    ''' DoEvents also processes queued input, so a Cancel click can run StopFileLoad while the load
    ''' is still in progress.
    ''' </summary>
    Public Sub MyUpdateStatus(ByVal statusText As String)
        Try

            LabelStatus.Text = statusText
            ' Process the window message loop to display the message to the label
            Application.DoEvents()

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub

#End Region

End Class
