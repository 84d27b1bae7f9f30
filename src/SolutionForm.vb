' SHELL: to be completed (lead placeholder so the build compiles)
Public Class SolutionForm
    Inherits System.Windows.Forms.Form

    Protected m_parent As ExplorerForm

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()
        m_parent = parent
    End Sub

    Public Delegate Sub UpdateDisplay()
    Public Delegate Sub UpdateStatus()
    Public OptProblem As ProblemDefinition
    Public Opt As Optimization

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.SolutionFormStrings"
        End Get
    End Property

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
    End Sub

    Public Sub Print()
    End Sub
End Class
