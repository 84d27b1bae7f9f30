''' <summary>
''' Arena variant of the solution editor that only overrides MyStrings to name its own string
''' resources.
''' </summary>
Public Class ArenaSolutionEditorForm
    Inherits SolutionEditorForm

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New(parent)
    End Sub

    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaSolutionEditorFormStrings"
        End Get
    End Property
End Class
