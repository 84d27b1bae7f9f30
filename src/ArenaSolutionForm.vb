''' <summary>
''' Arena variant of the solution form that only overrides MyStrings to name its own string
''' resources.
''' </summary>
Public Class ArenaSolutionForm
    Inherits SolutionForm

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New(parent)
    End Sub

    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaSolutionFormStrings"
        End Get
    End Property
End Class
