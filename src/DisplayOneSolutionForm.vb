' SHELL: to be completed (lead placeholder so the build compiles)
Public Class DisplayOneSolutionForm
    Inherits System.Windows.Forms.Form

    Protected m_parent As ExplorerForm

    Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal solution As Integer, ByVal opt As Optimization)
        MyBase.New()
        m_parent = parent
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.DisplayOneSolutionFormStrings"
        End Get
    End Property

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
    End Sub

    Public Sub Print()
    End Sub
End Class
