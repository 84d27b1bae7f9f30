' Start-up screen shown as an MDI child of the explorer window, offering three ways to begin:
' create a new file, browse for an .opt file, or reopen one of up to four recent files. Each
' choice records its result in a private field and then calls the parent's StartupComplete.
' DemoVersion must be set before the form loads, because Load reads it once.
Imports System.IO

Public Class StartUpForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True only by the New button; it stays False when a path is chosen instead.
    ''' </summary>
    Private _createNewFile As Boolean
    Private _filePath As String
    Private _demoVersion As Boolean

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set here so that the Load handler and every click handler can cast MdiParent back to
        ' ExplorerForm.
        MdiParent = parent
        _createNewFile = False
        _filePath = ""
        _demoVersion = False
    End Sub

    ReadOnly Property CreateNewFile() As Boolean
        Get
            Return _createNewFile
        End Get
    End Property
    ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property
    ''' <summary>
    ''' Read only in the Load handler, so changing it after loading leaves the demo labels as they
    ''' were.
    ''' </summary>
    Property DemoVersion() As Boolean
        Get
            Return _demoVersion
        End Get
        Set(ByVal Value As Boolean)
            _demoVersion = Value
        End Set
    End Property

    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        Me.Size = size
    End Sub
    Private Sub StartUpForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
        ResizeForm(parent.ChildSize)

        FillRecentFileList()

        If DemoVersion Then
            Label1.Visible = True
            Label2.Visible = True
            Label3.Visible = True

            ' In demo mode the logo moves to position 16,16; otherwise it keeps its designer
            ' location.
            QualaVanLogo.Location = New System.Drawing.Point(16, 16)
        Else
            Label1.Visible = False
            Label2.Visible = False
            Label3.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the four recent-file slots in order. An empty first slot hides the whole recent-files
    ''' group, while an empty later slot hides only its own link. A path is copied into its link
    ''' only when the file exists on disk.
    ''' </summary>
    Private Sub FillRecentFileList()
        Try
            Dim recentFileName As String

            recentFileName = RecentFileClass.RecentFile1
            If recentFileName.Length > 0 Then
                Dim file As New System.IO.FileInfo(recentFileName)
                If file.Exists Then
                    LinkFile1.Text = recentFileName
                End If
            Else
                GroupRecent.Hide()
            End If


            recentFileName = RecentFileClass.RecentFile2
            If recentFileName.Length > 0 Then
                Dim file As New System.IO.FileInfo(recentFileName)
                If file.Exists Then
                    LinkFile2.Text = recentFileName
                End If
            Else
                LinkFile2.Hide()
            End If

            recentFileName = RecentFileClass.RecentFile3
            If recentFileName.Length > 0 Then
                Dim file As New System.IO.FileInfo(recentFileName)
                If file.Exists Then
                    LinkFile3.Text = recentFileName
                End If
            Else
                LinkFile3.Hide()
            End If

            recentFileName = RecentFileClass.RecentFile4
            If recentFileName.Length > 0 Then
                Dim file As New System.IO.FileInfo(recentFileName)
                If file.Exists Then
                    LinkFile4.Text = recentFileName
                End If
            Else
                LinkFile4.Hide()
            End If
        Catch ex As Exception
			MsgBox(ex.Message)
        End Try

    End Sub

	Private Sub BtnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
		Try
			Dim f As New OpenFileDialog
			f.Filter = "opt files (*.opt)|*.opt|All files (*.*)|*.*"
            ' Cancelling the dialog leaves FilePath as it was and does not notify the parent.
            If f.ShowDialog() = DialogResult.OK Then
                _filePath = f.FileName

                Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
				parent.StartupComplete()
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
	End Sub

	Private Sub NewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewButton.Click
		' The flag is set before the parent is notified, so it is already True when
		' StartupComplete runs.
		_createNewFile = True
		Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
		parent.StartupComplete()
	End Sub

	Private Sub QualaVanLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles QualaVanLink.LinkClicked
        ' Process.Start hands the address string to the shell, which opens it with the default
        ' handler.
        e.Link.Visited = True

		' Navigate to a URL.
        Dim strURL As String
        strURL = "http://www.qualavan.com"
        System.Diagnostics.Process.Start(strURL)

    End Sub

    Private Sub LinkFile1_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkFile1.LinkClicked
        ' The link text holds the full path that FillRecentFileList copied into it, so it is used
        ' directly as FilePath.
        _filePath = LinkFile1.Text

		Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
		parent.StartupComplete()

	End Sub

	''' <summary>
	''' Slots 2 to 4 follow the same pattern: the link text becomes FilePath before the parent is
	''' notified.
	''' </summary>
	Private Sub LinkFile2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkFile2.LinkClicked
		_filePath = LinkFile2.Text

		Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
		parent.StartupComplete()

	End Sub

    Private Sub LinkFile3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkFile3.LinkClicked
        _filePath = LinkFile3.Text

        Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
        parent.StartupComplete()

	End Sub

	Private Sub LinkFile4_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkFile4.LinkClicked
		_filePath = LinkFile4.Text

		Dim parent As ExplorerForm = CType(Me.MdiParent, ExplorerForm)
		parent.StartupComplete()

	End Sub
End Class
